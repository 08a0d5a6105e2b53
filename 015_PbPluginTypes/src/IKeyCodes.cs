namespace PbPluginTypes
{
    //defines the edit key commands the host can forward to a plugin.
    public enum IKeyCodes
    {
        /// <summary>
        /// Default value. The codes that follow run from 1 to 6 in order.
        /// </summary>
        keyCodeUnknown = 0,
        keyCodeCopy,
        keyCodePaste,
        keyCodeCut,
        keyCodeUndo,
        keyCodeRedo,
        keyCodeSelectAll
    };
}
