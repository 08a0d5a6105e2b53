/*
 * Makes the abstract plugin form instantiable by backing its abstract name with a private field;
 * all other virtual hooks keep their empty defaults.
 */
using System;
using System.Windows.Forms;

namespace PbPluginTypes
{
    public class PbPluginFormConcrete : PbPluginFormAbstract
    {
        //name of plugin.
        private String pluginName = "";
        public override string name
        {
            get { return pluginName; }
            set { pluginName = value; }
        }

        public PbPluginFormConcrete()
        {
        }
    }
}
