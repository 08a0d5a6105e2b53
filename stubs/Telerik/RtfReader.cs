// Part of the stand-in for Telerik's rich-text editor (see XamlFormatProvider.cs): reads the RTF of a
// document's RichTextBox, its own account of text, fonts and colours, into paragraphs of
// styled runs. (Mono's RichTextBox answers SelectionFont at a style boundary from the style before it.)
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;

namespace Telerik.WinControls.RichTextBox.FileFormats.Xaml
{
    internal class RtfRun
    {
        public string Text;
        public Font Font;
        public Color Color;
    }

    internal class RtfParagraph
    {
        public readonly List<RtfRun> Runs = new List<RtfRun>();
    }

    internal class RtfReader
    {
        private class State
        {
            public string Destination;
            public int Font;
            public float Size = 12;
            public FontStyle Style;
            public int Color;

            public State Copy() { return (State)MemberwiseClone(); }
        }

        private readonly System.Windows.Forms.RichTextBox box;
        private readonly List<RtfParagraph> paragraphs = new List<RtfParagraph>();
        private RtfParagraph paragraph;
        private readonly Dictionary<int, string> fonts = new Dictionary<int, string>();
        private readonly List<Color> colors = new List<Color>();
        private readonly StringBuilder fontName = new StringBuilder();
        private readonly StringBuilder run = new StringBuilder();
        private int red, green, blue, fontIndex;
        private State state = new State();
        private Font runFont;
        private Color runColor;

        public RtfReader(System.Windows.Forms.RichTextBox box) { this.box = box; }

        public List<RtfParagraph> Read()
        {
            string rtf = box.Rtf;
            Stack<State> groups = new Stack<State>();
            {
                for (int i = 0; i < rtf.Length; i++)
                {
                    char c = rtf[i];
                    if (c == '{')
                        groups.Push(state.Copy());
                    else if (c == '}')
                        state = groups.Count > 0 ? groups.Pop() : state;
                    else if (c == '\\' && i + 1 < rtf.Length && "\\{}".IndexOf(rtf[i + 1]) >= 0)
                        Text(rtf[++i]);
                    else if (c == '\\' && i + 1 < rtf.Length && rtf[i + 1] == '\'')
                    {
                        // Every \'hh escape is decoded with code page 1252 whatever \ansicpg the
                        // RTF names, whereas the RTF specification decodes these bytes in the
                        // document's code page.
                        Text(Encoding.GetEncoding(1252).GetString(new[] { byte.Parse(rtf.Substring(i + 2, 2), NumberStyles.HexNumber) })[0]);
                        i += 3;
                    }
                    else if (c == '\\' && i + 1 < rtf.Length && rtf[i + 1] == '*')
                    {
                        state.Destination = "skip";
                        i++;
                    }
                    else if (c == '\\')
                    {
                        int j = i + 1;
                        while (j < rtf.Length && char.IsLetter(rtf[j]))
                            j++;
                        string word = rtf.Substring(i + 1, j - i - 1);
                        int k = j;
                        if (k < rtf.Length && rtf[k] == '-')
                            k++;
                        while (k < rtf.Length && char.IsDigit(rtf[k]))
                            k++;
                        int? value = k > j ? int.Parse(rtf.Substring(j, k - j), CultureInfo.InvariantCulture) : (int?)null;
                        if (k < rtf.Length && rtf[k] == ' ')
                            k++;
                        i = k - 1;
                        if (Control(word, value) && i + 1 < rtf.Length)
                            i++; // \\uN is followed by one stand-in character
                    }
                    else if (c != '\r' && c != '\n')
                        Text(c);
                }
                if (run.Length > 0 || paragraph != null || paragraphs.Count == 0)
                    EndParagraph();
            }
            return paragraphs;
        }

        /// <summary>True for \\u, whose stand-in character is skipped.</summary>
        private bool Control(string word, int? value)
        {
            int n = value ?? 1;
            switch (word)
            {
                case "fonttbl": case "colortbl": state.Destination = word; break;
                // Only these groups and groups opened with \* are skipped, so text of other
                // destinations, such as a \header group, is read as body text.
                case "stylesheet": case "info": case "pict": state.Destination = "skip"; break;
                case "f":
                    if (state.Destination == "fonttbl") fontIndex = n; else state.Font = n;
                    break;
                case "red": red = n; break;
                case "green": green = n; break;
                case "blue": blue = n; break;
                case "fs": state.Size = n / 2f; break;
                case "cf": state.Color = n; break;
                case "b": Set(FontStyle.Bold, n != 0); break;
                case "i": Set(FontStyle.Italic, n != 0); break;
                case "ul": Set(FontStyle.Underline, n != 0); break;
                case "ulnone": Set(FontStyle.Underline, false); break;
                case "strike": Set(FontStyle.Strikeout, n != 0); break;
                case "plain": state.Style = FontStyle.Regular; break;
                case "tab": Text('\t'); break;
                // Both words end a paragraph here, whereas in RTF \line is a line break inside the
                // same paragraph.
                case "par": case "line":
                    if (state.Destination == null) EndParagraph();
                    break;
                case "u": Text((char)n); return true;
            }
            return false;
        }

        private void Set(FontStyle style, bool on)
        {
            state.Style = on ? state.Style | style : state.Style & ~style;
        }

        private void Text(char c)
        {
            if (state.Destination == "fonttbl")
            {
                if (c == ';') { fonts[fontIndex] = fontName.ToString().Trim(); fontName.Length = 0; }
                else fontName.Append(c);
                return;
            }
            if (state.Destination == "colortbl")
            {
                if (c == ';') { colors.Add(Color.FromArgb(red, green, blue)); red = green = blue = 0; }
                return;
            }
            if (state.Destination != null)
                return;
            Font font = CurrentFont();
            Color color = CurrentColor();
            if (run.Length > 0 && (!font.Equals(runFont) || color.ToArgb() != runColor.ToArgb()))
                Flush();
            StartParagraph();
            runFont = font;
            runColor = color;
            run.Append(c);
        }

        private Font CurrentFont()
        {
            string family;
            if (!fonts.TryGetValue(state.Font, out family))
                family = box.Font.FontFamily.Name;
            return new Font(family, state.Size, state.Style, GraphicsUnit.Point);
        }

        private Color CurrentColor()
        {
            return state.Color < colors.Count ? colors[state.Color] : box.ForeColor;
        }

        private void StartParagraph()
        {
            if (paragraph == null)
                paragraph = new RtfParagraph();
        }

        private void Flush()
        {
            paragraph.Runs.Add(new RtfRun { Text = run.ToString(), Font = runFont, Color = runColor });
            run.Length = 0;
        }

        private void EndParagraph()
        {
            StartParagraph();
            if (run.Length > 0)
                Flush();
            else if (paragraph.Runs.Count == 0)
                paragraph.Runs.Add(new RtfRun { Text = "", Font = CurrentFont(), Color = CurrentColor() });
            paragraphs.Add(paragraph);
            paragraph = null;
        }
    }
}
