using System;
using System.Linq;
using System.Windows.Forms;

namespace PbPluginTypes
{
    //defines host-to-plugin interface
    public abstract class PbPluginHost
    {
        //provides a method for client to send its window handle to host...to be a child window of the host.  generally only the launcher will use this.
        public abstract void SendHwndToHost(IntPtr hWnd, String pluginName, int pluginId);

        //provides a method for client to have the host save its serialized state, to be loaded verbatim later.
        public abstract void SetSaveString(String pluginName, int pluginId, String saveString);

        //gets binary data - used to aquire anim list and textures ptr from the texteditor
        public abstract IntPtr InvokeGetData(IInteropMeanings meaning, int pluginId, int contentId);

        //gets string value through callback / invoke interface.  used for text from texteditor
        public abstract String InvokeGetString(IInteropMeanings meaning, int pluginId, int contentId);

        //gets integer value through callback / invoke interface
        public abstract int InvokeGetInt(IInteropMeanings meaning, int pluginId, int contentId);

        //gets floating-point value through callback / invoke interface
        public abstract Double InvokeGetDouble(IInteropMeanings meaning, int pluginId, int contentId);

        //sets binary data through callback / invoke interface - used to transfer anim list and textures ptr to launcher
        public abstract void InvokeSetData(IInteropMeanings meaning, int pluginId, int contentId, IntPtr pValue);

        //sets string value through callback / invoke interface.  used to transfer plugin output text to texteditor
        public abstract void InvokeSetString(IInteropMeanings meaning, int pluginId, int contentId, String stringValue);

        //sets integer value through callback / invoke interface
        public abstract void InvokeSetInt(IInteropMeanings meaning, int pluginId, int contentId, int intValue);

        //sets floating-point value through callback / invoke interface
        public abstract void InvokeSetDouble(IInteropMeanings meaning, int pluginId, int contentId, Double doubleValue);

        //example of using the callback / invoke methods to prepare a logging method.
        public virtual void LogMessage(String logMessage)
        {
            // Log lines are sent as a plain string set under meaningLogMessage with pluginId and
            // contentId both 0, so the receiver cannot tell which plugin logged. Overriding
            // InvokeSetString also changes how logging behaves.
            InvokeSetString(IInteropMeanings.meaningLogMessage, 0, 0, logMessage);
        }
    }
}
