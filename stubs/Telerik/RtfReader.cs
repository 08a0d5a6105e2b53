// Part of the stand-in for Telerik's rich-text editor (see XamlFormatProvider.cs): reads the RTF of a
// document's RichTextBox (its own account of text, fonts, colours and alignment) into the XAML form.
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml;
using Telerik.WinControls.RichTextBox.Model;

namespace Telerik.WinControls.RichTextBox.FileFormats.Xaml
{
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

        private readonly RadDocument document;
        private readonly Dictionary<int, string> fonts = new Dictionary<int, string>();
        private readonly List<Color> colors = new List<Color>();
        private readonly StringBuilder fontName = new StringBuilder();
        private readonly StringBuilder run = new StringBuilder();
        private int red, green, blue, fontIndex;
        private string alignment = "Left";
        private State state = new State();
        private Font runFont;
        private Color runColor;
        private XmlWriter xml;
        private bool inParagraph;
        private int paragraphs;

        public RtfReader(RadDocument document) { this.document = document; }

        public string Read()
        {
            string rtf = document.Box.Rtf;
            Stack<State> groups = new Stack<State>();
            StringWriter text = new StringWriter(CultureInfo.InvariantCulture);
            using (xml = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                xml.WriteStartElement("RadDocument");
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
                if (run.Length > 0 || inParagraph || paragraphs == 0)
                    EndParagraph();
                xml.WriteEndElement();
            }
            return text.ToString();
        }

        /// <summary>True for \\u, whose stand-in character is skipped.</summary>
        private bool Control(string word, int? value)
        {
            int n = value ?? 1;
            switch (word)
            {
                case "fonttbl": case "colortbl": state.Destination = word; break;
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
                case "pard": alignment = "Left"; break;
                case "ql": alignment = "Left"; break;
                case "qc": alignment = "Center"; break;
                case "qr": alignment = "Right"; break;
                case "qj": alignment = "Justify"; break;
                case "tab": Text('\t'); break;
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
                family = document.Box.Font.FontFamily.Name;
            return new Font(family, state.Size, state.Style, GraphicsUnit.Point);
        }

        private Color CurrentColor()
        {
            return state.Color < colors.Count ? colors[state.Color] : document.Box.ForeColor;
        }

        private void StartParagraph()
        {
            if (inParagraph)
                return;
            xml.WriteStartElement("Paragraph");
            xml.WriteAttributeString("TextAlignment", alignment);
            inParagraph = true;
        }

        private void Flush()
        {
            XamlFormatProvider.WriteSpan(xml, run.ToString(), runFont, runColor);
            run.Length = 0;
        }

        private void EndParagraph()
        {
            StartParagraph();
            if (run.Length > 0)
                Flush();
            else if (document.Box.TextLength == 0)
                XamlFormatProvider.WriteSpan(xml, "", document.CaretFont, document.CaretColor);
            else
                XamlFormatProvider.WriteSpan(xml, "", CurrentFont(), CurrentColor());
            xml.WriteEndElement();
            inParagraph = false;
            paragraphs++;
        }
    }
}
