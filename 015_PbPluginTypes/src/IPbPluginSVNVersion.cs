namespace PbPluginTypes
{
    //implemented by plugin
    public interface IPbPluginSVNVersion
    {
        //defines a method to receive the version of the plugin / major version of the plugin defines the valid interop - major version is used to determine if the interop is still identical to invoke all methods without overriding.
        int GetVersion();
    }
}
