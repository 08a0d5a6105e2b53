/*
 * Starts the demo host. The plugin folder comes from the first argument unless that argument is
 * "commit", and any "commit" argument sets edit mode 1. The interop resolve and exception handlers
 * are hooked before the plugins are loaded, and loading fills host.Windows through SendHwndToHost.
 * Once shown, each window tells its plugin it was loaded and updated. Closing a window destroys
 * its plugin, and the message loop ends when no form is left open.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CL_InteropManager;
using Types;

namespace PluginHost
{
    /// <summary>
    /// Loads the plugins of a folder through CL_PluginManager, shows each in its window and opens
    /// its content: PluginHost.exe [folder] [commit]. The folder defaults to "plugins" beside the
    /// program; "commit" answers edit mode 1 (commit) instead of 0 (update).
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static void Main(string[] args)
        {
            // For example, "PluginHost.exe commit" loads from the plugins folder beside the
            // program, in commit mode.
            string folder = args.Length > 0 && args[0] != "commit" ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "plugins");
            ExampleHost host = new ExampleHost { EditMode = args.Contains("commit") ? 1 : 0 };
            // These handlers are attached before LoadPlugins, so assembly resolution during
            // loading already goes through them.
            AppDomain.CurrentDomain.AssemblyResolve += InteropGlobals.MyResolveEventHandler;
            AppDomain.CurrentDomain.UnhandledException += InteropGlobals.MyHandler;
            Application.EnableVisualStyles();
            using (CL_PluginManager manager = new CL_PluginManager())
            {
                manager.LoadPlugins(folder, host, true);
                Console.WriteLine("loaded: {0}", manager.GetPluginList().Count);
                foreach (GuiPlugin plugin in manager.GetPluginList())
                {
                    // The window exists only because the loader called SendHwndToHost for this
                    // plugin. If it had not, this lookup throws KeyNotFoundException.
                    Form window = host.Windows[plugin.Instance.pluginId];
                    PbPluginTypes.PbPluginFormAbstract instance = plugin.Instance;
                    window.Shown += (s, e) =>
                    {
                        instance.ObservedLoaded(0, 0, instance.name);
                        instance.ObservedUpdated(3000);
                    };
                    window.FormClosed += (s, e) =>
                    {
                        instance.Destroy();
                        // OpenForms no longer counts the closed window, so a count of zero means
                        // this was the last window.
                        if (Application.OpenForms.Count == 0)
                            Application.ExitThread();
                    };
                    window.Show();
                }
                // Without a plugin no window could ever call ExitThread, so the loop is not
                // started.
                if (manager.GetPluginList().Count > 0)
                    Application.Run();
            }
        }
    }
}
