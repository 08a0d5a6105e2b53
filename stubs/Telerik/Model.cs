// Stand-in for the document model of Telerik's WinForms rich-text editor
// (Telerik.WinControls.RichTextBox.Model, .Styles, .Layout, .UI), which no registry serves.
// Written from 007_TextInputPlugin's calls, only the members it calls. A RadDocument keeps its
// text and formatting in a WinForms RichTextBox, which RadRichTextBox shows.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.RichTextBox.FileFormats.Xaml;
using Telerik.WinControls.RichTextBox.Layout;
using Telerik.WinControls.RichTextBox.Model.Styles;
using Telerik.WinControls.RichTextBox.UI;

namespace Telerik.WinControls.RichTextBox.UI
{
    /// <summary>0 is no underline.</summary>
    public enum UnderlineType { None, Line }
}

namespace Telerik.WinControls.RichTextBox.Layout
{
    public enum DocumentLayoutMode { Flow, FlowNoWrap }

    public class ParagraphLayoutBox
    {
        internal ParagraphLayoutBox(Telerik.WinControls.RichTextBox.Model.Paragraph paragraph)
        {
            AssociatedParagraph = paragraph;
        }

        public Telerik.WinControls.RichTextBox.Model.Paragraph AssociatedParagraph { get; private set; }
    }
}

namespace Telerik.WinControls.RichTextBox.Model.Styles
{
    /// <summary>Names one style property of a span.</summary>
    public sealed class StyleProperty
    {
        internal StyleProperty(string name) { Name = name; }

        public string Name { get; private set; }
    }

    /// <summary>The style of the text at the caret or selection, property by property.</summary>
    public class StyleDefinition
    {
        private readonly Dictionary<StyleProperty, object> values = new Dictionary<StyleProperty, object>();

        internal StyleDefinition(Font font, Color foreColor)
        {
            values[Span.FontFamilyProperty] = font.FontFamily.Name;
            values[Span.FontSizeProperty] = (float)Unit.PointToDip(font.SizeInPoints);
            values[Span.FontStyleProperty] = font.Style & (FontStyle.Bold | FontStyle.Italic);
            values[Span.UnderlineTypeProperty] = font.Underline ? UnderlineType.Line : UnderlineType.None;
            values[Span.StrikethroughProperty] = font.Strikeout;
            values[Span.ForeColorProperty] = foreColor;
        }

        public object GetPropertyValue(StyleProperty property)
        {
            return values[property];
        }
    }
}

namespace Telerik.WinControls.RichTextBox.Model
{
    public enum RadTextAlignment { Left, Center, Right, Justify }

    /// <summary>A run of text of one style; the editor's style properties.</summary>
    public class Span
    {
        /// <summary>Family name (string).</summary>
        public static readonly StyleProperty FontFamilyProperty = new StyleProperty("FontFamily");
        /// <summary>Size in DIP, 1/96 inch (float).</summary>
        public static readonly StyleProperty FontSizeProperty = new StyleProperty("FontSize");
        /// <summary>Bold and Italic of System.Drawing.FontStyle.</summary>
        public static readonly StyleProperty FontStyleProperty = new StyleProperty("FontStyle");
        public static readonly StyleProperty UnderlineTypeProperty = new StyleProperty("UnderlineType");
        public static readonly StyleProperty StrikethroughProperty = new StyleProperty("Strikethrough");
        public static readonly StyleProperty ForeColorProperty = new StyleProperty("ForeColor");
    }

    /// <summary>DIP (1/96 inch) to point (1/72 inch) and back.</summary>
    public static class Unit
    {
        public static double DipToPoint(double dip) { return dip * 72 / 96; }

        public static double PointToDip(double point) { return point * 96 / 72; }
    }

    public class Paragraph
    {
        internal Paragraph(RadTextAlignment alignment) { TextAlignment = alignment; }

        public RadTextAlignment TextAlignment { get; private set; }

        /// <summary>A RichTextBox lays every paragraph out single-spaced with no space after it.</summary>
        public double LineSpacing { get { return 1; } }

        public double SpacingAfter { get { return 0; } }
    }

    public class DocumentSelection
    {
        private readonly RadDocument document;

        internal DocumentSelection(RadDocument document) { this.document = document; }

        /// <summary>Mono's RichTextBox.SelectAll just after its Rtf is set selects nothing.</summary>
        public void SelectAll() { document.Box.Select(0, document.Box.TextLength); }
    }

    public class DocumentStatisticsInfo
    {
        internal DocumentStatisticsInfo(int charactersCount) { CharactersCount = charactersCount; }

        public int CharactersCount { get; private set; }
    }

    public class RadDocument
    {
        /// <summary>Holds the text and its formatting; RadRichTextBox shows it.</summary>
        internal readonly System.Windows.Forms.RichTextBox Box = new System.Windows.Forms.RichTextBox();
        /// <summary>Above 0 while the document moves the selection itself (import, export), which then
        /// reports no style change.</summary>
        internal int Quiet;
        // Style chosen at a caret with no selection, or of the text typed from runStart on, for the
        // text typed there next.
        private Font pendingFont;
        private Color pendingColor;
        private int pendingAt = -1;
        private int runStart;
        private int length;
        // Mono's RichTextBox undoes little and redoes nothing: the document keeps its own history.
        private readonly System.Collections.Generic.Stack<Step> undo = new System.Collections.Generic.Stack<Step>();
        private readonly System.Collections.Generic.Stack<Step> redo = new System.Collections.Generic.Stack<Step>();
        private Step last;
        private bool restoring;

        /// <summary>The document at one step of its history: its RTF, the length of its text (Mono's
        /// RTF may end in a paragraph mark that reads back as one more paragraph) and the alignment
        /// of each paragraph, which Mono's RTF leaves out.</summary>
        private class Step
        {
            public string Rtf;
            public int Length;
            public HorizontalAlignment[] Alignments;
        }

        public RadDocument()
        {
            Box.BorderStyle = BorderStyle.None;
            // Mono restyles all text with the box's font and colour when its window is made: it is made now.
            Box.CreateControl();
            Box.HideSelection = false;
            Box.TextChanged += Box_TextChanged;
            Box.SelectionChanged += Box_SelectionChanged;
            Box.KeyPress += Box_KeyPress;
            Selection = new DocumentSelection(this);
            last = Now();
        }

        internal void Undo() { Restore(undo, redo); }

        internal void Redo() { Restore(redo, undo); }

        private void Restore(System.Collections.Generic.Stack<Step> from, System.Collections.Generic.Stack<Step> to)
        {
            if (from.Count == 0)
                return;
            to.Push(Now());
            restoring = true;
            Step step = from.Pop();
            Quiet++;
            Box.Rtf = step.Rtf;
            Box.Select(step.Length, Box.TextLength - step.Length);
            Box.SelectedText = "";
            string text = Box.Text;
            for (int at = 0, i = 0; i < step.Alignments.Length; at = text.IndexOf('\n', at) + 1, i++)
            {
                Box.Select(at, 0);
                Box.SelectionAlignment = step.Alignments[i];
            }
            Box.Select(Box.TextLength, 0);
            Quiet--;
            last = step;
            restoring = false;
        }

        /// <summary>The document as it is now, for the history.</summary>
        private Step Now()
        {
            string rtf = Box.Rtf, text = Box.Text;
            List<HorizontalAlignment> alignments = new List<HorizontalAlignment>();
            int start = Box.SelectionStart, selected = Box.SelectionLength;
            Quiet++;
            for (int at = 0; alignments.Count == 0 || at > 0; at = text.IndexOf('\n', at) + 1)
            {
                Box.Select(at, 0);
                alignments.Add(Box.SelectionAlignment);
            }
            Box.Select(start, selected);
            Quiet--;
            return new Step { Rtf = rtf, Length = text.Length, Alignments = alignments.ToArray() };
        }

        /// <summary>Makes a change of style or alignment one step of the history.</summary>
        internal void Change(System.Action change)
        {
            undo.Push(Now());
            redo.Clear();
            change();
            last = Now();
        }

        public DocumentSelection Selection { get; private set; }

        public DocumentPosition CaretPosition
        {
            get { return new DocumentPosition(this, Box.SelectionStart); }
        }

        public DocumentStatisticsInfo GetStatisticsInfo()
        {
            return new DocumentStatisticsInfo(Box.TextLength);
        }

        /// <summary>Deletes the selected text; its style stays at the caret.</summary>
        public void Delete(bool deletePrevious)
        {
            if (Box.SelectionLength == 0)
                return;
            SetPending(CaretFont, CaretColor, Box.SelectionStart);
            Box.SelectedText = "";
        }

        private bool HasPending
        {
            get { return pendingFont != null && Box.SelectionLength == 0 && Box.SelectionStart == pendingAt; }
        }

        internal Font CaretFont
        {
            get { return HasPending ? pendingFont : CaretRun().Font; }
        }

        internal Color CaretColor
        {
            get { return HasPending ? pendingColor : CaretRun().Color; }
        }

        /// <summary>The run of the first selected character, or at a caret of the character before it
        /// (after it at the start of a paragraph), whose style typed text takes.</summary>
        private RtfRun CaretRun()
        {
            int index = Box.SelectionStart;
            string text = Box.Text;
            if (Box.SelectionLength == 0 && index > 0 && text[index - 1] != '\n')
                index--;
            RtfRun found = null;
            foreach (RtfParagraph paragraph in new RtfReader(Box).Read())
                foreach (RtfRun run in paragraph.Runs)
                {
                    found = run;
                    if (index < run.Text.Length)
                        return run;
                    index -= run.Text.Length;
                    if (run == paragraph.Runs[paragraph.Runs.Count - 1] && index-- == 0)
                        return run;
                }
            return found;
        }

        /// <summary>Styles the selection, or with none the text typed next at the caret.</summary>
        internal void ApplyStyle(Font font, Color color)
        {
            if (Box.SelectionLength > 0)
                Change(() =>
                {
                    Box.SelectionFont = font;
                    Box.SelectionColor = color;
                });
            else
                SetPending(font, color, Box.SelectionStart);
        }

        internal void SetPending(Font font, Color color, int at)
        {
            pendingFont = font;
            pendingColor = color;
            pendingAt = runStart = at;
        }

        internal RadTextAlignment AlignmentAt(int offset)
        {
            HorizontalAlignment alignment;
            if (offset == Box.SelectionStart)
                alignment = Box.SelectionAlignment;
            else
            {
                int start = Box.SelectionStart, selected = Box.SelectionLength;
                Quiet++;
                Box.Select(offset, 0);
                alignment = Box.SelectionAlignment;
                Box.Select(start, selected);
                Quiet--;
            }
            return alignment == HorizontalAlignment.Center ? RadTextAlignment.Center
                : alignment == HorizontalAlignment.Right ? RadTextAlignment.Right : RadTextAlignment.Left;
        }

        private void Box_TextChanged(object sender, System.EventArgs e)
        {
            Step now = Now();
            if (!restoring && now.Rtf != last.Rtf)
            {
                undo.Push(last);
                redo.Clear();
            }
            last = now;
            Typed();
        }

        private void Box_SelectionChanged(object sender, System.EventArgs e)
        {
            // The caret moved away without typing: the chosen style is dropped.
            if (Quiet == 0 && Settled && Box.SelectionStart != pendingAt)
                pendingFont = null;
        }

        /// <summary>False between a change of the text and its TextChanged, which Mono raises after
        /// SelectionChanged.</summary>
        internal bool Settled
        {
            get { return Box.TextLength == length; }
        }

        private void Box_KeyPress(object sender, KeyPressEventArgs e)
        {
            // A typed character is put in and the whole typed run styled here: Mono's own typing
            // after a change of style moves that style onto the wrong characters.
            if (char.IsControl(e.KeyChar))
                return;
            if (!HasPending)
                SetPending(CaretFont, CaretColor, Box.SelectionStart);
            e.Handled = true;
            Quiet++;
            Box.SelectedText = e.KeyChar.ToString();
            pendingAt = Box.SelectionStart;
            Box.Select(runStart, pendingAt - runStart);
            Box.SelectionFont = pendingFont;
            Box.SelectionColor = pendingColor;
            Box.Select(pendingAt, 0);
            last = Now();
            Quiet--;
        }

        private void Typed()
        {
            // Other changes of the text drop the chosen style, unless the caret is still where it was chosen.
            if (Quiet == 0 && Box.TextLength != length && !HasPending)
                pendingFont = null;
            length = Box.TextLength;
        }
    }
}

namespace Telerik.WinControls.RichTextBox
{
    using Telerik.WinControls.RichTextBox.Model;

    /// <summary>A place in a document, as a character offset.</summary>
    public class DocumentPosition
    {
        private readonly RadDocument document;
        private int offset;

        internal DocumentPosition(RadDocument document, int offset)
        {
            this.document = document;
            this.offset = offset;
        }

        public ParagraphLayoutBox GetCurrentParagraphBox()
        {
            return new ParagraphLayoutBox(new Paragraph(document.AlignmentAt(offset)));
        }

        public void MoveToPosition(DocumentPosition position)
        {
            offset = position.offset;
            document.Box.Select(System.Math.Min(offset, document.Box.TextLength), 0);
        }
    }
}
