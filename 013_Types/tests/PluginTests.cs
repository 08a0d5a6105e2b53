/*
 * Joins the plugin loader, the example host and the text input plugin. The plugin's DLLs are
 * copied into a fresh temporary folder, loaded, and the plugin's window is shown and opened the
 * way Program does it. Its private controls and click handlers are then reached by reflection to
 * act like a user. Results are read from what the host kept in Strings, Ints, Style and
 * SaveStrings. The loader's rules are checked with DLLs compiled at run time into their own
 * folder, and LogHost collects every string sent to the host.
 */
using System;
using System.CodeDom.Compiler;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CL_InteropManager;
using Microsoft.CSharp;
using PbPluginTypes;
using PluginHost;
using Types;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

// 013's loader and 007's text input plug-in, joined as the example host joins them.
public class PluginTests
{
    private static string Folder(string name)
    {
        // The Guid makes the folder unique, so the loader sees only the files this test put there.
        // The folder is never deleted.
        string folder = Path.Combine(Path.GetTempPath(), "plugintests-" + name + "-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(folder);
        return folder;
    }

    private static CL_PluginManager Load(string folder, ExampleHost host)
    {
        CL_PluginManager manager = new CL_PluginManager();
        manager.LoadPlugins(folder, host, true);
        return manager;
    }

    /// <summary>007 from a plug-in folder, shown and opened as the example host does it.</summary>
    private static PbPluginFormAbstract TextInput(ExampleHost host)
    {
        string folder = Folder("textinput");
        // The plugin DLL and the library it edits with are copied from where the referenced plugin
        // assembly was loaded, because the loader reads only the given folder.
        string bin = Path.GetDirectoryName(typeof(TextInputPlugin.TextInput).Assembly.Location);
        foreach (string dll in new[] { "TextInputPlugin.dll", "Telerik.WinControls.RichTextBox.dll" })
            File.Copy(Path.Combine(bin, dll), Path.Combine(folder, dll));
        // The folder holds one plugin, which gets id 0.
        PbPluginFormAbstract plugin = Load(folder, host).GetPluginList().Find(0).Instance;
        // The window is shown before ObservedLoaded, the same order as Program's Shown handler.
        host.Windows[plugin.pluginId].Show();
        plugin.ObservedLoaded(0, 0, plugin.name);
        plugin.ObservedUpdated(3000);
        return plugin;
    }

    private static object Field(object owner, string name)
    {
        // This reads a private instance field by name. If the name is wrong, GetField returns null
        // and GetValue throws.
        return owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
    }

    private static void Click(object plugin, string handler)
    {
        // Calls a private event handler with the plugin as sender, as if its button had been
        // clicked.
        plugin.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(plugin, new object[] { plugin, EventArgs.Empty });
    }

    /// <summary>Types the text into the editor key by key.</summary>
    private static void Type(object plugin, string text)
    {
        foreach (char typed in text)
            typeof(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(Box(plugin), new object[] { new KeyPressEventArgs(typed) });
    }

    private static RichTextBox Box(object plugin)
    {
        // rtbInput is a container, and the editor itself is its first child control.
        return (RichTextBox)((Control)Field(plugin, "rtbInput")).Controls[0];
    }

    private static string Applied(ExampleHost host, object plugin)
    {
        // Apply sends the document under meaningSetTextInput, and the host's last kept value for
        // that meaning is returned.
        Click(plugin, "btnApply_Click");
        return host.Strings[IInteropMeanings.meaningSetTextInput];
    }

    /// <summary>Compiles a plug-in DLL into the folder; the loader must tell it apart.</summary>
    private static void Compile(string folder, string source)
    {
        // Each DLL gets a random name, so several compiles into one folder do not overwrite each
        // other. The source is compiled against the assembly that defines IPbPlugin.
        CompilerParameters options = new CompilerParameters(new[] { "System.dll", "System.Windows.Forms.dll", typeof(IPbPlugin).Assembly.Location },
            Path.Combine(folder, "P" + Guid.NewGuid().ToString("N") + ".dll"));
        CompilerResults results = new CSharpCodeProvider().CompileAssemblyFromSource(options, "using PbPluginTypes; " + source);
        // Errors also lists warnings, so the source must compile without any.
        Assert.Empty(results.Errors);
    }

    [Fact]
    public void FindsChecksInitialisesAndShowsTheTextInput()
    {
        ExampleHost host = new ExampleHost();
        PbPluginFormAbstract plugin = TextInput(host);
        Assert.Equal("Text Input Editor", plugin.name);
        Assert.Same(host, plugin.host);
        // The plugin is the window's first control because it is added before the menu.
        Assert.Same(plugin, host.Windows[plugin.pluginId].Controls[0]);
        Assert.True(plugin.Enabled);
    }

    [Fact]
    public void TypedTextReachesTheHostOnApply()
    {
        ExampleHost host = new ExampleHost();
        PbPluginFormAbstract plugin = TextInput(host);
        Box(plugin).SelectedText = "Hello";
        Assert.Contains(">Hello</Span>", Applied(host, plugin));
        // The caret ends after the five inserted characters.
        Assert.Equal(5, Box(plugin).SelectionStart);
    }

    [Fact]
    public void FontStylesAndAlignmentReachTheHost()
    {
        ExampleHost host = new ExampleHost();
        PbPluginFormAbstract plugin = TextInput(host);
        Box(plugin).SelectedText = "Styled";
        Box(plugin).SelectAll();
        foreach (string button in new[] { "btnBold_Click", "btnItalic_Click", "btnUnderline_Click", "btnCrossed_Click" })
            Click(plugin, button);
        // 15 = bold 1 + italic 2 + underline 4 + strikethrough 8.
        Assert.Equal(15, host.Style.Value.fontStyles);
        Click(plugin, "btnTextAlignCenter_Click");
        Assert.Equal(1, host.Style.Value.alignment);
        Click(plugin, "btnTextAlignRight_Click");
        Assert.Equal(2, host.Style.Value.alignment);
        string text = Applied(host, plugin);
        Assert.Contains("TextAlignment=\"Right\"", text);
        Assert.Contains("FontStyle=\"Bold, Italic\" UnderlineType=\"Line\" Strikethrough=\"True\"", text);
        Click(plugin, "btnTextAlignLeft_Click");
        Assert.Equal(0, host.Style.Value.alignment);
    }

    [Fact]
    public void FontFamilyAndSizeReachTheHost()
    {
        ExampleHost host = new ExampleHost();
        PbPluginFormAbstract plugin = TextInput(host);
        ComboBox size = (ComboBox)Field(plugin, "cmbFontSize");
        size.Text = "20";
        // Pressing Return in the size box applies the typed size, 20 points.
        plugin.GetType().GetMethod("cmbFontSize_KeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
            .Invoke(plugin, new object[] { size, new KeyEventArgs(Keys.Return) });
        Assert.Equal(20, host.Style.Value.fontSizeAsPoint);
        ComboBox family = (ComboBox)Field(plugin, "cmbFontFamily");
        // This always picks a different index than the current one, so the font really changes.
        family.SelectedIndex = family.SelectedIndex == 0 ? 1 : 0;
        Assert.Equal(family.SelectedItem, host.Strings[IInteropMeanings.meaningSetEditorStylesFont]);
    }

    [Fact]
    public void TransferAndClearReachTheHostInCommitMode()
    {
        ExampleHost host = new ExampleHost { EditMode = 1 };
        PbPluginFormAbstract plugin = TextInput(host);
        // Edit mode 1 renames the Apply button to Commit.
        Assert.Equal("Commit", ((Button)Field(plugin, "btnApply")).Text);
        Click(plugin, "btnTransferProps_Click");
        Assert.Equal(0, host.Ints[IInteropMeanings.meaningTriggerPropertyTransfer]);
        Click(plugin, "btnClearAll_Click");
        // ClearAll and ClearPending both send meaningClear, with 0 and 1. Ints keeps only the last
        // value.
        Assert.Equal(0, host.Ints[IInteropMeanings.meaningClear]);
        Click(plugin, "btnClearPending_Click");
        Assert.Equal(1, host.Ints[IInteropMeanings.meaningClear]);
        Box(plugin).SelectedText = "Once";
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeSelectAll);
        Click(plugin, "btnUnderline_Click");
        Click(plugin, "btnCrossed_Click");
        Assert.Contains(">Once</Span>", Applied(host, plugin));
        Assert.Equal(0, Box(plugin).TextLength);
        // The style sent and shown after the Commit is the one the next typed text gets; Undo of
        // typing brings the text back in the style it was typed in.
        Assert.Equal(12, host.Style.Value.fontStyles);
        Assert.Equal(System.Drawing.Color.RoyalBlue, ((Button)Field(plugin, "btnUnderline")).BackColor);
        Type(plugin, "N");
        Click(plugin, "btnBold_Click");
        Type(plugin, "ow");
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeUndo);
        // Undo takes back only the last typed "w", so "N" keeps the regular style and "o" stays
        // bold.
        Assert.Matches("FontStyle=\"Regular\" UnderlineType=\"Line\" Strikethrough=\"True\" [^>]*>N</Span><Span [^>]*FontStyle=\"Bold\" UnderlineType=\"Line\" Strikethrough=\"True\" [^>]*>o</Span></Paragraph>", Applied(host, plugin));
        Assert.Equal(12, host.Style.Value.fontStyles);
    }

    [Fact]
    public void InjectedKeyCodesEditTheText()
    {
        ExampleHost host = new ExampleHost();
        PbPluginFormAbstract plugin = TextInput(host);
        RichTextBox box = Box(plugin);
        box.SelectedText = "Clip";
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeSelectAll);
        // 4 is the length of "Clip".
        Assert.Equal(4, box.SelectionLength);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeCut);
        Assert.Equal("", box.Text);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodePaste);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodePaste);
        Assert.Equal("ClipClip", box.Text.TrimEnd('\n')); // Mono pastes the copied paragraph mark too
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeUndo);
        string undone = box.Text;
        Assert.NotEqual("ClipClip", undone.TrimEnd('\n'));
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeRedo);
        Assert.Equal("ClipClip", box.Text.TrimEnd('\n'));
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeSelectAll);
        Assert.Equal(box.Text, box.SelectedText);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeCut);
        Assert.Equal("", box.Text);
        // An alignment and a style change are a step each; Undo and Redo bring the alignment back with the text.
        box.SelectedText = "Hi there";
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeSelectAll);
        Click(plugin, "btnTextAlignCenter_Click");
        Click(plugin, "btnBold_Click");
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeUndo);
        Assert.Equal("Hi there", box.Text);
        // The first Undo takes back only the bold step, so the style is 0 again and the centering
        // stays.
        Assert.Equal(0, host.Style.Value.fontStyles);
        Assert.Matches("^<RadDocument><Paragraph TextAlignment=\"Center\"><Span [^>]*FontStyle=\"Regular\"[^>]*>Hi there</Span></Paragraph></RadDocument>$", Applied(host, plugin));
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeUndo);
        Assert.Matches("^<RadDocument><Paragraph TextAlignment=\"Left\"><Span [^>]*FontStyle=\"Regular\"[^>]*>Hi there</Span></Paragraph></RadDocument>$", Applied(host, plugin));
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeRedo);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeRedo);
        Assert.Equal("Hi there", box.Text);
        Assert.Matches("^<RadDocument><Paragraph TextAlignment=\"Center\"><Span [^>]*FontStyle=\"Bold\"[^>]*>Hi there</Span></Paragraph></RadDocument>$", Applied(host, plugin));
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeUndo);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeSelectAll);
        Assert.Equal("Hi there", box.SelectedText);
        plugin.InjectKeyCodeMessage(IKeyCodes.keyCodeCut);
        Assert.Equal("", box.Text);
    }

    [Fact]
    public void SavedStateLoadsBack()
    {
        ExampleHost host = new ExampleHost();
        PbPluginFormAbstract plugin = TextInput(host);
        Box(plugin).SelectedText = "Kept";
        Box(plugin).SelectAll();
        Click(plugin, "btnBold_Click");
        plugin.Save();
        Box(plugin).SelectedText = "Lost";
        plugin.SaveStringLoaded(host.SaveStrings[plugin.pluginId]);
        Assert.Equal("Kept", Box(plugin).Text);
        Assert.Contains("FontStyle=\"Bold\"", Applied(host, plugin));
    }

    [Fact]
    public void LoaderRefusesAWrongRevisionAndTypesThatAreNoForms()
    {
        string folder = Folder("rules");
        Compile(folder, "public class Old : PbPluginFormConcrete, IPbPluginSVNVersion { public int GetVersion() { return 8799999; } }");
        Compile(folder, "public abstract class Abstract : PbPluginFormConcrete, IPbPluginVersion { public int GetVersion() { return 1; } }"
            + " public class NoForm : IPbPlugin, IPbPluginVersion { public PbPluginHost host { get; set; } public string name { get; set; }"
            + " public int pluginId { get; set; } public int GetVersion() { return 1; } }");
        // A native DLL beside them is no assembly.
        File.WriteAllBytes(Path.Combine(folder, "native.dll"), new byte[] { 0x4D, 0x5A, 0x90, 0 });
        LogHost host = new LogHost();
        // None of the compiled or native DLLs yields a plugin: wrong revision, abstract type, type
        // that is no form, and no assembly at all.
        Assert.Equal(0, Load(folder, host).GetPluginList().Count);
        Assert.Contains("SVN Revision mismatch: PandorasBox: 8800000 , Plugin: 8799999", host.Log);
        // Splitting on ".dll, " gives one more part than there are occurrences, so this checks the
        // log holds exactly three.
        Assert.Equal(3, host.Log.Split(new[] { ".dll, " }, StringSplitOptions.None).Length - 1);
    }

    [Fact]
    public void SeveralPluginsGetIdsInTurn()
    {
        string folder = Folder("ids");
        for (int i = 0; i < 3; i++)
            Compile(folder, "public class Plugin" + i + " : PbPluginFormConcrete, IPbPluginVersion { public int GetVersion() { return 0; } }");
        ExampleHost host = new ExampleHost();
        CL_PluginManager manager = Load(folder, host);
        Assert.Equal(3, manager.GetPluginList().Count);
        for (int id = 0; id < 3; id++)
            Assert.Same(host, manager.GetPluginList().Find(id).Instance.host);
        // Each of the three plugins got its own window, with ids 0, 1 and 2.
        Assert.Equal(new[] { 0, 1, 2 }, host.Windows.Keys.OrderBy(id => id));
    }

    private class LogHost : ExampleHost
    {
        /// <summary>
        /// Messages are appended with no separator between them.
        /// </summary>
        public string Log = "";

        public override void InvokeSetString(IInteropMeanings meaning, int pluginId, int contentId, string stringValue)
        {
            Log += stringValue;
            // The base call keeps printing and storing the string, as ExampleHost does.
            base.InvokeSetString(meaning, pluginId, contentId, stringValue);
        }
    }
}
