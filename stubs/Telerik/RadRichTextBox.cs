// Stand-in for Telerik's WinForms rich-text editor control (Telerik.WinControls.RichTextBox), which
// no registry serves. Written from 007_TextInputPlugin's calls, only the members it calls. It shows
// its RadDocument's WinForms RichTextBox and does the editing on it: text, selection, clipboard,
// undo, fonts, colours, alignment, word wrap and page colour. The theming settings are kept only.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.RichTextBox.Layout;
using Telerik.WinControls.RichTextBox.Model;
using Telerik.WinControls.RichTextBox.Model.Styles;

namespace Telerik.WinControls.RichTextBox
{
    public class RadRichTextBox : Control, ISupportInitialize
    {
        private RadDocument document;
        private DocumentLayoutMode layoutMode = DocumentLayoutMode.Flow;

        public RadRichTextBox()
        {
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            RichTextBoxElement = new RadRichTextBoxElement(this);
            RootElement = new RadElement().Add(RichTextBoxElement);
            Document = new RadDocument();
        }

        /// <summary>Raised when the style at the caret or of the selection may have changed.</summary>
        public event EventHandler CurrentEditingStyleChanged;

        public RadElement RootElement { get; private set; }

        public RadRichTextBoxElement RichTextBoxElement { get; private set; }

        public bool EnableTheming { get; set; }

        public string ThemeName { get; set; }

        /// <summary>
        /// Only stored in this stub, and no hyperlink tooltip is ever shown; Telerik's editor
        /// formats the tooltip it shows over a hyperlink with this string.
        /// </summary>
        public string HyperlinkToolTipFormatString { get; set; }

        public RadDocument Document
        {
            get { return document; }
            set
            {
                if (document != null)
                {
                    document.Box.SelectionChanged -= Box_SelectionChanged;
                    document.Box.TextChanged -= Box_SelectionChanged;
                    document.Box.GotFocus -= Box_GotFocus;
                    Controls.Remove(document.Box);
                }
                document = value;
                document.Box.Dock = DockStyle.Fill;
                document.Box.SelectionChanged += Box_SelectionChanged;
                document.Box.TextChanged += Box_SelectionChanged;
                document.Box.GotFocus += Box_GotFocus;
                Controls.Add(document.Box);
                UpdateView();
                OnCurrentEditingStyleChanged();
            }
        }

        public StyleDefinition CurrentEditingStyle
        {
            get { return new StyleDefinition(document.CaretFont, document.CaretColor); }
        }

        public DocumentLayoutMode LayoutMode
        {
            get { return layoutMode; }
            set
            {
                layoutMode = value;
                UpdateView();
            }
        }

        public RadElement GetChildAt(int index)
        {
            return RootElement.GetChildAt(index);
        }

        public new bool Focus()
        {
            return document.Box.Focus();
        }

        public void Copy() { document.Box.Copy(); }

        public void Cut() { document.Box.Cut(); }

        public void Paste() { document.Box.Paste(); }

        public void Undo() { document.Undo(); OnCurrentEditingStyleChanged(); }

        public void Redo() { document.Redo(); OnCurrentEditingStyleChanged(); }

        public void ToggleBold() { ToggleFontStyle(FontStyle.Bold); }

        public void ToggleItalic() { ToggleFontStyle(FontStyle.Italic); }

        public void ToggleUnderline() { ToggleFontStyle(FontStyle.Underline); }

        public void ToggleStrikethrough() { ToggleFontStyle(FontStyle.Strikeout); }

        public void ChangeFontFamily(string fontFamily)
        {
            Font font = document.CaretFont;
            ChangeStyle(new Font(fontFamily, font.SizeInPoints, font.Style, GraphicsUnit.Point), document.CaretColor);
        }

        /// <summary>Size in DIP.</summary>
        public void ChangeFontSize(double fontSize)
        {
            Font font = document.CaretFont;
            ChangeStyle(new Font(font.FontFamily, (float)Unit.DipToPoint(fontSize), font.Style, GraphicsUnit.Point), document.CaretColor);
        }

        public void ChangeTextForeColor(Color color)
        {
            ChangeStyle(document.CaretFont, color);
        }

        /// <summary>A RichTextBox has no justified layout: Justify is laid out, and read back, as Left.</summary>
        public void ChangeTextAlignment(RadTextAlignment alignment)
        {
            document.Change(() => document.Box.SelectionAlignment = alignment == RadTextAlignment.Center ? HorizontalAlignment.Center
                : alignment == RadTextAlignment.Right ? HorizontalAlignment.Right : HorizontalAlignment.Left);
            OnCurrentEditingStyleChanged();
        }

        public void BeginInit() { }

        public void EndInit() { }

        private void ToggleFontStyle(FontStyle style)
        {
            Font font = document.CaretFont;
            ChangeStyle(new Font(font, font.Style ^ style), document.CaretColor);
        }

        private void ChangeStyle(Font font, Color color)
        {
            document.ApplyStyle(font, color);
            OnCurrentEditingStyleChanged();
        }

        /// <summary>Word wrap, scroll bars and page colour of the shown document.</summary>
        internal void UpdateView()
        {
            if (document == null)
                return;
            System.Windows.Forms.RichTextBox box = document.Box;
            // Any mode but Flow only turns word wrap off in this stub, whereas Telerik's Paged
            // mode lays the text out on separate pages.
            box.WordWrap = layoutMode == DocumentLayoutMode.Flow;
            bool vertical = GetChildAt(0).GetChildAt(1).Visibility == ElementVisibility.Visible;
            bool horizontal = GetChildAt(0).GetChildAt(2).Visibility == ElementVisibility.Visible;
            box.ScrollBars = vertical && horizontal ? RichTextBoxScrollBars.Both
                : vertical ? RichTextBoxScrollBars.Vertical
                : horizontal ? RichTextBoxScrollBars.Horizontal : RichTextBoxScrollBars.None;
            // A RichTextBox can't be see-through: the page colour is laid over the control's own colour.
            Color page = RichTextBoxElement.PageBackground, under = BackColor;
            box.BackColor = Color.FromArgb((page.R * page.A + under.R * (255 - page.A)) / 255,
                (page.G * page.A + under.G * (255 - page.A)) / 255, (page.B * page.A + under.B * (255 - page.A)) / 255);
        }

        protected virtual void OnCurrentEditingStyleChanged()
        {
            if (CurrentEditingStyleChanged != null)
                CurrentEditingStyleChanged(this, EventArgs.Empty);
        }

        private void Box_SelectionChanged(object sender, EventArgs e)
        {
            if (document.Quiet == 0 && document.Settled)
                OnCurrentEditingStyleChanged();
        }

        private void Box_GotFocus(object sender, EventArgs e)
        {
            OnGotFocus(e);
        }
    }

    /// <summary>The editor's main element: the page, with the vertical (child 1) and horizontal
    /// (child 2) scroll bars.</summary>
    public class RadRichTextBoxElement : RadElement
    {
        private readonly RadRichTextBox owner;
        private Color pageBackground = Color.White;

        internal RadRichTextBoxElement(RadRichTextBox owner)
        {
            this.owner = owner;
            Add(new RadElement(), new RichTextBoxScrollBarElement(owner), new RichTextBoxScrollBarElement(owner));
        }

        public Color PageBackground
        {
            get { return pageBackground; }
            set
            {
                pageBackground = value;
                owner.UpdateView();
            }
        }
    }

    /// <summary>Children: 0 background fill, 1 separator fill, 2 and 3 the arrow buttons (fill, arrow,
    /// border), 4 the thumb (fill, border, image), 5 the border.</summary>
    public class RichTextBoxScrollBarElement : RadElement
    {
        private readonly RadRichTextBox owner;

        internal RichTextBoxScrollBarElement(RadRichTextBox owner)
        {
            this.owner = owner;
            Add(new Primitives.FillPrimitive(), new Primitives.FillPrimitive(), Button(), Button(),
                new RadElement().Add(new Primitives.FillPrimitive(), new Primitives.BorderPrimitive(), new Primitives.ImagePrimitive()),
                new Primitives.BorderPrimitive());
        }

        public override ElementVisibility Visibility
        {
            get { return base.Visibility; }
            set
            {
                base.Visibility = value;
                owner.UpdateView();
            }
        }

        private static RadElement Button()
        {
            return new RadElement().Add(new Primitives.FillPrimitive(), new Primitives.ArrowPrimitive(), new Primitives.BorderPrimitive());
        }
    }
}
