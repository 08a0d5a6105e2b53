// Stand-in for the element tree, primitives and command bar items of Telerik's WinForms controls
// (Telerik.WinControls.*), which no registry serves. Written from 007_TextInputPlugin's calls:
// only the members it calls. The colours and styles of these elements are kept but not painted,
// since the editor (RadRichTextBox.cs) draws with WinForms' own RichTextBox and its scroll bars;
// a scroll bar element's Visibility switches that box's scroll bar.
using System.Collections.Generic;
using System.Drawing;

namespace Telerik.WinControls
{
    public enum ElementVisibility { Visible, Hidden, Collapsed }

    public enum BorderBoxStyle { SingleBorder, FourBorders }

    public enum GradientStyles { Solid, Linear }

    public class RadElement
    {
        private readonly List<RadElement> children = new List<RadElement>();
        private ElementVisibility visibility = ElementVisibility.Visible;

        public bool AutoSize { get; set; }

        public virtual ElementVisibility Visibility
        {
            get { return visibility; }
            set { visibility = value; }
        }

        public RadElement GetChildAt(int index)
        {
            return children[index];
        }

        internal RadElement Add(params RadElement[] elements)
        {
            children.AddRange(elements);
            return this;
        }
    }
}

namespace Telerik.WinControls.Primitives
{
    public class BorderPrimitive : RadElement
    {
        public BorderBoxStyle BoxStyle { get; set; }
        public Color ForeColor { get; set; }
        public Color ForeColor2 { get; set; }
        public Color ForeColor3 { get; set; }
        public Color ForeColor4 { get; set; }
        public Color InnerColor { get; set; }
        public Color InnerColor2 { get; set; }
        public Color InnerColor3 { get; set; }
        public Color InnerColor4 { get; set; }
    }

    public class FillPrimitive : RadElement
    {
        public GradientStyles GradientStyle { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Color BackColor3 { get; set; }
        public Color BackColor4 { get; set; }
    }

    public class ArrowPrimitive : RadElement
    {
        public Color ForeColor { get; set; }
    }

    public class ImagePrimitive : RadElement
    {
        public Image Image { get; set; }
    }
}

namespace Telerik.WinControls.UI
{
    /// <summary>A separator item of a command bar; it holds its settings only.</summary>
    public class CommandBarSeparator : RadElement
    {
        public string AccessibleDescription { get; set; }
        public string AccessibleName { get; set; }
        public string DisplayName { get; set; }
        public string Name { get; set; }
        public bool VisibleInOverflowMenu { get; set; }
    }
}
