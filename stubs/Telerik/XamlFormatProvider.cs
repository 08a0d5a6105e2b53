// Stand-in for the XAML import and export of Telerik's WinForms rich-text editor
// (Telerik.WinControls.RichTextBox.FileFormats.Xaml), which no registry serves. Written from
// 007_TextInputPlugin's calls. A document is
//   <RadDocument><Paragraph TextAlignment="Center"><Span FontFamily="Arial" FontSize="48"
//     FontStyle="Bold, Italic" UnderlineType="Line" Strikethrough="True" ForeColor="#FFFFFFFF">text</Span>
//   </Paragraph></RadDocument>
// with sizes in DIP; an empty Span gives the style of the text typed next at that place.
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Telerik.WinControls.RichTextBox.Model;

namespace Telerik.WinControls.RichTextBox.FileFormats.Xaml
{
    public class XamlFormatProvider
    {
        /// <summary>Throws XmlException on text that is not well-formed XML.</summary>
        public RadDocument Import(string input)
        {
            XmlDocument xml = new XmlDocument { PreserveWhitespace = true };
            xml.LoadXml(input);
            RadDocument document = new RadDocument();
            System.Windows.Forms.RichTextBox box = document.Box;
            document.Quiet++;
            Font caretFont = null;
            Color caretColor = Color.Empty;
            bool first = true;
            // GetElementsByTagName finds Paragraph elements at any depth under the root, so
            // paragraphs nested in a Section element are read too.
            foreach (XmlElement paragraph in xml.DocumentElement.GetElementsByTagName("Paragraph"))
            {
                if (!first)
                    box.AppendText("\n");
                first = false;
                int paragraphStart = box.TextLength;
                foreach (XmlElement span in paragraph.GetElementsByTagName("Span"))
                {
                    Font font = ReadFont(span, box.Font);
                    Color color = span.HasAttribute("ForeColor")
                        ? Color.FromArgb(int.Parse(span.GetAttribute("ForeColor").TrimStart('#'), NumberStyles.HexNumber))
                        : box.ForeColor;
                    int start = box.TextLength;
                    if (span.InnerText.Length > 0)
                    {
                        box.AppendText(span.InnerText);
                        box.Select(start, span.InnerText.Length);
                        box.SelectionFont = font;
                        box.SelectionColor = color;
                    }
                    caretFont = font;
                    caretColor = color;
                }
                string alignment = paragraph.GetAttribute("TextAlignment");
                box.Select(paragraphStart, box.TextLength - paragraphStart);
                box.SelectionAlignment = alignment == "Center" ? HorizontalAlignment.Center
                    : alignment == "Right" ? HorizontalAlignment.Right : HorizontalAlignment.Left;
            }
            box.Select(box.TextLength, 0);
            // The caret at the end takes the style of the last span, also when that one is empty.
            if (caretFont != null)
                document.SetPending(caretFont, caretColor, box.TextLength);
            document.Quiet--;
            return document;
        }

        /// <summary>Writes the document as its RichTextBox gives it: styles in RTF, alignment by paragraph.</summary>
        public string Export(RadDocument document)
        {
            StringWriter text = new StringWriter(CultureInfo.InvariantCulture);
            using (XmlWriter xml = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                // Paragraphs are written straight under RadDocument, with no Section level between
                // them as in Telerik's document model.
                xml.WriteStartElement("RadDocument");
                int start = 0;
                foreach (RtfParagraph paragraph in new RtfReader(document.Box).Read())
                {
                    xml.WriteStartElement("Paragraph");
                    xml.WriteAttributeString("TextAlignment", document.AlignmentAt(start).ToString());
                    foreach (RtfRun run in paragraph.Runs)
                    {
                        start += run.Text.Length;
                        // An empty document keeps the style chosen for its first text.
                        if (document.Box.TextLength == 0)
                            WriteSpan(xml, "", document.CaretFont, document.CaretColor);
                        else
                            WriteSpan(xml, run.Text, run.Font, run.Color);
                    }
                    xml.WriteEndElement();
                    start++;
                }
                xml.WriteEndElement();
            }
            return text.ToString();
        }

        private static Font ReadFont(XmlElement span, Font font)
        {
            FontStyle style = span.HasAttribute("FontStyle")
                ? (FontStyle)Enum.Parse(typeof(FontStyle), span.GetAttribute("FontStyle")) : FontStyle.Regular;
            if (span.HasAttribute("UnderlineType") && span.GetAttribute("UnderlineType") != "None")
                style |= FontStyle.Underline;
            if (span.GetAttribute("Strikethrough") == "True")
                style |= FontStyle.Strikeout;
            float size = span.HasAttribute("FontSize")
                ? (float)Unit.DipToPoint(double.Parse(span.GetAttribute("FontSize"), CultureInfo.InvariantCulture)) : font.SizeInPoints;
            string family = span.HasAttribute("FontFamily") ? span.GetAttribute("FontFamily") : font.FontFamily.Name;
            return new Font(family, size, style, GraphicsUnit.Point);
        }

        private static void WriteSpan(XmlWriter xml, string text, Font font, Color color)
        {
            xml.WriteStartElement("Span");
            xml.WriteAttributeString("FontFamily", font.FontFamily.Name);
            xml.WriteAttributeString("FontSize", Unit.PointToDip(font.SizeInPoints).ToString("0.##", CultureInfo.InvariantCulture));
            xml.WriteAttributeString("FontStyle", (font.Style & (FontStyle.Bold | FontStyle.Italic)).ToString());
            xml.WriteAttributeString("UnderlineType", font.Underline ? "Line" : "None");
            xml.WriteAttributeString("Strikethrough", font.Strikeout ? "True" : "False");
            xml.WriteAttributeString("ForeColor", "#" + color.ToArgb().ToString("X8"));
            xml.WriteString(text);
            xml.WriteEndElement();
        }
    }
}
