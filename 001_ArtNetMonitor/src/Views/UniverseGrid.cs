/*
 * Draws a 16 by 16 table of universes, with a header row and column, filling each cell by its data
 * and activity state and highlighting the hovered row and column and the selected cell. Setting
 * UniverseStates moves its change handler to the new array. Those change events, pointer movement
 * and setting SelectedUniverse all trigger a repaint. A left click turns the pointer position into
 * a UniverseAddress and announces it through PropertyChanged.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;

namespace ArtNetMonitor.Views
{
   public class UniverseGrid : UserControl, INotifyPropertyChanged
   {
      /// <summary>
      /// Half a cell width, so centred strings sit in the middle of a cell.
      /// </summary>
      private const int XTextOffset = 15;
      private const int YTextOffset = 3;
      private const int XOffset = 1;
      private const int YOffset = 1;
      /// <summary>
      /// Cells are 30 by 20 pixels; 17 columns and 17 rows (a header plus 16) give GridWidth 510
      /// and GridHeight 340.
      /// </summary>
      private const int XDelta = 30;
      private const int YDelta = 20;
      private const int GridHeight = 340;
      private const int GridWidth = 510;
      private const string FontFamily = "Arial Unicode MS";
      private UniverseAddress _selectedUniverse;
      private IUniverse[] _universeStates;
      private IContainer components;

      public UniverseAddress SelectedUniverse
      {
         get { return _selectedUniverse; }
         set
         {
            if (_selectedUniverse == value)
               return;
            _selectedUniverse = value;
            Invalidate();
         }
      }

      public IUniverse[] UniverseStates
      {
         get { return _universeStates; }
         set
         {
            // Detaching from the old array first keeps its universes from repainting this control
            // after it is replaced.
            if (_universeStates != null)
            {
               foreach (var u in _universeStates)
               {
                  u.PropertyChanged -= UniverseOnPropertyChanged;
               }
            }
            _universeStates = value;
            if (_universeStates != null)
            {
               foreach (var u in _universeStates)
               {
                  u.PropertyChanged += UniverseOnPropertyChanged;
               }
            }
         }
      }

      private void UniverseOnPropertyChanged(object sender, PropertyChangedEventArgs e)
      {
         // Only HasData and IsActive events repaint; frame contents are not drawn.
         if (e.PropertyName == "Values")
            return;
         // Universes may raise events off the UI thread; BeginInvoke has the UI thread run
         // Invalidate without blocking the caller, which the UI thread may be joining.
         if (!InvokeRequired)
         {
            Invalidate();
         }
         else
         {
            BeginInvoke(new Action(Invalidate));
         }
      }

      public event GuiUpdate UpdateGui;

      public UniverseGrid()
      {
         InitializeComponent();
      }

      public delegate void GuiUpdate(int subnet, int universe);

      private readonly Font _font = new Font(FontFamily, 9);
      private readonly Font _boldFont = new Font(FontFamily, 9, FontStyle.Bold);
      private readonly StringFormat _stringFormat = new StringFormat { Alignment = StringAlignment.Center };
      private readonly Brush _hoverColorBrush = new SolidBrush(Color.FromArgb(75, 75, 75));

      private void UniverseGrid_Paint(object sender, PaintEventArgs e)
      {
         Graphics g = e.Graphics;
         Pen pen = new Pen(Color.Black);
         Point point = PointToClient(MousePosition);
         if (ClientRectangle.Contains(point))
         {
            // Maps the pointer to a cell: X 100 gives 99 / 30 = 3. Index 0 is the header, so
            // hovering over the headers draws no highlight.
            int x = (point.X - 1) / XDelta;
            int y = (point.Y - 1) / YDelta;
            if ((x > 0) && (y > 0))
            {
               g.FillRectangle(_hoverColorBrush, 1 + (x * XDelta), 1, XDelta, GridHeight);
               g.FillRectangle(_hoverColorBrush, 1, 1 + (y * YDelta), GridWidth, YDelta);
            }
         }

         pen.Color = Color.Black;
         pen.Width = 1;
         for (int y = 1; y <= 16; y++)
         {
            IUniverse[] us = UniverseStates;
            // Without exactly 256 states no cells are filled, but the lines and labels are still
            // drawn.
            bool valid = (us != null) && (us.Length == 16 * 16);

            for (int x = 1; x <= 16; x++)
            {
               if (valid)
               {
                  // Row-major: x 3, y 2 reads index 18 and is labelled 19 below, so the labels run
                  // from 1 to 256.
                  var u = us[(x - 1) + ((y - 1) * 16)];
                  if (u.HasData)
                     g.FillRectangle(u.IsActive ? Brushes.DodgerBlue : Brushes.Gray, 1 + (x * XDelta), 1 + (y * YDelta), XDelta, YDelta);
               }

               {
                  // Line at the bottom of row y, e.g. y 1 gives 41; the header labels show y - 1,
                  // so they run from 0 to 15.
                  var m = 1 + ((y + 1) * YDelta);
                  g.DrawLine(pen, XOffset, m, GridWidth, m);
                  g.DrawString(((y - 1)).ToString(), _boldFont, Brushes.White, XTextOffset, 1 + (y * YDelta), _stringFormat);
               }

               {
                  var m = (y * XDelta) + XOffset;
                  g.DrawLine(pen, m, YOffset, m, GridHeight);
                  g.DrawString(((y - 1)).ToString(), _boldFont, Brushes.White, XTextOffset + (y * XDelta), YTextOffset, _stringFormat);
               }

               g.DrawString((x + ((y - 1) * 16)).ToString(), _font, Brushes.White, XTextOffset + (x * XDelta), YTextOffset + (y * YDelta), _stringFormat);
            }

            pen.Color = Color.Gray;
            pen.Width = 2;
            // Thicker gray lines separate the header column and row from the cells.
            g.DrawLine(pen, 31, 1, 31, GridHeight);
            g.DrawLine(pen, XOffset, 22, GridWidth, 21);

            pen.Color = Color.Black;
            pen.Width = 1;
            g.DrawRectangle(pen, 1, 1, GridWidth, GridHeight);
         }

         UniverseAddress s = _selectedUniverse;
         if (s != null)
         {
            pen.Color = Color.Gray;
            pen.Width = 2;
            // Universe picks the column and Subnet the row, each shifted by one to skip the
            // headers.
            g.DrawRectangle(Pens.Cyan,
               1 + ((s.Universe + 1) * XDelta),
               1 + ((s.Subnet + 1) * YDelta),
               XDelta,
               YDelta);
         }
      }

      /// <summary>
      /// Paint reads the pointer position itself, so repainting on move and on leave updates or
      /// removes the hover bands.
      /// </summary>
      private void UniverseGrid_MouseMove(object sender, MouseEventArgs e)
      {
         Invalidate();
      }

      private void UniverseGrid_MouseLeave(object sender, EventArgs e)
      {
         Invalidate();
      }

      private void UniverseGrid_MouseDown(object sender, MouseEventArgs e)
      {
         if (e.Button != MouseButtons.Left)
            return;

         // Inverse of the paint layout: a click at X 95, Y 65 gives (65 - 1 - 20) / 20 = 2 and (95
         // - 1 - 30) / 30 = 2.
         _selectedUniverse = new UniverseAddress((e.Y-1 - YDelta)/YDelta, (e.X-1 - XDelta)/XDelta);
         // Assigned to the field rather than the property, so only PropertyChanged is raised here.
         OnPropertyChanged("SelectedUniverse");
      }

      public event PropertyChangedEventHandler PropertyChanged;

      protected virtual void OnPropertyChanged(string propertyName)
      {
         var handler = PropertyChanged;
         if (handler != null)
            handler(this, new PropertyChangedEventArgs(propertyName));
      }

      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Double buffering prevents flicker from frequent Invalidate calls; 512 by 342 fits the grid
      /// plus its border.
      /// </summary>
      private void InitializeComponent()
      {
         this.SuspendLayout();
         this.AutoScaleDimensions = new SizeF(6F, 13F);
         this.AutoScaleMode = AutoScaleMode.Font;
         this.DoubleBuffered = true;
         this.Name = "UniverseGrid";
         this.Size = new Size(512, 342);
         this.Paint += new PaintEventHandler(this.UniverseGrid_Paint);
         this.MouseDown += new MouseEventHandler(this.UniverseGrid_MouseDown);
         this.MouseLeave += new EventHandler(this.UniverseGrid_MouseLeave);
         this.MouseMove += new MouseEventHandler(this.UniverseGrid_MouseMove);
         this.ResumeLayout(false);
      }
   }
}
