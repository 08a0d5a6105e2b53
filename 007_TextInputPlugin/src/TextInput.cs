/*
 * Hosts a Telerik rich text editor as a host-application plugin form, exchanging the edited
 * document with the host as XAML through base.host calls. Init records the skin and disables the
 * form. TextInput_Load then fills the font list, applies default formatting, skins the scrollbars
 * and finally sets Loaded. ObservedLoaded enables editing from the host's default style, and
 * ObservedUpdated replaces the text when the host reports hint 3000. Whenever the caret's
 * formatting changes, UpdateDefaultStyles packs an EditorStyles value into unmanaged memory for
 * the host and the toolbar is refreshed. The Loaded, updatingControls and observedUpdating flags
 * keep handlers from treating the form's own control and document changes as user edits.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using PbPluginTypes;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextBox.Model;
using Telerik.WinControls.RichTextBox.Model.Styles;
using Telerik.WinControls.RichTextBox.Layout;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.XPath;
namespace TextInputPlugin
{
    public partial class TextInput : PbPluginFormConcrete, IPbPluginSVNVersion
    {
                       
        // state of editor at the moment: description contains information that
        // is used by coloring assistant
        public EditorStyles currentStyle = new EditorStyles();
        /// <summary>
        /// Set while the form itself writes to controls (UpdateControls, and the background change
        /// in ObservedUpdated). Every formatting click handler and both font combos return early
        /// while it is true, so programmatic changes to combo text or selection are not applied
        /// back to the document.
        /// </summary>
        private bool updatingControls = false;
        /// <summary>
        /// True only while ObservedUpdated runs, so replacing the document there does not make
        /// rtbInput_CurrentEditingStyleChanged push the just-loaded style back to the host.
        /// </summary>
        private bool observedUpdating = false;
        /// <summary>
        /// Set in Init and read in TextInput_Load, which runs later, to choose scrollbar colors and
        /// dark or light button images; defaults to dark.
        /// </summary>
        private bool m_isDarkSkin = true;
        /// <summary>
        /// Toggle flags for the Left, Center and Right buttons. Turning one on clears the other
        /// two; clicking an active one again turns it off, and SetAlignment then falls back to
        /// Left.
        /// </summary>
        private bool m_alignLeft = false;
        private bool m_alignCenter = false;
        private bool m_alignRight = false;
        /// <summary>
        /// The justify flag toggles on its own; its handler leaves the other three flags untouched,
        /// and their handlers leave this one untouched.
        /// </summary>
        private bool m_alignBlock = false;

        /// <summary>
        /// Set at the end of TextInput_Load. The wrap checkbox, both font combos and the
        /// editing-style handler ignore events until then, so defaults applied while loading are
        /// not taken as edits.
        /// </summary>
        public bool Loaded = false;

        // define a structure for easier reading and writing of data
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct EditorStyles
        {
            /// <summary>
            /// Bit set built in UpdateDefaultStyles: 1 bold, 2 italic, 4 underline, 8
            /// strikethrough. For example, bold plus underline gives 5.
            /// </summary>
            public int fontStyles;
            /// <summary>
            /// Size in device-independent pixels, exactly as the editor returns it.
            /// </summary>
            public float fontSize;
            /// <summary>
            /// The same size converted to points and rounded to one decimal; for example, 48 DIP
            /// gives 36.0.
            /// </summary>
            public float fontSizeAsPoint;
            /// <summary>
            /// Text color packed into one int by Color.ToArgb.
            /// </summary>
            public int argb;
            /// <summary>
            /// Paragraph alignment stored as the byte value of the RadTextAlignment enum.
            /// </summary>
            public byte alignment;
            /// <summary>
            /// Line spacing and, below, spacing after, both read from the caret's paragraph and
            /// cast to float.
            /// </summary>
            public float lineSpacing;
            public float spacingAfter;

            #region Operators for comaring two instances

            /// <inheritdoc/>
            public override bool Equals(object obj)
            {
                // Any object that is not an EditorStyles, including null, is unequal; otherwise
                // the == operator decides.
                return obj is EditorStyles && this == (EditorStyles)obj;
            }

            /// <inheritdoc/>
            public override int GetHashCode()
            {
                // XORs the same six fields that == compares, so equal values give equal hashes.
                // fontSizeAsPoint is left out of both; this stays consistent because
                // UpdateDefaultStyles derives it from fontSize.
                return fontStyles.GetHashCode() ^ fontSize.GetHashCode() ^ argb.GetHashCode() ^ alignment.GetHashCode() ^ lineSpacing.GetHashCode() ^ spacingAfter.GetHashCode();
            }

            /// <summary>
            /// Equality overload operator.
            /// </summary>
            /// <remarks>Compare each of the members of the two instances.</remarks>
            /// <param name="left">Left side value.</param>
            /// <param name="right">Right side value.</param>
            /// <returns>Returns <c>true</c> if the left and the right is the same instances.</returns>
            public static bool operator ==(EditorStyles left, EditorStyles right)
            {
                // Exact field-by-field comparison with no tolerance on the float fields, and
                // fontSizeAsPoint is not compared. UpdateDefaultStyles relies on this to notify
                // the host only when some compared field differs.
                return left.alignment == right.alignment && left.argb == right.argb && left.fontSize == right.fontSize && left.fontStyles == right.fontStyles && left.lineSpacing == right.lineSpacing && left.spacingAfter == right.spacingAfter;
            }

            /// <summary>
            /// Non-Equality overload operator.
            /// </summary>
            /// <remarks>Compare each of the members of the two instances.</remarks>
            /// <param name="left">Left side value.</param>
            /// <param name="right">Right side value.</param>
            /// <returns>Returns <c>true</c> if the left and the right is different.</returns>
            public static bool operator !=(EditorStyles left, EditorStyles right)
            {
                // Written as the De Morgan negation of ==, so for any pair exactly one of the two
                // operators returns true.
                return left.alignment != right.alignment || left.argb != right.argb || left.fontSize != right.fontSize || left.fontStyles != right.fontStyles || left.lineSpacing != right.lineSpacing || left.spacingAfter != right.spacingAfter;
            }
            #endregion

        }
        /// <summary>
        ///  Constructor
        /// </summary>
        public TextInput()
        {            
            // Creates the designer controls and wires their events; rtbInput and the buttons used
            // by every other method exist only after this call.
            InitializeComponent();

            // Also the key under which Save stores the plugin's XAML with the host.
            this.name = "Text Input Editor";           
        }

        /// <summary>
        /// Called when plugin initializes itself. Tells is whether the skin
        /// is dark or not. Plugins have to design themselves accordingly
        /// </summary>
        /// <param name="isDarkSkin"></param>
        public override void Init(bool isDarkSkin)            
        {
            // Kept for TextInput_Load, which runs after Init and chooses images and scrollbar
            // colors from it.
            m_isDarkSkin = isDarkSkin;
            // The form stays disabled until the host reports an observed object through
            // ObservedLoaded; ObservedDeleting disables it again.
            this.Enabled = false;

            // set tooltips
            ToolTip t = new ToolTip();
            // The transfer button shows only an image, so this tooltip is its only label.
            t.SetToolTip(this.btnTransferProps, "Transfer style properties");
            // set focus to radtextbox when start editing
            rtbInput.Focus();
        }


        /// <summary>
        /// Gets the svn version of this class.
        /// </summary>
        /// <returns>The svn version of this class.</returns>
        public int GetVersion()
        {
            // Parses the constant string on every call, so the result never varies.
            return Convert.ToInt32("8800000");
        }

        /// <summary>
        /// Nothing is released here; the contained controls are released through Dispose.
        /// </summary>
        public override void Destroy()
        {
        }

        /// <summary>
        /// Called when we host wants to tell extension that data associated 
        /// with this plugin has changed. 
        /// It will have been loaded prior to this method being called.
        /// </summary>
        /// <param name="hint">Update hint; only 3000 (data modified/selection changed) is handled</param>
        public override void ObservedUpdated(int hint)
        {
            // Just update if data was modified/selection changed
            if (hint != 3000)
                return;

            // Raised before the document is replaced, so the style-changed handler stays quiet
            // during the import and the control updates that follow.
            observedUpdating = true;

            // The host returns the current text as XAML, or an empty string when there is none.
            string rtfTextIn = base.host.InvokeGetString(IInteropMeanings.meaningGetTextInput, this.pluginId, this.contentId);

            // Empty text clears the editor instead of importing. The delete runs only when
            // characters exist, so an already empty document is left as it is.
            if (rtfTextIn.Length == 0)
            {
                if (rtbInput.Document.GetStatisticsInfo().CharactersCount > 0)
                {
                    rtbInput.Document.Selection.SelectAll();
                    rtbInput.Document.Delete(false);
                }
            }
            else
            {
                // On an XmlException the previous document stays in the editor and a message box
                // reports it. Execution then continues with the mode and background updates below.
                try
                {
                    Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider xmlFormatProvider = new Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider();
                    Telerik.WinControls.RichTextBox.Model.RadDocument doc = xmlFormatProvider.Import(rtfTextIn);
                    // Assigning a new document replaces all content and formatting in one step.
                    rtbInput.Document = doc;
                }
                catch (System.Xml.XmlException)
                {                
                    MessageBox.Show("The text has an unknown format and cannot be shown in the editor.", "Unknown Format",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }


            // Mode 0 labels the button Update and hides the clear label and buttons; any other
            // mode labels it Commit and shows them. btnApply_Click checks the same mode to decide
            // whether to keep or clear the text after sending it.
            if (base.host.InvokeGetInt(IInteropMeanings.meaningGetEditorMode, this.pluginId, this.contentId) == 0)
            {
                this.btnApply.Text = "Update";
                this.lbClear.Hide();
                this.btnClearAll.Hide();
                this.btnClearPending.Hide();
            }
            else
            {
                this.btnApply.Text = "Commit";
                this.lbClear.Show();
                this.btnClearAll.Show();
                this.btnClearPending.Show();
            }

            // Guards the background change so that any control handler triggered meanwhile does
            // nothing.
            updatingControls = true;
            // pass the current background color to plugin
            int iCol = base.host.InvokeGetInt(IInteropMeanings.meaningGetBackgroundColor, this.pluginId, this.contentId);
            // The host's int is read as packed ARGB; for example, unchecked((int)0xFF000000) is
            // opaque black.
            Color col = System.Drawing.Color.FromArgb(iCol);
            rtbInput.RichTextBoxElement.PageBackground = col;
            updatingControls = false;

            // Cleared last, after every change above, so later editing-style events are handled
            // again.
            observedUpdating = false;
        }

        /// <summary>
        /// Called when an object gets selected, the window is being opened, and the
        /// object has existing data. Note that there is no SaveObservedObject. Just
        /// leave the references for any object pointers alone in save: their
        /// associated objects will do their own Save.
        /// </summary>
        /// <param name="dmxId">DesignTime object id</param>
        /// <param name="dmxFolderId">DesignTime object folder id</param>
        /// <param name="contentName">
        /// Possible larger scope area of data to load. Depends on what the
        /// implementation of this class is doing.
        /// </param>
        public override void ObservedLoaded(int dmxId, int dmxFolderId, string contentName)
        {
            
            // update controls when loading text item //

            // show controls for updating
            this.Enabled = true;

            // The host's default text style arrives as a XAML document and is imported the same
            // way ObservedUpdated imports text.
            string styleXAML = base.host.InvokeGetString(IInteropMeanings.meaningGetDefaultTextStyle, this.pluginId, this.contentId);

            // An XmlException is swallowed here with no message, unlike in ObservedUpdated. The
            // previous document then stays and is cleared below.
            try
            {
                Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider xmlFormatProvider = new Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider();
                Telerik.WinControls.RichTextBox.Model.RadDocument doc = xmlFormatProvider.Import(styleXAML);
                rtbInput.Document = doc;
            }
            catch (System.Xml.XmlException)
            {
            }

            // Clearing all content leaves an empty editor whether or not the import succeeded, so
            // only the caret's current formatting remains for the two refresh calls below.
            rtbInput.Document.Selection.SelectAll();
            rtbInput.Document.Delete(false);

            // put focus to edit field
            rtbInput.Focus();


            // Update button state & combo boxes

            Telerik.WinControls.RichTextBox.Model.Styles.StyleDefinition style = this.rtbInput.CurrentEditingStyle;
            // Sets the font combos and toggle highlights from the caret's style;
            // UpdateParagraphStyles then highlights the caret paragraph's alignment.
            UpdateFontStyles(style);
            UpdateParagraphStyles(style);
        }

        /// <summary>
        /// Empties the editor before disabling it, so no text from the previous object is left when
        /// another is loaded.
        /// </summary>
        public override void ObservedDeleting()
        {
            // clean up text
            rtbInput.Document.Selection.SelectAll();
            rtbInput.Document.Delete(false);

            // do not allow control as long as it does not observe an object
            this.Enabled = false;
        }

        /// <summary>
        /// Size (i.e. editor) has been resized. Adjust the plugins accordingly.
        /// </summary>
        public override void SetTabSize(int width, int height)
        {
            // resize width; height only grows beyond the minimum height
            int w = width - 50;
            // Height starts from the current height and is replaced only by a value above
            // MinimumSize.Height, which the designer sets to 200. Width is always 50 less than
            // given: SetTabSize(600, 150) keeps the current height at width 550, while
            // SetTabSize(600, 300) gives 550 by 300.
            int h = this.Size.Height;

            if (height > this.MinimumSize.Height)
                h = height;

            this.Size = new Size(w, h);
        }

        /// <inheritdoc/>
        public override void Save()
        {
            // The editor's document, as XAML like Apply sends it, is this plugin's saved state.
            Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider xmlFormatProvider = new Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider();
            // Stored under this.name; SaveStringLoaded imports the same XAML back into the editor.
            base.host.SetSaveString(this.name, this.pluginId, xmlFormatProvider.Export(rtbInput.Document));
        }

        /// <inheritdoc/>
        public override void SaveStringLoaded(string saveString)
        {
            Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider xmlFormatProvider = new Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider();
            // There is no catch here, so anything Import throws on a malformed string reaches the
            // caller.
            rtbInput.Document = xmlFormatProvider.Import(saveString);
        }

        /// <inheritdoc/>
        public override void ProjectLoaded()
        {
            // Most your loading goes here. At this time, your plugin is 
            // considered loaded in the UI. You've been instantiated, all the
            // instances of your plugin have been objected, Init called, and
            // SaveStringLoaded called for all the plugins.
        }

        /// <summary>
        /// No state in this form is reset when a project is unloaded.
        /// </summary>
        public override void ProjectUnloaded()
        {
        }
        /// <summary>
        /// Sets text alignment
        /// </summary>
        /// <param name="alignment">text alignment</param>
        private void SetAlignment(RadTextAlignment alignment, bool state)
        {
            // A false state means the button was just switched off, so the paragraph goes back to
            // Left; for example, SetAlignment(Center, false) applies Left.
            RadTextAlignment al = RadTextAlignment.Left;
            if(state)
                al = alignment;

            // The choice is applied through the editor's own alignment command.
            rtbInput.ChangeTextAlignment(al);
        }
        /// <summary>
        /// Called to update user interface controls. 
        /// </summary>
        private void UpdateControls()
        {
            // Held true across both refreshes, so setting combo text and button colors does not
            // re-enter the click and selection handlers.
            updatingControls = true;

            Telerik.WinControls.RichTextBox.Model.Styles.StyleDefinition style = this.rtbInput.CurrentEditingStyle;
            UpdateFontStyles(style);
            UpdateParagraphStyles(style);
            updatingControls = false;
        }

        /// <summary>
        /// Update the default styles from current text.
        /// </summary>
        private bool UpdateDefaultStyles()
        {
            // The caret's current editing style, the same source UpdateFontStyles reads for
            // display.
            StyleDefinition defaultStyleDefinition = rtbInput.CurrentEditingStyle;   

            // Collect new settings
            EditorStyles newEdtStyle = new EditorStyles();

            // Starts with no bits; each active decoration below ORs in its own bit.
            newEdtStyle.fontStyles = 0;

            // Text size                        
            float fontsizeDips = (float)defaultStyleDefinition.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.FontSizeProperty); // in DIP { for DIP and pnt see http://msdn.microsoft.com/en-us/library/system.windows.frameworkelement.fontsize(v=vs.110).aspx }

            // Kept in DIP as read; fontSizeAsPoint holds the point form.
            newEdtStyle.fontSize = fontsizeDips;
            // A DIP is 1/96 inch and a point 1/72 inch, so points = DIP × 0.75, rounded to one
            // decimal. For example, 48 DIP gives 36.0 and 18.7 DIP gives 14.0.
            newEdtStyle.fontSizeAsPoint = (float)Math.Round(Telerik.WinControls.RichTextBox.Model.Unit.DipToPoint(fontsizeDips),1);

            // Font
            FontStyle fontStyle = (FontStyle)defaultStyleDefinition.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.FontStyleProperty);

            // Checks each flag separately, so bold italic sets both bits 1 and 2, giving 3.
            if (fontStyle.HasFlag(FontStyle.Bold))                                
                newEdtStyle.fontStyles |= 1;

            if (fontStyle.HasFlag(FontStyle.Italic))
                newEdtStyle.fontStyles |= 2;
     
            // The underline type is compared with 0, the no-underline value, so every underline
            // kind sets the same bit 4.
            if ((short)(Telerik.WinControls.RichTextBox.UI.UnderlineType)defaultStyleDefinition.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.UnderlineTypeProperty) != 0) // 0 means: no underline
                newEdtStyle.fontStyles |= 4;

            if ((Boolean)defaultStyleDefinition.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.StrikethroughProperty))
                newEdtStyle.fontStyles |= 8;
                                    

            // Coloring
            Color col = (Color)defaultStyleDefinition.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.ForeColorProperty);
            // ToArgb packs alpha, red, green and blue into one int; for example, opaque white is
            // -1 (0xFFFFFFFF).
            newEdtStyle.argb = col.ToArgb();
                                       
            // paragraph attributes
            Telerik.WinControls.RichTextBox.Model.Paragraph defaultParagraph = rtbInput.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;

            // Paragraph values come from the paragraph under the caret, not from the editing style
            // read above.
            newEdtStyle.alignment = (byte)defaultParagraph.TextAlignment;
            newEdtStyle.lineSpacing = (float)defaultParagraph.LineSpacing;
            newEdtStyle.spacingAfter = (float)defaultParagraph.SpacingAfter;

            // update status info in coloring agent
            if (currentStyle != newEdtStyle)
            {
                // Stored before the host call, so a repeated event with the same style returns
                // false and skips both the host and UpdateControls.
                currentStyle = newEdtStyle;

                // Write new meta data to DMX
                IntPtr mem = Marshal.AllocHGlobal(Marshal.SizeOf(newEdtStyle));
                // The struct holds only value fields in sequential layout. It marshals to 28
                // bytes: four 4-byte fields, the byte padded to 4, then two more 4-byte floats.
                Marshal.StructureToPtr(newEdtStyle, mem, true);
                base.host.InvokeSetData(IInteropMeanings.meaningSetDefaultTextStyle, this.pluginId, this.contentId, mem);
                // Freed right after the call, so the pointer is valid only while InvokeSetData
                // runs.
                Marshal.FreeHGlobal(mem);

                // A true result makes rtbInput_CurrentEditingStyleChanged refresh the toolbar;
                // false means nothing compared differed from currentStyle.
                return true;
            }

            return false;
        }

        /// <summary>
        /// Set PushButton bold,italicized and underlined
        /// </summary>
        /// <param name="style">representation of a style</param>        
        private void UpdateFontStyles(StyleDefinition style)
        {
            // font family
            string fontName = (string)style.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.FontFamilyProperty);
            // Shows the family name of the caret's style in the combo.
            cmbFontFamily.Text = fontName;

            // Text size
            float fontSize = (float)style.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.FontSizeProperty); // in DIP { for DIP and pnt see http://msdn.microsoft.com/en-us/library/system.windows.frameworkelement.fontsize(v=vs.110).aspx }
            // Converted from DIP to points for display, matching the point values in the size
            // list; 16 DIP shows as 12.
            fontSize = (float)Math.Round(Telerik.WinControls.RichTextBox.Model.Unit.DipToPoint(fontSize),1);
            cmbFontSize.Text = fontSize.ToString();

            // Bold, Italics, Strikeout

            FontStyle fontStyle = (FontStyle)style.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.FontStyleProperty);

            // An active decoration turns its button RoyalBlue; an inactive one gets the system
            // control color.
            if (fontStyle.HasFlag(FontStyle.Bold))
                btnBold.BackColor = Color.RoyalBlue;
            else
                btnBold.BackColor = Color.FromKnownColor(KnownColor.Control);

            if (fontStyle.HasFlag(FontStyle.Italic))
                btnItalic.BackColor = Color.RoyalBlue;
            else
                btnItalic.BackColor = Color.FromKnownColor(KnownColor.Control);

            if ((Boolean)style.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.StrikethroughProperty))
                btnCrossed.BackColor = Color.RoyalBlue;
            else
                btnCrossed.BackColor = Color.FromKnownColor(KnownColor.Control);
            
            // Any non-zero underline type counts as underlined, the same test UpdateDefaultStyles
            // uses.
            if ((short)(Telerik.WinControls.RichTextBox.UI.UnderlineType)style.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.UnderlineTypeProperty) != 0) // 0 means: no underline
                btnUnderline.BackColor = Color.RoyalBlue;
            else
                btnUnderline.BackColor = Color.FromKnownColor(KnownColor.Control);

        }
        /// <summary>
        /// Set PushButton aligment
        /// </summary>
        /// <param name="style">representation of a style</param>        
        private void UpdateParagraphStyles(StyleDefinition style)
        {
            // text alignment and justification
            RadTextAlignment textAlignment = rtbInput.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph.TextAlignment;
            
            // Each of the four buttons is blue only when the caret paragraph's alignment equals
            // its value, so at most one is highlighted, and an alignment outside these four leaves
            // all of them in the control color.
            if (textAlignment == RadTextAlignment.Left)
                btnTextAlignLeft.BackColor = Color.RoyalBlue;
            else
                btnTextAlignLeft.BackColor = Color.FromKnownColor(KnownColor.Control);

            if (textAlignment == RadTextAlignment.Right)
                btnTextAlignRight.BackColor = Color.RoyalBlue;
            else
                btnTextAlignRight.BackColor = Color.FromKnownColor(KnownColor.Control);

            if (textAlignment == RadTextAlignment.Center)
                btnTextAlignCenter.BackColor = Color.RoyalBlue;
            else
                btnTextAlignCenter.BackColor = Color.FromKnownColor(KnownColor.Control);

            if (textAlignment == RadTextAlignment.Justify)
                btnTextAlignBlock.BackColor = Color.RoyalBlue;
            else
                btnTextAlignBlock.BackColor = Color.FromKnownColor(KnownColor.Control);

        }


        /// <summary>
        /// Sets the colors of a scrollbar
        /// </summary>
        /// <param name="scrollBar">scrollbar</param>
        /// <param name="darkSkin">true if skin is dark</param>
        private void SkinScrollbar(Telerik.WinControls.RadElement scrollBar, bool darkSkin)
        {
            // Light: BG: 212,208,200 Separator: 169,164,158 Border: 100,100,100 BGButtons: 212,208,200
            // Dark:  BG: 70,83,102 Separator: 53,65,81 Border: 188,195, 204 BGButtons: 70,83,102

            Color gBorderCol = System.Drawing.Color.FromArgb(0x00,0x00,0x00);
            // Light-skin colors are set first and replaced below when darkSkin is true; the frame
            // border is black in both skins.
            Color gSeparatorCol = System.Drawing.Color.FromArgb(169,164,158);
            Color gButtonBorderCol = System.Drawing.Color.FromArgb(100, 100,100);
            Color gBGCol = System.Drawing.Color.FromArgb(212,208,200);

            // The dark skin swaps in its separator, arrow and background colors.
            if (darkSkin)
            {
                gBorderCol = System.Drawing.Color.FromArgb(0x00, 0x00, 0x00);
                gSeparatorCol = System.Drawing.Color.FromArgb(53,65,81);
                gButtonBorderCol = System.Drawing.Color.FromArgb(188,195,204);
                gBGCol = System.Drawing.Color.FromArgb(70,83,102);
            }

            // Children are addressed by index: 5 frame border, 1 separator fill, 2 up button, 3
            // down button, 4 middle thumb, 0 background fill. Each cast throws
            // InvalidCastException if the element tree differs from this order.
            Telerik.WinControls.Primitives.BorderPrimitive theFrame = (Telerik.WinControls.Primitives.BorderPrimitive)scrollBar.GetChildAt(5);

            theFrame.BoxStyle = Telerik.WinControls.BorderBoxStyle.SingleBorder;

            theFrame.ForeColor = gBorderCol;
            ((Telerik.WinControls.Primitives.FillPrimitive)scrollBar.GetChildAt(1)).BackColor = gSeparatorCol;

            // Up arrow button and its border                        
            Telerik.WinControls.RadElement upbutton = scrollBar.GetChildAt(2);
            // Inside each arrow button, child 0 is the fill, 1 the arrow and 2 the border.
            Telerik.WinControls.Primitives.ArrowPrimitive arrowUpButton = (Telerik.WinControls.Primitives.ArrowPrimitive)upbutton.GetChildAt(1);
            // The arrow glyph takes the button-border color: 100,100,100 in the light skin and
            // 188,195,204 in the dark.
            arrowUpButton.ForeColor = gButtonBorderCol;


            Telerik.WinControls.Primitives.BorderPrimitive buttonBorder = (Telerik.WinControls.Primitives.BorderPrimitive)upbutton.GetChildAt(2);

            // Gives the up button a single black border; the down button gets the same below.
            buttonBorder.BoxStyle = Telerik.WinControls.BorderBoxStyle.SingleBorder;
            buttonBorder.InnerColor = Color.Black;
            buttonBorder.ForeColor = Color.Black;

            // BG fill
            ((Telerik.WinControls.Primitives.FillPrimitive)scrollBar.GetChildAt(0)).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)upbutton.GetChildAt(0)).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)upbutton.GetChildAt(0)).BackColor = gBGCol;

            // Down arrow button and its border
            Telerik.WinControls.RadElement downbutton = scrollBar.GetChildAt(3);
            Telerik.WinControls.Primitives.ArrowPrimitive arrowDownButton = (Telerik.WinControls.Primitives.ArrowPrimitive)downbutton.GetChildAt(1);
            arrowDownButton.ForeColor = gButtonBorderCol;
            ((Telerik.WinControls.Primitives.FillPrimitive)downbutton.GetChildAt(0)).GradientStyle = Telerik.WinControls.GradientStyles.Solid;
            ((Telerik.WinControls.Primitives.FillPrimitive)downbutton.GetChildAt(0)).BackColor = gBGCol;

            ((Telerik.WinControls.Primitives.BorderPrimitive)downbutton.GetChildAt(2)).ForeColor = Color.Black;
            Telerik.WinControls.Primitives.BorderPrimitive bottombuttonBorder = (Telerik.WinControls.Primitives.BorderPrimitive)downbutton.GetChildAt(2);
            bottombuttonBorder.BoxStyle = Telerik.WinControls.BorderBoxStyle.SingleBorder;
            bottombuttonBorder.InnerColor = Color.Black;
            bottombuttonBorder.ForeColor = Color.Black;

            // Middle button
            Telerik.WinControls.RadElement middlebutton = scrollBar.GetChildAt(4);

            // All four gradient stops get the background color, so the thumb fill shows as one
            // flat color.
            Telerik.WinControls.Primitives.FillPrimitive mBgFill = (Telerik.WinControls.Primitives.FillPrimitive)middlebutton.GetChildAt(0);
            mBgFill.BackColor2 = gBGCol;
            mBgFill.BackColor3 = gBGCol;
            mBgFill.BackColor4 = gBGCol;
            mBgFill.BackColor = gBGCol;

            { 
                Telerik.WinControls.Primitives.ImagePrimitive mButtonImage = (Telerik.WinControls.Primitives.ImagePrimitive)middlebutton.GetChildAt(2);
                // Removing the thumb's image leaves only its fill and border visible.
                mButtonImage.Image = null;

                // In the light skin the thumb's inner border takes the background color, so only
                // the black outer border stands out; the dark skin keeps its separator color
                // there.
                if (!darkSkin)
                    gSeparatorCol = gBGCol;
                Telerik.WinControls.Primitives.BorderPrimitive mBorder = (Telerik.WinControls.Primitives.BorderPrimitive)middlebutton.GetChildAt(1);
                mBorder.InnerColor = gSeparatorCol;
                mBorder.InnerColor2 = gSeparatorCol;
                mBorder.InnerColor3 = gSeparatorCol;
                mBorder.InnerColor4 = gSeparatorCol;
                mBorder.ForeColor = Color.Black;
                mBorder.ForeColor2 = Color.Black;
                mBorder.ForeColor3 = Color.Black;
                mBorder.ForeColor4 = Color.Black;
            }
        }

        /// <inheritdoc />
        public override void InjectWindowsMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
        }
        /// <inheritdoc />
        public override void InjectKeyCodeMessage(IKeyCodes keyCode)
        {
            // Maps the host's key commands to the editor's clipboard, undo, redo and select-all
            // actions, each returning focus to the editor; any other key code is ignored.
            switch (keyCode)
            {
                case IKeyCodes.keyCodeCopy:
                    rtbInput.Copy();
                    rtbInput.Focus();
                    break;
                case IKeyCodes.keyCodeCut:
                    rtbInput.Cut();
                    rtbInput.Focus();
                    break;
                case IKeyCodes.keyCodePaste:
                    rtbInput.Paste();
                    rtbInput.Focus();
                    break;
                case IKeyCodes.keyCodeUndo:
                    rtbInput.Undo();
                    rtbInput.Focus();
                    break;
                case IKeyCodes.keyCodeRedo:
                    rtbInput.Redo();
                    rtbInput.Focus();
                    break;
                case IKeyCodes.keyCodeSelectAll:
                    rtbInput.Document.Selection.SelectAll();
                    rtbInput.Focus();
                    break;
            }

        }
        /// <summary>
        /// Populates control with some values
        /// </summary>
        private void TextInput_Load(object sender, EventArgs e)
        {
            ////////////
            //// set font style, font type, font size, text aligment 

            // get all available fonts as combo box items
            System.Drawing.Text.InstalledFontCollection fonts = new System.Drawing.Text.InstalledFontCollection();
            // Only families that offer regular, bold and italic are added, and idx counts only
            // added families, so arial_idx is Arial's position in items.
            List<string> items = new List<string>();
            int idx = 0;
            // Stays 0 when Arial is not installed, which selects the first listed family.
            int arial_idx = 0;
            foreach (System.Drawing.FontFamily fa in fonts.Families)
            {
                if (fa.IsStyleAvailable(FontStyle.Regular) &&
                    fa.IsStyleAvailable(FontStyle.Bold) &&
                    fa.IsStyleAvailable(FontStyle.Italic))
                {
                    items.Add(fa.Name);
                    if (fa.Name.Equals("Arial"))
                        arial_idx = idx;
                    ++idx;
                }
            }
            // Binding and selecting here fire SelectedIndexChanged, which returns early because
            // Loaded is still false.
            this.cmbFontFamily.DataSource = items;
            this.cmbFontFamily.SelectedIndex = arial_idx;

            // make font size field an editable combo box
            this.cmbFontSize.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cmbFontSize_KeyDown);


            ////////////
            //// set text foreground = white

            rtbInput.ChangeTextForeColor(Color.White);

            ////////////
            //// set font size

            cmbFontSize.SelectedIndex = 13;

            /////////////
            //// set font to Arial

            rtbInput.ChangeFontFamily("Arial");

            // cmbFontSize is in points and needs to be converted to DIPs
            float fontSize = float.Parse("36");
            // Points to DIP is × 96/72, so 36 pt becomes 48.0 DIP, the unit ChangeFontSize takes.
            fontSize = (float)Math.Round(Telerik.WinControls.RichTextBox.Model.Unit.PointToDip(fontSize),1);

            this.rtbInput.ChangeFontSize(fontSize);


            // The editor's first child holds the vertical scrollbar at index 1 and the horizontal
            // one at 2, the same elements the designer collapses.
            Telerik.WinControls.RadElement vBar = rtbInput.GetChildAt(0).GetChildAt(1);            
            SkinScrollbar(vBar, m_isDarkSkin);
            Telerik.WinControls.RadElement hBar = rtbInput.GetChildAt(0).GetChildAt(2);
            SkinScrollbar(hBar, m_isDarkSkin);


            // Picks image resources to match the skin recorded in Init; the designer assigns the
            // light versions by default.
            if (m_isDarkSkin)
            {
                rtbInput.BackgroundImage = global::TextInputPlugin.Properties.Resources.bg_alpha_Dark;

                btnRedo1.BackgroundImage = global::TextInputPlugin.Properties.Resources.redo_Dark;                
                btnUndo1.BackgroundImage = global::TextInputPlugin.Properties.Resources.undo_Dark;
                btnTextCol.BackgroundImage = global::TextInputPlugin.Properties.Resources.fontcolor_Dark;
                btnTextAlignLeft.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignleft_Dark;
                btnTextAlignRight.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignright_Dark;
                btnTextAlignCenter.BackgroundImage = global::TextInputPlugin.Properties.Resources.aligncenter_Dark;
                btnTextAlignBlock.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignjustify_Dark;                
                btnCut1.BackgroundImage = global::TextInputPlugin.Properties.Resources.cut_Dark;
                btnCopy1.BackgroundImage = global::TextInputPlugin.Properties.Resources.copy_Dark;
                btnPaste1.BackgroundImage = global::TextInputPlugin.Properties.Resources.paste_Dark;
                btnTransferProps.BackgroundImage = global::TextInputPlugin.Properties.Resources.property_transfer_dark;
            }
            else
            {
                rtbInput.BackgroundImage = global::TextInputPlugin.Properties.Resources.bg_alpha_Light;
				
                btnRedo1.BackgroundImage = global::TextInputPlugin.Properties.Resources.redo_Light;                
                btnUndo1.BackgroundImage = global::TextInputPlugin.Properties.Resources.undo_Light;
                btnTextCol.BackgroundImage = global::TextInputPlugin.Properties.Resources.fontcolor_Light;
                btnTextAlignLeft.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignleft_Light;
                btnTextAlignRight.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignright_Light;
                btnTextAlignCenter.BackgroundImage = global::TextInputPlugin.Properties.Resources.aligncenter_Light;
                btnTextAlignBlock.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignjustify_Light;
                btnCut1.BackgroundImage = global::TextInputPlugin.Properties.Resources.cut_Light;
                btnCopy1.BackgroundImage = global::TextInputPlugin.Properties.Resources.copy_Light;
                btnPaste1.BackgroundImage = global::TextInputPlugin.Properties.Resources.paste_Light;
                btnTransferProps.BackgroundImage = global::TextInputPlugin.Properties.Resources.property_transfer_light;
            }

            // Set last, after every default above is applied, so the guarded handlers start
            // responding only now.
            Loaded = true;

        }

        /// <summary>
        /// Runs whenever the caret's formatting changes; ignored before loading finishes and while
        /// ObservedUpdated replaces the document.
        /// </summary>
        private void rtbInput_CurrentEditingStyleChanged(object sender, EventArgs e)
        {
            if (!Loaded || observedUpdating)
                return;
            
            // The toolbar is refreshed only when the style differs from currentStyle, which is
            // also the case in which it was sent to the host.
            if(UpdateDefaultStyles())
            {
                UpdateControls();                
            }

        }
        // Text color
        private void btnTextCol_Click(object sender, EventArgs e)
        {
            // The color dialog opens only when the form is not updating controls.
            if (updatingControls)
                return;

            // Cancel leaves the text color unchanged; focus returns to the editor in both cases.
            DialogResult colorSel = colorDialog1.ShowDialog(this);

            if (colorSel == DialogResult.OK)
            {
                // Rebuilding from ToArgb gives a plain ARGB color without the known-color identity
                // the dialog may return.
                Color color = Color.FromArgb(colorDialog1.Color.ToArgb());
                rtbInput.ChangeTextForeColor(color);
            }
            this.rtbInput.Focus();
        }

        // Cut
        private void btnCut1_Click(object sender, EventArgs e)
        {
            // Cut, paste, undo and redo each return focus to the editor so typing can continue.
            this.rtbInput.Cut();
            this.rtbInput.Focus();
        }

        // Copy
        private void btnCopy1_Click(object sender, EventArgs e)
        {
            this.rtbInput.Copy();
        }

        // Paste
        private void btnPaste1_Click(object sender, EventArgs e)
        {
            this.rtbInput.Paste();
            this.rtbInput.Focus();
        }

        // Undo
        private void btnUndo1_Click(object sender, EventArgs e)
        {
            this.rtbInput.Undo();
            this.rtbInput.Focus();
        }

        // Redo
        private void btnRedo1_Click(object sender, EventArgs e)
        {
            this.rtbInput.Redo();
            this.rtbInput.Focus();
        }

        // Set Alignment left
        private void btnTextAlignLeft_Click(object sender, EventArgs e)
        {
            // Ignored while the form updates controls, as in every formatting handler.
            if (updatingControls)
                return;

            // Turning Left on clears Center and Right. A second click turns Left off, and
            // SetAlignment then applies Left anyway.
            if (!m_alignLeft)
            {
                m_alignLeft = true;
                m_alignCenter = false;
                m_alignRight = false;
            }
            else
                m_alignLeft = false;

            SetAlignment(RadTextAlignment.Left ,m_alignLeft);
        }

        // Set Alignment center
        private void btnTextAlignCenter_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            // For example, the first click sets Center; a second click clears m_alignCenter and
            // SetAlignment applies Left.
            if (!m_alignCenter)
            {
                m_alignCenter = true;
                m_alignLeft = false;
                m_alignRight = false;
            }
            else
                m_alignCenter = false;

            SetAlignment(RadTextAlignment.Center, m_alignCenter);
        }

        // Set Alignment right
        private void btnTextAlignRight_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            if (!m_alignRight)
            {
                m_alignRight = true;
                m_alignLeft = false;
                m_alignCenter = false;
            }
            else
                m_alignRight = false;

            SetAlignment(RadTextAlignment.Right, m_alignRight);
        }

        // Set Alignment Blocksatz
        private void btnTextAlignBlock_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            // Only m_alignBlock toggles here; the designer hides and disables this button.
            if (!m_alignBlock)
            {
                m_alignBlock = true;
            }
            else
                m_alignBlock = false;

            SetAlignment(RadTextAlignment.Justify, m_alignBlock);
        }
               
        // Set Bold
        private void btnBold_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;
                                
            // The highlight is not changed here; UpdateFontStyles sets it when the toolbar is next
            // refreshed.
            rtbInput.ToggleBold();
        }

        // Set Italic
        private void btnItalic_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            rtbInput.ToggleItalic();
        }

        // Set Underline
        private void btnUnderline_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            rtbInput.ToggleUnderline();
        }
 
        // set Strikethrough
        private void btnCrossed_Click(object sender, EventArgs e)
        {
            if (updatingControls)
                return;

            rtbInput.ToggleStrikethrough();
        }

        // Automatisch Zeilenumbruch
        private void cbxWrapText_CheckedChanged(object sender, EventArgs e)
        {
            // Ignores the designer's initial check state before loading and any change made while
            // controls are updating.
            if (!Loaded)
                return;

            if (updatingControls)
                return;

            // Switches between wrapping and non-wrapping layout from the editor's current mode,
            // not from the checkbox's Checked value.
            if (rtbInput.LayoutMode == DocumentLayoutMode.Flow)
                rtbInput.LayoutMode = DocumentLayoutMode.FlowNoWrap;
            else
                rtbInput.LayoutMode = DocumentLayoutMode.Flow;
            // Repaints the editor with the new layout.
            rtbInput.Update();
        }

        // enter fontsize by keyboard
        private void cmbFontSize_KeyDown(object sender, KeyEventArgs e)
        {
            // Only the Enter key applies a typed size; other keys edit the combo text as usual.
            if (e.KeyCode == Keys.Return)
            {
                if (updatingControls)
                    return;

                float fontSize;
                // Non-numeric text is ignored without a message.
                if (!float.TryParse(cmbFontSize.Text, out fontSize))
                    return;
                // Points to DIP rounded to one decimal; for example, typing 14 gives 18.7 DIP.
                fontSize = (float)Math.Round(Telerik.WinControls.RichTextBox.Model.Unit.PointToDip(fontSize),1); 
                rtbInput.ChangeFontSize(fontSize);
                this.rtbInput.Focus();
            }
        }

        /// <summary>
        /// User clicked "apply" buttonStatus
        /// </summary>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // save current position
            Telerik.WinControls.RichTextBox.DocumentPosition save_cp = rtbInput.Document.CaretPosition;            
            
            // apply changes
            Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider xmlFormatProvider = new Telerik.WinControls.RichTextBox.FileFormats.Xaml.XamlFormatProvider();
            // The whole document is exported, not just the selection.
            string XamlText = xmlFormatProvider.Export(rtbInput.Document);

            // Sent before the mode check, so both modes deliver the same XAML.
            base.host.InvokeSetString(IInteropMeanings.meaningSetTextInput, this.pluginId, this.contentId, XamlText);

            // Give back focus
            this.rtbInput.Focus();

            // If auto update mode or commit button, delete old text sequence
            if (base.host.InvokeGetInt(IInteropMeanings.meaningGetEditorMode, this.pluginId, this.contentId) == 0)
            {
                // reset curser position
                rtbInput.Document.CaretPosition.MoveToPosition(save_cp); 
            }
            else
            {
                // In any mode but 0 the sent text is cleared, leaving an empty editor; mode 0
                // keeps the text and moves the caret to save_cp.
                rtbInput.Document.Selection.SelectAll();
                rtbInput.Document.Delete(false);
            }
        }

        // Select font
        private void cmbFontFamily_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ignores the binding and selection done in TextInput_Load and any change made while
            // controls are updating.
            if (!Loaded)
                return;

            if (updatingControls)
                return;

            // SelectedValue is the family name string bound from items.
            rtbInput.ChangeFontFamily(Convert.ToString(cmbFontFamily.SelectedValue));

            this.rtbInput.Focus();
            // The family is read back from the editing style rather than the combo, so the host
            // receives what the editor applied.
            string fontName = (string)this.rtbInput.CurrentEditingStyle.GetPropertyValue(Telerik.WinControls.RichTextBox.Model.Span.FontFamilyProperty);
            base.host.InvokeSetString(IInteropMeanings.meaningSetEditorStylesFont, this.pluginId, this.contentId, fontName);

        }

        // Select text size
        private void cmbFontSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!Loaded)
                return;

            if (updatingControls)
                return;

            // A null SelectedItem is skipped; typed sizes are handled by cmbFontSize_KeyDown.
            if (cmbFontSize.SelectedItem != null)
            {
                // Items are numeric strings from the designer list; for example, "12" becomes 16.0
                // DIP.
                float fontSize = float.Parse(cmbFontSize.Text);
                fontSize = (float)Math.Round(Telerik.WinControls.RichTextBox.Model.Unit.PointToDip(fontSize),1); 
                rtbInput.ChangeFontSize(fontSize);
                this.rtbInput.Focus();
            }

           
        }

        private void btnTransferProps_Click(object sender, EventArgs e)
        {
            // The host acts on the meaning value; the trailing 0 carries nothing here.
            base.host.InvokeSetInt(IInteropMeanings.meaningTriggerPropertyTransfer, this.pluginId, this.contentId, 0);
        }

        private void rtbInput_GotFocus(object sender, EventArgs e)
        {
            // Every time the editor gains focus, the host is told.
            base.host.InvokeSetInt(IInteropMeanings.meaningSetFocus, this.pluginId, this.contentId, 0); // shift focus to textinput
        }

        /// <summary>
        /// Handles the Click event of the btnClearAll control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>       
        private void btnClearAll_Click(object sender, EventArgs e)
        {
            // Uses the same meaning as the Pending button; the host tells them apart by the
            // argument, 0 here.
            base.host.InvokeSetInt(IInteropMeanings.meaningClear, this.pluginId, this.contentId, 0);
        }

        /// <summary>
        /// Handles the Click event of the btnClearPending control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>   
        private void btnClearPending_Click(object sender, EventArgs e)
        {
            // Argument 1 marks the pending variant of the clear request.
            base.host.InvokeSetInt(IInteropMeanings.meaningClear, this.pluginId, this.contentId, 1);
        }


        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the component container only on an explicit dispose and only when it
            // exists; the base call then disposes the child controls.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        #region Component Designer generated code
        
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.commandBarSeparator6 = new Telerik.WinControls.UI.CommandBarSeparator();
            this.cmbFontFamily = new System.Windows.Forms.ComboBox();
            this.cmbFontSize = new System.Windows.Forms.ComboBox();
            this.btnBold = new System.Windows.Forms.Button();
            this.btnItalic = new System.Windows.Forms.Button();
            this.btnUnderline = new System.Windows.Forms.Button();
            this.btnCrossed = new System.Windows.Forms.Button();
            this.btnApply = new System.Windows.Forms.Button();
            this.cbxWrapText = new System.Windows.Forms.CheckBox();
            this.colorDialog1 = new System.Windows.Forms.ColorDialog();
            this.plUpdate = new System.Windows.Forms.Panel();
            this.btnClearPending = new System.Windows.Forms.Button();
            this.btnClearAll = new System.Windows.Forms.Button();
            this.lbClear = new System.Windows.Forms.Label();
            this.btnTextAlignBlock = new System.Windows.Forms.Button();
            this.plCtrlButtons = new System.Windows.Forms.Panel();
            this.btnTransferProps = new System.Windows.Forms.Button();
            this.btnUndo1 = new System.Windows.Forms.Button();
            this.btnRedo1 = new System.Windows.Forms.Button();
            this.btnPaste1 = new System.Windows.Forms.Button();
            this.btnCopy1 = new System.Windows.Forms.Button();
            this.btnCut1 = new System.Windows.Forms.Button();
            this.btnTextCol = new System.Windows.Forms.Button();
            this.btnTextAlignLeft = new System.Windows.Forms.Button();
            this.btnTextAlignRight = new System.Windows.Forms.Button();
            this.btnTextAlignCenter = new System.Windows.Forms.Button();
            this.paRichTextBox = new System.Windows.Forms.Panel();
            this.rtbInput = new Telerik.WinControls.RichTextBox.RadRichTextBox();
            this.plUpdate.SuspendLayout();
            this.plCtrlButtons.SuspendLayout();
            this.paRichTextBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rtbInput)).BeginInit();
            this.SuspendLayout();
            // 
            // commandBarSeparator6
            // 
            this.commandBarSeparator6.AccessibleDescription = "commandBarSeparator6";
            this.commandBarSeparator6.AccessibleName = "commandBarSeparator6";
            this.commandBarSeparator6.DisplayName = "commandBarSeparator6";
            this.commandBarSeparator6.Name = "commandBarSeparator6";
            this.commandBarSeparator6.Visibility = Telerik.WinControls.ElementVisibility.Visible;
            this.commandBarSeparator6.VisibleInOverflowMenu = false;
            // 
            // cmbFontFamily
            // 
            this.cmbFontFamily.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFontFamily.FormattingEnabled = true;
            this.cmbFontFamily.Location = new System.Drawing.Point(3, 32);
            this.cmbFontFamily.Margin = new System.Windows.Forms.Padding(2);
            this.cmbFontFamily.Name = "cmbFontFamily";
            this.cmbFontFamily.Size = new System.Drawing.Size(105, 21);
            this.cmbFontFamily.TabIndex = 9;
            this.cmbFontFamily.SelectedIndexChanged += new System.EventHandler(this.cmbFontFamily_SelectedIndexChanged);
            // 
            // cmbFontSize
            // 
            this.cmbFontSize.FormattingEnabled = true;
            this.cmbFontSize.Items.AddRange(new object[] {
            "8",
            "9",
            "10",
            "11",
            "12",
            "14",
            "16",
            "18",
            "20",
            "22",
            "24",
            "26",
            "28",
            "32",
            "36",
            "48",
            "72",
            "96"});
            this.cmbFontSize.Location = new System.Drawing.Point(111, 32);
            this.cmbFontSize.Margin = new System.Windows.Forms.Padding(2);
            this.cmbFontSize.Name = "cmbFontSize";
            this.cmbFontSize.Size = new System.Drawing.Size(42, 21);
            this.cmbFontSize.TabIndex = 10;
            this.cmbFontSize.Text = "12";
            this.cmbFontSize.SelectedIndexChanged += new System.EventHandler(this.cmbFontSize_SelectedIndexChanged);
            this.cmbFontSize.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cmbFontSize_KeyDown);
            // 
            // btnBold
            // 
            this.btnBold.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBold.Location = new System.Drawing.Point(161, 30);
            this.btnBold.Margin = new System.Windows.Forms.Padding(2);
            this.btnBold.Name = "btnBold";
            this.btnBold.Size = new System.Drawing.Size(24, 24);
            this.btnBold.TabIndex = 13;
            this.btnBold.Text = "B";
            this.btnBold.UseVisualStyleBackColor = true;
            this.btnBold.Click += new System.EventHandler(this.btnBold_Click);
            // 
            // btnItalic
            // 
            this.btnItalic.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnItalic.Location = new System.Drawing.Point(187, 30);
            this.btnItalic.Margin = new System.Windows.Forms.Padding(2);
            this.btnItalic.Name = "btnItalic";
            this.btnItalic.Size = new System.Drawing.Size(24, 24);
            this.btnItalic.TabIndex = 14;
            this.btnItalic.Text = "I";
            this.btnItalic.UseVisualStyleBackColor = true;
            this.btnItalic.Click += new System.EventHandler(this.btnItalic_Click);
            // 
            // btnUnderline
            // 
            this.btnUnderline.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnUnderline.Location = new System.Drawing.Point(213, 30);
            this.btnUnderline.Margin = new System.Windows.Forms.Padding(2);
            this.btnUnderline.Name = "btnUnderline";
            this.btnUnderline.Size = new System.Drawing.Size(24, 24);
            this.btnUnderline.TabIndex = 15;
            this.btnUnderline.Text = "U";
            this.btnUnderline.UseVisualStyleBackColor = true;
            this.btnUnderline.Click += new System.EventHandler(this.btnUnderline_Click);
            // 
            // btnCrossed
            // 
            this.btnCrossed.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCrossed.Location = new System.Drawing.Point(239, 30);
            this.btnCrossed.Margin = new System.Windows.Forms.Padding(2);
            this.btnCrossed.Name = "btnCrossed";
            this.btnCrossed.Size = new System.Drawing.Size(33, 24);
            this.btnCrossed.TabIndex = 16;
            this.btnCrossed.Text = "abc";
            this.btnCrossed.UseVisualStyleBackColor = true;
            this.btnCrossed.Click += new System.EventHandler(this.btnCrossed_Click);
            // 
            // btnApply
            // 
            this.btnApply.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnApply.Location = new System.Drawing.Point(3, 5);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(51, 24);
            this.btnApply.TabIndex = 34;
            this.btnApply.Text = "Update";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // cbxWrapText
            // 
            this.cbxWrapText.AutoSize = true;
            this.cbxWrapText.Checked = true;
            this.cbxWrapText.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbxWrapText.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.cbxWrapText.Location = new System.Drawing.Point(309, 7);
            this.cbxWrapText.Name = "cbxWrapText";
            this.cbxWrapText.Size = new System.Drawing.Size(128, 18);
            this.cbxWrapText.TabIndex = 35;
            this.cbxWrapText.Text = "Word Wrap in Editor";
            this.cbxWrapText.UseVisualStyleBackColor = true;
            this.cbxWrapText.CheckedChanged += new System.EventHandler(this.cbxWrapText_CheckedChanged);
            // 
            // plUpdate
            // 
            this.plUpdate.Controls.Add(this.btnClearPending);
            this.plUpdate.Controls.Add(this.btnClearAll);
            this.plUpdate.Controls.Add(this.lbClear);
            this.plUpdate.Controls.Add(this.btnApply);
            this.plUpdate.Controls.Add(this.btnTextAlignBlock);
            this.plUpdate.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.plUpdate.Location = new System.Drawing.Point(0, 167);
            this.plUpdate.Name = "plUpdate";
            this.plUpdate.Size = new System.Drawing.Size(451, 33);
            this.plUpdate.TabIndex = 40;
            // 
            // btnClearPending
            // 
            this.btnClearPending.Location = new System.Drawing.Point(252, 5);
            this.btnClearPending.Name = "btnClearPending";
            this.btnClearPending.Size = new System.Drawing.Size(59, 23);
            this.btnClearPending.TabIndex = 37;
            this.btnClearPending.Text = "Pending";
            this.btnClearPending.UseVisualStyleBackColor = true;
            this.btnClearPending.Click += new System.EventHandler(this.btnClearPending_Click);
            // 
            // btnClearAll
            // 
            this.btnClearAll.Location = new System.Drawing.Point(190, 5);
            this.btnClearAll.Name = "btnClearAll";
            this.btnClearAll.Size = new System.Drawing.Size(59, 23);
            this.btnClearAll.TabIndex = 36;
            this.btnClearAll.Text = "All";
            this.btnClearAll.UseVisualStyleBackColor = true;
            this.btnClearAll.Click += new System.EventHandler(this.btnClearAll_Click);
            // 
            // lbClear
            // 
            this.lbClear.AutoSize = true;
            this.lbClear.Location = new System.Drawing.Point(68, 11);
            this.lbClear.Name = "lbClear";
            this.lbClear.Size = new System.Drawing.Size(115, 13);
            this.lbClear.TabIndex = 35;
            this.lbClear.Text = "Clear Committed Texts:";
            // 
            // btnTextAlignBlock
            // 
            this.btnTextAlignBlock.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignjustify_Light;
            this.btnTextAlignBlock.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnTextAlignBlock.Enabled = false;
            this.btnTextAlignBlock.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTextAlignBlock.Location = new System.Drawing.Point(422, 5);
            this.btnTextAlignBlock.Margin = new System.Windows.Forms.Padding(2);
            this.btnTextAlignBlock.Name = "btnTextAlignBlock";
            this.btnTextAlignBlock.Size = new System.Drawing.Size(24, 24);
            this.btnTextAlignBlock.TabIndex = 25;
            this.btnTextAlignBlock.UseVisualStyleBackColor = true;
            this.btnTextAlignBlock.Visible = false;
            this.btnTextAlignBlock.Click += new System.EventHandler(this.btnTextAlignBlock_Click);
            // 
            // plCtrlButtons
            // 
            this.plCtrlButtons.Controls.Add(this.btnTransferProps);
            this.plCtrlButtons.Controls.Add(this.btnUndo1);
            this.plCtrlButtons.Controls.Add(this.cmbFontFamily);
            this.plCtrlButtons.Controls.Add(this.cbxWrapText);
            this.plCtrlButtons.Controls.Add(this.cmbFontSize);
            this.plCtrlButtons.Controls.Add(this.btnBold);
            this.plCtrlButtons.Controls.Add(this.btnRedo1);
            this.plCtrlButtons.Controls.Add(this.btnItalic);
            this.plCtrlButtons.Controls.Add(this.btnPaste1);
            this.plCtrlButtons.Controls.Add(this.btnUnderline);
            this.plCtrlButtons.Controls.Add(this.btnCopy1);
            this.plCtrlButtons.Controls.Add(this.btnCrossed);
            this.plCtrlButtons.Controls.Add(this.btnCut1);
            this.plCtrlButtons.Controls.Add(this.btnTextCol);
            this.plCtrlButtons.Controls.Add(this.btnTextAlignLeft);
            this.plCtrlButtons.Controls.Add(this.btnTextAlignRight);
            this.plCtrlButtons.Controls.Add(this.btnTextAlignCenter);
            this.plCtrlButtons.Dock = System.Windows.Forms.DockStyle.Top;
            this.plCtrlButtons.Location = new System.Drawing.Point(0, 0);
            this.plCtrlButtons.Name = "plCtrlButtons";
            this.plCtrlButtons.Size = new System.Drawing.Size(451, 62);
            this.plCtrlButtons.TabIndex = 41;
            // 
            // btnTransferProps
            // 
            this.btnTransferProps.BackgroundImage = global::TextInputPlugin.Properties.Resources.property_transfer_light;
            this.btnTransferProps.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnTransferProps.Location = new System.Drawing.Point(397, 30);
            this.btnTransferProps.Name = "btnTransferProps";
            this.btnTransferProps.Size = new System.Drawing.Size(24, 24);
            this.btnTransferProps.TabIndex = 36;
            this.btnTransferProps.UseVisualStyleBackColor = true;
            this.btnTransferProps.Click += new System.EventHandler(this.btnTransferProps_Click);
            // 
            // btnUndo1
            // 
            this.btnUndo1.BackgroundImage = global::TextInputPlugin.Properties.Resources.undo_Light;
            this.btnUndo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnUndo1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnUndo1.Location = new System.Drawing.Point(3, 2);
            this.btnUndo1.Margin = new System.Windows.Forms.Padding(2);
            this.btnUndo1.Name = "btnUndo1";
            this.btnUndo1.Size = new System.Drawing.Size(24, 24);
            this.btnUndo1.TabIndex = 29;
            this.btnUndo1.UseVisualStyleBackColor = true;
            this.btnUndo1.Click += new System.EventHandler(this.btnUndo1_Click);
            // 
            // btnRedo1
            // 
            this.btnRedo1.BackgroundImage = global::TextInputPlugin.Properties.Resources.redo_Light;
            this.btnRedo1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnRedo1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnRedo1.Location = new System.Drawing.Point(29, 2);
            this.btnRedo1.Margin = new System.Windows.Forms.Padding(2);
            this.btnRedo1.Name = "btnRedo1";
            this.btnRedo1.Size = new System.Drawing.Size(24, 24);
            this.btnRedo1.TabIndex = 30;
            this.btnRedo1.UseVisualStyleBackColor = true;
            this.btnRedo1.Click += new System.EventHandler(this.btnRedo1_Click);
            // 
            // btnPaste1
            // 
            this.btnPaste1.BackgroundImage = global::TextInputPlugin.Properties.Resources.paste_Light;
            this.btnPaste1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnPaste1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnPaste1.Location = new System.Drawing.Point(113, 2);
            this.btnPaste1.Margin = new System.Windows.Forms.Padding(2);
            this.btnPaste1.Name = "btnPaste1";
            this.btnPaste1.Size = new System.Drawing.Size(24, 24);
            this.btnPaste1.TabIndex = 28;
            this.btnPaste1.UseVisualStyleBackColor = true;
            this.btnPaste1.Click += new System.EventHandler(this.btnPaste1_Click);
            // 
            // btnCopy1
            // 
            this.btnCopy1.BackgroundImage = global::TextInputPlugin.Properties.Resources.copy_Light;
            this.btnCopy1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnCopy1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCopy1.Location = new System.Drawing.Point(87, 2);
            this.btnCopy1.Margin = new System.Windows.Forms.Padding(2);
            this.btnCopy1.Name = "btnCopy1";
            this.btnCopy1.Size = new System.Drawing.Size(24, 24);
            this.btnCopy1.TabIndex = 27;
            this.btnCopy1.UseVisualStyleBackColor = true;
            this.btnCopy1.Click += new System.EventHandler(this.btnCopy1_Click);
            // 
            // btnCut1
            // 
            this.btnCut1.BackgroundImage = global::TextInputPlugin.Properties.Resources.cut_Light;
            this.btnCut1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnCut1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnCut1.Location = new System.Drawing.Point(61, 2);
            this.btnCut1.Margin = new System.Windows.Forms.Padding(2);
            this.btnCut1.Name = "btnCut1";
            this.btnCut1.Size = new System.Drawing.Size(24, 24);
            this.btnCut1.TabIndex = 26;
            this.btnCut1.UseVisualStyleBackColor = true;
            this.btnCut1.Click += new System.EventHandler(this.btnCut1_Click);
            // 
            // btnTextCol
            // 
            this.btnTextCol.BackColor = System.Drawing.SystemColors.Control;
            this.btnTextCol.BackgroundImage = global::TextInputPlugin.Properties.Resources.fontcolor_Light;
            this.btnTextCol.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnTextCol.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Strikeout, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTextCol.Location = new System.Drawing.Point(280, 30);
            this.btnTextCol.Margin = new System.Windows.Forms.Padding(2);
            this.btnTextCol.Name = "btnTextCol";
            this.btnTextCol.Size = new System.Drawing.Size(24, 24);
            this.btnTextCol.TabIndex = 17;
            this.btnTextCol.UseVisualStyleBackColor = false;
            this.btnTextCol.Click += new System.EventHandler(this.btnTextCol_Click);
            // 
            // btnTextAlignLeft
            // 
            this.btnTextAlignLeft.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignleft_Light;
            this.btnTextAlignLeft.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnTextAlignLeft.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTextAlignLeft.Location = new System.Drawing.Point(313, 30);
            this.btnTextAlignLeft.Margin = new System.Windows.Forms.Padding(2);
            this.btnTextAlignLeft.Name = "btnTextAlignLeft";
            this.btnTextAlignLeft.Size = new System.Drawing.Size(24, 24);
            this.btnTextAlignLeft.TabIndex = 19;
            this.btnTextAlignLeft.UseVisualStyleBackColor = true;
            this.btnTextAlignLeft.Click += new System.EventHandler(this.btnTextAlignLeft_Click);
            // 
            // btnTextAlignRight
            // 
            this.btnTextAlignRight.BackgroundImage = global::TextInputPlugin.Properties.Resources.alignright_Light;
            this.btnTextAlignRight.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnTextAlignRight.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTextAlignRight.Location = new System.Drawing.Point(365, 30);
            this.btnTextAlignRight.Margin = new System.Windows.Forms.Padding(2);
            this.btnTextAlignRight.Name = "btnTextAlignRight";
            this.btnTextAlignRight.Size = new System.Drawing.Size(24, 24);
            this.btnTextAlignRight.TabIndex = 24;
            this.btnTextAlignRight.UseVisualStyleBackColor = true;
            this.btnTextAlignRight.Click += new System.EventHandler(this.btnTextAlignRight_Click);
            // 
            // btnTextAlignCenter
            // 
            this.btnTextAlignCenter.BackgroundImage = global::TextInputPlugin.Properties.Resources.aligncenter_Light;
            this.btnTextAlignCenter.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center;
            this.btnTextAlignCenter.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnTextAlignCenter.Location = new System.Drawing.Point(339, 30);
            this.btnTextAlignCenter.Margin = new System.Windows.Forms.Padding(2);
            this.btnTextAlignCenter.Name = "btnTextAlignCenter";
            this.btnTextAlignCenter.Size = new System.Drawing.Size(24, 24);
            this.btnTextAlignCenter.TabIndex = 23;
            this.btnTextAlignCenter.UseVisualStyleBackColor = true;
            this.btnTextAlignCenter.Click += new System.EventHandler(this.btnTextAlignCenter_Click);
            // 
            // paRichTextBox
            // 
            this.paRichTextBox.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.paRichTextBox.Controls.Add(this.rtbInput);
            this.paRichTextBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.paRichTextBox.Location = new System.Drawing.Point(0, 62);
            this.paRichTextBox.Name = "paRichTextBox";
            this.paRichTextBox.Size = new System.Drawing.Size(451, 105);
            this.paRichTextBox.TabIndex = 42;
            // 
            // rtbInput
            // 
            this.rtbInput.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))), ((int)(((byte)(0)))));
            this.rtbInput.BackgroundImage = global::TextInputPlugin.Properties.Resources.bg_alpha_Light;
            this.rtbInput.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.rtbInput.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtbInput.EnableTheming = false;
            this.rtbInput.HyperlinkToolTipFormatString = null;
            this.rtbInput.Location = new System.Drawing.Point(0, 0);
            this.rtbInput.Name = "rtbInput";
            // 
            // 
            // 
            this.rtbInput.RootElement.AutoSize = true;
            this.rtbInput.Size = new System.Drawing.Size(451, 105);
            this.rtbInput.TabIndex = 6;
            this.rtbInput.Text = "radRichTextBox1";
            this.rtbInput.ThemeName = "ControlDefault";
            this.rtbInput.CurrentEditingStyleChanged += new System.EventHandler(this.rtbInput_CurrentEditingStyleChanged);
            this.rtbInput.GotFocus += new System.EventHandler(this.rtbInput_GotFocus);
            ((Telerik.WinControls.RichTextBox.RadRichTextBoxElement)(this.rtbInput.GetChildAt(0))).PageBackground = System.Drawing.Color.Transparent;
            ((Telerik.WinControls.RichTextBox.RichTextBoxScrollBarElement)(this.rtbInput.GetChildAt(0).GetChildAt(1))).Visibility = Telerik.WinControls.ElementVisibility.Collapsed;
            ((Telerik.WinControls.RichTextBox.RichTextBoxScrollBarElement)(this.rtbInput.GetChildAt(0).GetChildAt(2))).Visibility = Telerik.WinControls.ElementVisibility.Collapsed;
            // 
            // TextInput
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.paRichTextBox);
            this.Controls.Add(this.plCtrlButtons);
            this.Controls.Add(this.plUpdate);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.MinimumSize = new System.Drawing.Size(420, 200);
            this.Name = "TextInput";
            this.Size = new System.Drawing.Size(451, 200);
            this.Load += new System.EventHandler(this.TextInput_Load);
            this.plUpdate.ResumeLayout(false);
            this.plUpdate.PerformLayout();
            this.plCtrlButtons.ResumeLayout(false);
            this.plCtrlButtons.PerformLayout();
            this.paRichTextBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.rtbInput)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private Telerik.WinControls.UI.CommandBarSeparator commandBarSeparator6;
        /// <summary>
        /// Drop-down list of installed families, filled in TextInput_Load.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbFontFamily;
        /// <summary>
        /// Editable combo whose items and typed text are sizes in points.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbFontSize;
        private System.Windows.Forms.Button btnBold;
        private System.Windows.Forms.Button btnItalic;
        private System.Windows.Forms.Button btnUnderline;
        private System.Windows.Forms.Button btnCrossed;
        private System.Windows.Forms.Button btnTextCol;
        private System.Windows.Forms.Button btnTextAlignLeft;
        private System.Windows.Forms.Button btnTextAlignCenter;
        private System.Windows.Forms.Button btnTextAlignRight;
        /// <summary>
        /// Hidden and disabled by the designer.
        /// </summary>
        private System.Windows.Forms.Button btnTextAlignBlock;
        private System.Windows.Forms.Button btnCut1;
        private System.Windows.Forms.Button btnCopy1;
        private System.Windows.Forms.Button btnPaste1;
        private System.Windows.Forms.Button btnUndo1;
        private System.Windows.Forms.Button btnRedo1;
        /// <summary>
        /// Its text is switched between Update and Commit by ObservedUpdated.
        /// </summary>
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.CheckBox cbxWrapText;
        /// <summary>
        /// The same dialog is reused for every color pick, so it opens on the last chosen color.
        /// </summary>
        private System.Windows.Forms.ColorDialog colorDialog1;
        /// <summary>
        /// Bottom-docked panel holding Apply and the clear controls that are hidden in editor mode
        /// 0.
        /// </summary>
        private System.Windows.Forms.Panel plUpdate;
        private System.Windows.Forms.Button btnClearPending;
        private System.Windows.Forms.Button btnClearAll;
        private System.Windows.Forms.Label lbClear;
        private System.Windows.Forms.Panel plCtrlButtons;
        private System.Windows.Forms.Panel paRichTextBox;
        /// <summary>
        /// The rich text editor that every handler and host callback reads or replaces.
        /// </summary>
        private Telerik.WinControls.RichTextBox.RadRichTextBox rtbInput;
        private System.Windows.Forms.Button btnTransferProps;

        /// <summary>
        /// Disposed in Dispose when not null.
        /// </summary>
        private IContainer components;
    }
}
