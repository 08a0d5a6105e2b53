using System;

namespace PbPluginTypes
{
    //implemented by plugin
    public interface IPbPlugin
    {
        //defines a method to sends host info to the plugin, since the plugin is generally started as an external, then reparented to the host...or started embedded and reparented between hoist...or not reparented at all.
        PbPluginHost host { get; set; }

        //defines a method to aquire the name of the plugin.
        String name { get; set; }

        //defines a method to sends the unique id of the plugin - sent to host when forming messages destined for parent, since plugin and parent always run on same thread, to differentiate between multiple plugin instances.
        int pluginId { get; set; }
    }
}
