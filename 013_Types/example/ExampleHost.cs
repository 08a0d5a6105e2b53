/*
 * Implements the host side of the plugin interface for a WinForms demo. When a plugin hands over
 * its window handle, the host wraps the plugin's control in a Form of its own with Edit and State
 * menus and files that Form under the plugin id in Windows. Set calls are printed and kept in
 * Strings, Ints, SaveStrings and Style. Get calls are answered from that state: text input returns
 * the last text set, the default style is rebuilt from the kept TextStyle and font, and edit mode
 * and background come from public fields. Strings and Ints are keyed by meaning only, so all
 * plugins share them.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using PbPluginTypes;

namespace PluginHost
{
    /// <summary>The text style a text plugin sets as binary data under meaningSetDefaultTextStyle.</summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct TextStyle
    {
        /// <summary>
        /// The bits combine, so 15 = 1 + 2 + 4 + 8 turns on all four styles.
        /// </summary>
        public int fontStyles; // 1 bold, 2 italic, 4 underline, 8 strikethrough
        public float fontSize; // DIP
        public float fontSizeAsPoint;
        /// <summary>
        /// The color is packed into one int, with alpha in the high byte.
        /// </summary>
        public int argb;
        public byte alignment; // 0 left, 1 center, 2 right, 3 justify
        public float lineSpacing;
        public float spacingAfter;
    }

    /// <summary>
    /// The host's part of the plugin interface: shows each plugin in a window of its own (with the
    /// host's edit and save commands), keeps what a plugin sets, answers what it gets and prints
    /// what it sends.
    /// </summary>
    public class ExampleHost : PbPluginHost
    {
        /// <summary>
        /// This array is indexed by TextStyle.alignment, 0 to 3. An alignment above 3 makes
        /// DefaultStyle throw IndexOutOfRangeException.
        /// </summary>
        private static readonly string[] alignments = { "Left", "Center", "Right", "Justify" };

        /// <summary>
        /// SendHwndToHost fills this, keyed by plugin id, and the caller looks windows up here
        /// after loading so it can show them.
        /// </summary>
        public readonly Dictionary<int, Form> Windows = new Dictionary<int, Form>();
        public readonly Dictionary<IInteropMeanings, string> Strings = new Dictionary<IInteropMeanings, string>();
        public readonly Dictionary<IInteropMeanings, int> Ints = new Dictionary<IInteropMeanings, int>();
        /// <summary>
        /// Holds the last save string of each plugin. The Reload menu reads it, so using Reload
        /// before the first Save throws KeyNotFoundException.
        /// </summary>
        public readonly Dictionary<int, string> SaveStrings = new Dictionary<int, string>();
        /// <summary>
        /// Stays null until some plugin sends meaningSetDefaultTextStyle.
        /// </summary>
        public TextStyle? Style;
        /// <summary>0 update, 1 commit.</summary>
        public int EditMode;
        /// <summary>
        /// An opaque color, 0xFF1E2838, returned as a packed ARGB int.
        /// </summary>
        public int Background = Color.FromArgb(255, 30, 40, 56).ToArgb();

        public override void SendHwndToHost(IntPtr hWnd, string pluginName, int pluginId)
        {
            Console.WriteLine("plugin {0} \"{1}\" shown", pluginId, pluginName);
            // Mono has no reparenting of native windows; the plugin's control is placed in the window.
            PbPluginFormAbstract plugin = (PbPluginFormAbstract)Control.FromHandle(hWnd);
            MenuStrip menu = new MenuStrip();
            ToolStripMenuItem edit = new ToolStripMenuItem("Edit");
            foreach (IKeyCodes code in new[] { IKeyCodes.keyCodeCopy, IKeyCodes.keyCodeCut, IKeyCodes.keyCodePaste,
                IKeyCodes.keyCodeUndo, IKeyCodes.keyCodeRedo, IKeyCodes.keyCodeSelectAll })
            {
                // The local copy gives each menu handler its own key value.
                IKeyCodes key = code;
                // Substring(7) removes the "keyCode" prefix from the enum name, so keyCodeCopy
                // appears as "Copy".
                edit.DropDownItems.Add(code.ToString().Substring(7), null, (s, e) => plugin.InjectKeyCodeMessage(key));
            }
            ToolStripMenuItem state = new ToolStripMenuItem("State");
            state.DropDownItems.Add("Save", null, (s, e) => plugin.Save());
            state.DropDownItems.Add("Reload", null, (s, e) => plugin.SaveStringLoaded(SaveStrings[pluginId]));
            menu.Items.AddRange(new ToolStripItem[] { edit, state });
            // The extra 24 pixels of height make room for the menu strip above the plugin.
            Form window = new Form { Text = pluginName + " " + pluginId, ClientSize = new Size(plugin.Width, plugin.Height + 24) };
            plugin.Dock = DockStyle.Fill;
            window.Controls.Add(plugin);
            // The plugin is added before the menu. Docking is laid out from the last-added control
            // back, so the menu takes its top strip first and the filled plugin gets the rest.
            window.Controls.Add(menu);
            window.MainMenuStrip = menu;
            // A second handle with the same id replaces the earlier window.
            Windows[pluginId] = window;
        }

        public override void SetSaveString(string pluginName, int pluginId, string saveString)
        {
            Console.WriteLine("plugin {0} saves: {1}", pluginId, saveString);
            SaveStrings[pluginId] = saveString;
        }

        public override IntPtr InvokeGetData(IInteropMeanings meaning, int pluginId, int contentId)
        {
            // No data get is answered: plugins always receive a null pointer.
            return IntPtr.Zero;
        }

        public override string InvokeGetString(IInteropMeanings meaning, int pluginId, int contentId)
        {
            string value;
            // Text input is answered with the last string set under meaningSetTextInput. If none
            // was set, TryGetValue leaves value null.
            if (meaning == IInteropMeanings.meaningGetTextInput)
                Strings.TryGetValue(IInteropMeanings.meaningSetTextInput, out value);
            else if (meaning == IInteropMeanings.meaningGetDefaultTextStyle)
                value = DefaultStyle();
            else
                value = null;
            // Every meaning without an answer returns "", never null.
            return value ?? "";
        }

        public override int InvokeGetInt(IInteropMeanings meaning, int pluginId, int contentId)
        {
            if (meaning == IInteropMeanings.meaningGetEditorMode)
                return EditMode;
            if (meaning == IInteropMeanings.meaningGetBackgroundColor)
                return Background;
            // Any other int meaning is answered with 0.
            return 0;
        }

        public override double InvokeGetDouble(IInteropMeanings meaning, int pluginId, int contentId)
        {
            return 0;
        }

        public override void InvokeSetData(IInteropMeanings meaning, int pluginId, int contentId, IntPtr pValue)
        {
            // The plugin frees the data on return: it is copied at once.
            if (meaning != IInteropMeanings.meaningSetDefaultTextStyle)
                return;
            TextStyle style = (TextStyle)Marshal.PtrToStructure(pValue, typeof(TextStyle));
            Style = style;
            // The invariant culture keeps a decimal point in the sizes, and X8 prints the color as
            // eight hex digits.
            Console.WriteLine(string.Format(CultureInfo.InvariantCulture,
                "plugin {0} {1}: styles {2} size {3} DIP ({4} pt) argb {5:X8} alignment {6} line spacing {7} spacing after {8}",
                pluginId, meaning, style.fontStyles, style.fontSize, style.fontSizeAsPoint, style.argb, style.alignment,
                style.lineSpacing, style.spacingAfter));
        }

        public override void InvokeSetString(IInteropMeanings meaning, int pluginId, int contentId, string stringValue)
        {
            Console.WriteLine("plugin {0} {1}: {2}", pluginId, meaning, stringValue);
            // A later value for the same meaning replaces the earlier one, whichever plugin sent
            // it.
            Strings[meaning] = stringValue;
        }

        public override void InvokeSetInt(IInteropMeanings meaning, int pluginId, int contentId, int intValue)
        {
            Console.WriteLine("plugin {0} {1}: {2}", pluginId, meaning, intValue);
            Ints[meaning] = intValue;
        }

        public override void InvokeSetDouble(IInteropMeanings meaning, int pluginId, int contentId, double doubleValue)
        {
            // Doubles are only printed, not kept.
            Console.WriteLine("plugin {0} {1}: {2}", pluginId, meaning, doubleValue);
        }

        /// <summary>The kept style and font as a text document with no text (empty before a plugin set one).</summary>
        private string DefaultStyle()
        {
            if (Style == null)
                return "";
            TextStyle style = Style.Value;
            string font;
            // font stays null if no plugin set a font, and then FontFamily is left out of the
            // span.
            Strings.TryGetValue(IInteropMeanings.meaningSetEditorStylesFont, out font);
            // For example, fontStyles 15: 15 & 3 = 3 is printed as "Bold, Italic", bit 4 gives
            // UnderlineType "Line", and bit 8 gives Strikethrough "True". The span has no text,
            // only the style.
            return string.Format(CultureInfo.InvariantCulture,
                "<RadDocument><Paragraph TextAlignment=\"{0}\"><Span {1}FontSize=\"{2}\" FontStyle=\"{3}\" UnderlineType=\"{4}\" Strikethrough=\"{5}\" ForeColor=\"#{6:X8}\" /></Paragraph></RadDocument>",
                alignments[style.alignment], font == null ? "" : "FontFamily=\"" + font + "\" ", style.fontSize,
                (FontStyle)(style.fontStyles & 3), (style.fontStyles & 4) != 0 ? "Line" : "None", (style.fontStyles & 8) != 0, style.argb);
        }
    }
}
