/*
 * Draws the 512 channel values of one universe as a grid of cells, each with its slot number,
 * value text and a bar whose height follows the value. Setting Universe moves the PropertyChanged
 * subscription from the old universe to the new one and repaints. Later changes repaint through
 * UniverseOnNewValues, which may be called from another thread.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ArtNetMonitor.Views
{
    public class ChannelGrid : UserControl
    {
        private const string FontFamily = "Arial Unicode MS";
        private readonly Font _font = new Font(FontFamily, 9f);
        private readonly StringFormat _stringFormat = new StringFormat { Alignment = StringAlignment.Center };
        private IUniverse? _universe;
        private IContainer components;

        public IUniverse? Universe
        {
            get => _universe;
            set
            {
                if (_universe != null)
                {
                    _universe.PropertyChanged -= UniverseOnNewValues;
                }
                
                _universe = value;
                
                if (_universe != null)
                {
                    _universe.PropertyChanged += UniverseOnNewValues;
                }
                
                // Forces a repaint even when set to null, so the grid redraws as "---" cells.
                UniverseOnNewValues(this, new PropertyChangedEventArgs("Values"));
            }
        }

        private void UniverseOnNewValues(object? sender, PropertyChangedEventArgs e)
        {
            // Universe changes may be raised on the receiver thread. BeginInvoke runs Invalidate on
            // the UI thread without blocking the caller, which the UI thread may be joining.
            if (InvokeRequired)
            {
                BeginInvoke(new Action(Invalidate));
                return;
            }
            
            Invalidate();
        }

        public ChannelGrid()
        {
            InitializeComponent();
        }

        private void ChannelGrid_Paint(object sender, PaintEventArgs e)
        {
            var graphics = e.Graphics;
            var values = Universe?.Values;
            // Bars are gray when the universe is inactive or absent.
            var barBrush = Universe?.IsActive ?? false ? Brushes.DodgerBlue : Brushes.Gray;

            // 18 rows of 30 cells make 540 cells, and painting stops after slot 512. Slots are
            // one-based: row 1, column 0 is slot 31.
            for (var y = 0; y < 18; y++)
            {
                for (var x = 0; x < 30; x++)
                {
                    var slot = y * 30 + x + 1;
                    if (slot > 512)
                    {
                        // Leaves the whole method, since every later cell would also be past 512.
                        return;
                    }

                    // Without a universe, or past the end of a shorter packet, a cell shows "---"
                    // and an empty bar.
                    var channel = slot <= values?.Length ? values[slot - 1] : (byte?)null;
                    var text = channel?.ToString() ?? "---";
                    // Scales 0–255 to a bar of 0–35 pixels drawn up from the cell's bottom: 255
                    // fills the cell and 51 gives 7. A null channel stays null through the
                    // arithmetic and becomes 0.
                    var value = channel * 35 / 255f ?? 0;
                    graphics.FillRectangle(barBrush, 1 + x * 37, 1 + y * 37 + 35 - value, 35, value);

                    graphics.DrawString(text, _font, Brushes.LightGray, 16 + x * 37, 18 + y * 37, _stringFormat);
                    graphics.DrawRectangle(new Pen(Color.Black), 1 + x * 37, 1 + y * 37, 35, 35);
                    graphics.DrawString(slot.ToString(), _font, Brushes.White, 16 + x * 37, 1 + y * 37, _stringFormat);
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // ChannelGrid
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.DoubleBuffered = true;
            this.Name = "ChannelGrid";
            this.Size = new System.Drawing.Size(1182, 644);
            this.Paint += new System.Windows.Forms.PaintEventHandler(this.ChannelGrid_Paint);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
