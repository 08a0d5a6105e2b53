using System;
using System.Collections;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using PbPluginTypes;

internal static partial class InteropGlobals
{
	/// <summary>
	/// Matches only assemblies already loaded in the domain by exact full name; returns null when
	/// none matches so resolution fails normally.
	/// </summary>
	internal static Assembly MyResolveEventHandler(object sender, ResolveEventArgs args)
	{
		// The arguments parameter will contain the assembly name.
		// Get the array of all assemblies in the current domain.
		AppDomain curAppDomain = (AppDomain)sender;
		Assembly[] assemblyArray = curAppDomain.GetAssemblies();
		for (int i = 0; i < assemblyArray.Length; i++)
		{
			Assembly targetAssembly = assemblyArray[i];
			// Return the found assembly.
			if (targetAssembly.FullName == args.Name) return targetAssembly;
		}

		return null;
	}

	internal static void MyHandler(object sender, UnhandledExceptionEventArgs args)
	{
		// Exact type check: subclasses of MissingMethodException get no message box.
		if (args.ExceptionObject.GetType() == typeof(MissingMethodException))
		{
			MessageBox.Show("A method called from a plugin could not be found. Please update your files. The application will terminate", "Missing Method Exception");
		}
		// Assumes ExceptionObject is an Exception; a non-exception object makes this throw.
		Console.WriteLine("MyHandler caught : {0}", (args.ExceptionObject as Exception).Message);
		Console.WriteLine("Runtime terminating: {0}", args.IsTerminating);
	}
}

namespace Types
{
	internal class GuiPlugin
	{
		private string _assemblyPath;
		private PbPluginFormAbstract _instance;

		public string AssemblyPath
		{
			get
			{
				if (_assemblyPath == null)
					throw new InvalidOperationException("Assembly Path has not been set.");
				return _assemblyPath;
			}
			set { _assemblyPath = value; }
		}

		public PbPluginFormAbstract Instance
		{
			get
			{
				PbPluginFormAbstract instance = _instance;
				if (instance == null)
					throw new InvalidOperationException("Plugin instance has not been set.");
				return instance;
			}
			set { _instance = value; }
		}
	}

	[DefaultMember("Item")]
	internal class AvailablePlugins : CollectionBase
	{
		public void Add(GuiPlugin plugin)
		{
			List.Add(plugin);
		}

		public void Remove(GuiPlugin plugin)
		{
			List.Remove(plugin);
		}

		public GuiPlugin Find(string pluginName)
		{
			GuiPlugin found = null;
			if (pluginName != null)
			{
				foreach (GuiPlugin plugin in List)
				{
					// Instance throws if a listed plugin has no instance; a null name returns null
					// without searching.
					if (plugin.Instance.name.Equals(pluginName))
					{
						found = plugin;
						break;
					}
				}
			}
			return found;
		}

		public GuiPlugin Find(int pluginId)
		{
			GuiPlugin found = null;
			foreach (GuiPlugin plugin in List)
			{
				if (plugin.Instance.pluginId == pluginId)
				{
					found = plugin;
					break;
				}
			}
			return found;
		}
	}
}

namespace CL_InteropManager
{
	using Types;

	internal class CL_PluginManager : IDisposable
	{
		protected int m_pluginId;
		protected readonly AvailablePlugins m_plugins = new AvailablePlugins();

		public CL_PluginManager() { m_pluginId = 0; }

		private void UnloadPluginsFromFolder()
		{
			this.m_plugins.Clear();
		}

		public void LoadPlugins(string pluginFolder, PbPluginHost pHost, bool isDarkSkin)
		{
			string errMsg = "The following plugins could not be loaded from folder \"";
			errMsg += pluginFolder;
			errMsg += "\": ";

			GuiPlugin plugin;
			int i;

			bool plugin_load_failure = false;
			string[] paths = Directory.GetFiles(pluginFolder, "*.dll");

			// Only .dll files directly in this folder are loaded here; subfolders are handled by
			// the recursive call below, each with its own error message.
			for (i = 0; i < paths.Length; i++)
			{
				plugin = LoadPlugin(paths[i], isDarkSkin, pHost);

				if (plugin != null)
				{
					// The host is set before the window handle is read, as Handle may create the
					// form's window.
					plugin.Instance.host = pHost;
					IntPtr handle = plugin.Instance.mainInterface.Handle;
					int pluginId = plugin.Instance.pluginId;
					string pluginName = plugin.Instance.name;
					pHost.SendHwndToHost(handle, pluginName, pluginId);
					m_plugins.Add(plugin);
				}
				else
				{
					string[] strings;
					char[] chars = "\\".ToCharArray();

					strings = paths[i].Split(chars);
					// Only the file name after the last backslash is listed, e.g. "a.dll, b.dll, "
					// followed by a line break.
					errMsg += strings[strings.Length - 1];
					errMsg += ", ";
					plugin_load_failure = true;
				}
			}

			// Recursion visits every subfolder depth-first, so plugin ids follow folder order:
			// files of a folder before those of its subfolders.
			paths = Directory.GetDirectories(pluginFolder);

			for (i = 0; i < paths.Length; ++i)
			{
				LoadPlugins(paths[i], pHost, isDarkSkin);
			}

			if (plugin_load_failure == true)
			{
				errMsg += "\r\n";
				pHost.LogMessage(errMsg);
			}
		}

		public AvailablePlugins GetPluginList()
		{
			return this.m_plugins;
		}

		/// <summary>
		/// Returns the first public, non-abstract IPbPlugin type that passes a version check and
		/// derives from PbPluginFormAbstract; types with neither version interface are skipped.
		/// A file that is not a loadable assembly yields null.
		/// </summary>
		protected GuiPlugin LoadPlugin(string pluginPath, bool isDarkSkin, PbPluginHost pHost)
		{
			/*Load assembly from the current file.*/
			AssemblyName assemblyName = null;

			try
			{
				assemblyName = AssemblyName.GetAssemblyName(pluginPath);
				Assembly objAsmbly = Assembly.Load(assemblyName);

				// Get all the type present in the assembly
				Type[] objTypes = objAsmbly.GetTypes();

				// Go through all available types in the loaded assembly 
				for (int i = 0; i < objTypes.Length; i++)
				{
					// Check whether this type represents class, not the interface.
					// Also this class must be public and it should implement our IPlugIn 
					// interface
					if (objTypes[i].IsPublic &&
						!(objTypes[i].IsAbstract)
						&& objTypes[i].GetInterface("PbPluginTypes.IPbPlugin", true) != null)
					{
						// try to create an instance of the class
						object objInstance = Activator.CreateInstance(objAsmbly.GetType(objTypes[i].ToString()));

						if (objInstance == null)
						{
							return null;
						}

						//check if plugin is compatible
						if (objTypes[i].GetInterface("PbPluginTypes.IPbPluginSVNVersion", true) != null)
						{
							IPbPluginSVNVersion Plugin = (IPbPluginSVNVersion)objInstance;

							if (Plugin != null)
							{
								int pluginVersion = Plugin.GetVersion();
								// The host revision must parse as an integer; an exact match is
								// required, so a plugin one revision older or newer is rejected.
								int PBversion = Convert.ToInt32(new string(InteropGlobals.SvnRevision));

								if (pluginVersion != PBversion)
								{
									string err = "SVN Revision mismatch: PandorasBox: ";
									err += Convert.ToString(PBversion);
									err += " , Plugin: ";
									err += Convert.ToString(pluginVersion);
									err += "\r\n";
									pHost.LogMessage(err);
									return null;
								}
							}
						}
						//check for newe versison system
						else if (objTypes[i].GetInterface("PbPluginTypes.IPbPluginVersion", true) != null)
						{
							IPbPluginVersion Plugin = (IPbPluginVersion)objInstance;

							// Under the newer version interface only a negative version is
							// rejected; any value of zero or more is accepted.
							if (Plugin != null && Plugin.GetVersion() < 0)
							{
								string err = "Version mismatch: Plugin could not be loaded due to old version\r\n";

								pHost.LogMessage(err);
								return null;
							}
						}
						else
						{
							continue;
						}
						//eof check for newe versison system

						if (objTypes[i].IsSubclassOf(typeof(PbPluginFormAbstract)))
						{
							GuiPlugin newPlugin = new GuiPlugin();

							newPlugin.AssemblyPath = pluginPath;
							newPlugin.Instance = (PbPluginFormAbstract)objInstance;
							newPlugin.Instance.Init(isDarkSkin);
							// Ids are taken from a counter shared by all folders and never reset
							// by Clear, so three loaded plugins get 0, 1 and 2, and a later load
							// continues from 3.
							newPlugin.Instance.pluginId = m_pluginId;
							//add no to every plugin so that dock windows can be uniquely identified. This is a bruit force method, not very elegant.
							m_pluginId++;
							return newPlugin;
						}
					}
				}
			}
			catch (Exception)
			{
				// If somethig goes wrong then just ignore the exception.
				Console.WriteLine("One or more types of assembly \"{0}\" could not be loaded.\r\n", (object)assemblyName ?? pluginPath);
			}

			return null;
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				this.UnloadPluginsFromFolder();
			}
		}

		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
}
