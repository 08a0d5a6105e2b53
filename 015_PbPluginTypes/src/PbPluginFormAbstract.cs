using System;
using System.Windows.Forms;

namespace PbPluginTypes
{
    /// <summary>
    /// Base every plugin panel derives from, so the host can embed it as a UserControl and drive it
    /// as an IPbPlugin. Every hook below does nothing by default, so a subclass overrides only what
    /// it needs.
    /// </summary>
    public abstract class PbPluginFormAbstract : UserControl, IPbPlugin
    {
        /// <summary>
        /// Null until the host assigns it, so calling host before then, for example from a
        /// constructor, throws.
        /// </summary>
        private PbPluginHost pluginHost;
        private int _pluginId;
        /// <summary>
        /// Not part of IPbPlugin. It is the contentId argument a panel passes to the host's Invoke
        /// calls, and it stays 0 unless set.
        /// </summary>
        private int _contentId;

        //------------------------------------------------------------------
        //define / implement a few required properties that every form must have.
        //------------------------------------------------------------------

        public abstract string name
        {
            get;
            set;
        }

        public PbPluginHost host
        {
            get { return pluginHost; }
            set { pluginHost = value; }
        }

        public int pluginId
        {
            get { return _pluginId; }
            set { _pluginId = value; }
        }

        public int contentId
        {
            get { return _contentId; }
            set { _contentId = value; }
        }

        //------------------------------------------------------------------
        //implement some methods that every form must-or-should have.
        //note: derived concrete classes do not have to implement these methods.
        //------------------------------------------------------------------

        //Provides a mechanism for plugin hosts to aquire the user control that is implementing this abstract class.
        public UserControl mainInterface
        {
            // Returns the panel itself, so the host gets the same object it already holds as a
            // plugin.
            get { return this; }
        }

        //Called when plugin is first displayed...so provides a means to initialize state and load data.
        //implement this method in derived concrete classes to initialize plugin.
        public virtual void Init(bool isDarkSkin) { }

        //Called when host is closing / shutting down.  If host is a dialog modal, this is also called when the dialog is closing.
        //implement this method in derived concrete classes to supply forcible destruction of plugin.
        public virtual void Destroy() { }

        //Called when the data that this form is observing, is changing / has change; to trigger refresh of its data.
        //Not required - if the form does not implement this method then calling it has no effect.
        public virtual void ObservedUpdated(int hint) { } //implement this method to recieve the message that someone is changing the data that you are managing.
        /// <summary>
        /// These do nothing by default, so a plugin that observes no data can leave them alone.
        /// </summary>
        public virtual void ObservedLoaded(int dmxId, int dmxFolderId, string contentName) { }
        public virtual void ObservedDeleting() { }

        //Called be host to enable client texteditor to send its windows events to the form / so the form can determine if it was a copy/paste/cut/selectall event.
        public virtual void InjectWindowsMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam) { }
        /// <summary>
        /// The default ignores every code, keyCodeUnknown included. An override should also ignore
        /// the codes it does not handle.
        /// </summary>
        public virtual void InjectKeyCodeMessage(IKeyCodes keyCode) { }

        //Called by host when the host is a tab window and so is telling plugin what the tab window size is.  If window is resizeable, this is also invoked when the window is resizing.
        //This is so plugin can make its contents fit the resized window.  Not required.
        //implement this method in derived concrete classes to receive tab / window sizes and react accordingly.
        public virtual void SetTabSize(int width, int height) { }

        //Called by host when the window is closing, or when the app is shutting down.  Provides opportunity for the window to save its contents before being destroyed.
        //The window can send the host text on LoadStrings; and the host will send LoadStrings for saving...or the window can directly save or serialize to disk, to be loaded again later verbatim in a new session.
        //implement this method in derived concrete classes to serialize saveable data.
        public virtual void Save() { }

        //Called by the host to inject into this window the strings previously returned by Save()...recreating the form to the point of not having to be saved and then restored.
        //implement this method in derived concrete classes to receive serialized saveable data and reinit to proper state without close/reopen.
        public virtual void SaveStringLoaded(String saveString) { }

        //defines a method called when a dmx project gets loaded.
        public virtual void ProjectLoaded() { }
        //defines a method callend when a dmx project gets unloaded.
        public virtual void ProjectUnloaded() { }

        //can be ignored.  this test is run by plugin host to verify that this .dll and the host's version of the interface match.
        public virtual void TestFunctionForVersioning() { }
    }
}
