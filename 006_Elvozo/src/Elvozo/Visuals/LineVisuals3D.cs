/*
 * Builds 3D line visuals as triangle meshes. Each property setter stores its value and calls
 * Update. Update asks the derived class for segments through GetLines, turns each segment into two
 * crossed strips with AddStrips, lets AddCaps add end shapes, and then replaces Content with a new
 * model. The base builds nothing on its own, so derived constructors call Update once.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media;
using System.Windows.Media.Media3D;
using Elvozo.Common.Models;

namespace Elvozo.Visuals
{
    /// <summary>
    /// Base of the line visuals: lines of LineColor drawn as two crossed flat strips, LineThickness
    /// hundredths of a scene unit wide. A derived visual gives its segments in GetLines; the model is
    /// rebuilt whenever a property changes.
    /// </summary>
    public abstract class BaseLineVisual3D : ModelVisual3D
    {
        private Color _lineColor = Colors.White;
        private double _lineThickness = 1.0;

        public Color LineColor
        {
            get { return _lineColor; }
            set { _lineColor = value; Update(); }
        }

        public double LineThickness
        {
            get { return _lineThickness; }
            set { _lineThickness = value; Update(); }
        }

        /// <summary>
        /// LineThickness 1 gives a width of 0.01 scene units; an Arrow cap is then 0.08 long and
        /// 0.04 wide.
        /// </summary>
        protected double Width { get { return _lineThickness * 0.01; } }

        protected abstract IEnumerable<Tuple<Point3D, Point3D>> GetLines();

        protected virtual void AddCaps(MeshGeometry3D mesh) { }

        protected void Update()
        {
            var mesh = new MeshGeometry3D();
            foreach (var line in GetLines())
                AddStrips(mesh, line.Item1, line.Item2, Width);
            AddCaps(mesh);
            var material = new MaterialGroup();
            // The black diffuse layer reflects no light, so the colour comes from the emissive
            // layer and looks the same under any lighting. The same material on the back makes the
            // flat strips visible from both sides.
            material.Children.Add(new DiffuseMaterial(Brushes.Black));
            material.Children.Add(new EmissiveMaterial(new SolidColorBrush(_lineColor)));
            Content = new GeometryModel3D(mesh, material) { BackMaterial = material };
        }

        /// <summary>Two strips of the given width along start-end, one across the other.</summary>
        internal static void AddStrips(MeshGeometry3D mesh, Point3D start, Point3D end, double width)
        {
            Vector3D dir = end - start;
            // A zero-length segment has no direction to build sides from, so it adds nothing.
            if (dir.Length == 0) return;
            Vector3D side1 = Perpendicular(dir);
            // side2 is at right angles to both the line and side1, so the strips cross at 90
            // degrees. It is normalized because dir is not of unit length.
            Vector3D side2 = Vector3D.CrossProduct(dir, side1);
            side2.Normalize();
            foreach (var side in new[] { side1 * (width / 2), side2 * (width / 2) })
            {
                int i = mesh.Positions.Count;
                mesh.Positions.Add(start - side);
                mesh.Positions.Add(start + side);
                mesh.Positions.Add(end + side);
                mesh.Positions.Add(end - side);
                // Two triangles, 0-1-2 and 0-2-3, cover the quad of the four positions just added;
                // i offsets them past the positions already in the mesh.
                foreach (int t in new[] { 0, 1, 2, 0, 2, 3 })
                    mesh.TriangleIndices.Add(i + t);
            }
        }

        /// <summary>A four-sided pyramid with its tip at tip, pointing along dir.</summary>
        internal static void AddArrow(MeshGeometry3D mesh, Point3D tip, Vector3D dir, double length, double width)
        {
            if (dir.Length == 0) return;
            // Normalized so that baseCenter lies exactly length back from the tip. dir is a copy,
            // so the caller's vector is unchanged.
            dir.Normalize();
            Vector3D a = Perpendicular(dir) * (width / 2);
            // With dir of unit length and a at right angles to it, b has the same length as a. The
            // base is therefore a square with corners at ±a and ±b.
            Vector3D b = Vector3D.CrossProduct(dir, a);
            Point3D baseCenter = tip - dir * length;
            int i = mesh.Positions.Count;
            mesh.Positions.Add(tip);
            mesh.Positions.Add(baseCenter + a);
            mesh.Positions.Add(baseCenter + b);
            mesh.Positions.Add(baseCenter - a);
            mesh.Positions.Add(baseCenter - b);
            // Four side faces run from the tip (0) around the base corners 1 to 4. Then two
            // triangles, 1-3-2 and 1-4-3, close the base, facing the other way.
            foreach (int t in new[] { 0, 1, 2, 0, 2, 3, 0, 3, 4, 0, 4, 1, 1, 3, 2, 1, 4, 3 })
                mesh.TriangleIndices.Add(i + t);
        }

        private static Vector3D Perpendicular(Vector3D dir)
        {
            // The helper axis is Y, unless |dir.Y| is at least 0.9 of dir's length; then it is X.
            // This keeps the cross product away from zero. For example, dir (0, 5, 0) picks X and
            // gives a side of (0, 0, -1).
            Vector3D other = Math.Abs(dir.Y) < 0.9 * dir.Length ? new Vector3D(0, 1, 0) : new Vector3D(1, 0, 0);
            Vector3D side = Vector3D.CrossProduct(dir, other);
            side.Normalize();
            return side;
        }
    }

    /// <summary>A line visual that can end in a cap (EndLineCap: Flat or Arrow).</summary>
    public abstract class BaseLineCapVisual3D : BaseLineVisual3D
    {
        private LineCap _endLineCap = LineCap.Flat;

        public LineCap EndLineCap
        {
            get { return _endLineCap; }
            set { _endLineCap = value; Update(); }
        }
    }

    /// <summary>One line from StartPosition to EndPosition; an Arrow cap is 8 line widths long.</summary>
    public class LineVisual3D : BaseLineCapVisual3D
    {
        private Point3D _startPosition;
        private Point3D _endPosition = new Point3D(1, 0, 0);

        /// <summary>
        /// Builds the first model; without this call, Content stays empty until a property is set.
        /// </summary>
        public LineVisual3D() { Update(); }

        public Point3D StartPosition
        {
            get { return _startPosition; }
            set { _startPosition = value; Update(); }
        }

        public Point3D EndPosition
        {
            get { return _endPosition; }
            set { _endPosition = value; Update(); }
        }

        protected override IEnumerable<Tuple<Point3D, Point3D>> GetLines()
        {
            yield return Tuple.Create(_startPosition, _endPosition);
        }

        protected override void AddCaps(MeshGeometry3D mesh)
        {
            // The arrow's tip is at EndPosition, pointing away from StartPosition; the strips
            // still reach the end point, inside the arrow.
            if (EndLineCap == LineCap.Arrow)
                AddArrow(mesh, _endPosition, _endPosition - _startPosition, Width * 8, Width * 4);
        }
    }

    /// <summary>
    /// A grid on the floor (the XZ plane) centred on the origin: Size wide and deep, split into
    /// WidthCellsCount by HeightCellsCount cells. With IsClosed the outer border is drawn too.
    /// </summary>
    public class WireGridVisual3D : BaseLineVisual3D
    {
        /// <summary>
        /// By default, a 10 by 10 area split into 10 by 10 cells, one unit each.
        /// </summary>
        private System.Windows.Size _size = new System.Windows.Size(10, 10);
        private int _widthCellsCount = 10;
        private int _heightCellsCount = 10;
        private bool _isClosed = true;

        public WireGridVisual3D() { Update(); }

        public System.Windows.Size Size
        {
            get { return _size; }
            set { _size = value; Update(); }
        }

        public int WidthCellsCount
        {
            get { return _widthCellsCount; }
            set { _widthCellsCount = value; Update(); }
        }

        public int HeightCellsCount
        {
            get { return _heightCellsCount; }
            set { _heightCellsCount = value; Update(); }
        }

        public bool IsClosed
        {
            get { return _isClosed; }
            set { _isClosed = value; Update(); }
        }

        protected override IEnumerable<Tuple<Point3D, Point3D>> GetLines()
        {
            double w = _size.Width / 2, d = _size.Height / 2;
            // first is 0 to draw the border lines too, and 1 to skip them. With 10 cells, a closed
            // grid has 11 lines across (x = -5 to 5) and an open one has the 9 inner lines.
            int first = _isClosed ? 0 : 1;
            for (int i = first; i <= _widthCellsCount - first; i++)
            {
                // Each position is computed from i, so no rounding accumulates: width 10, 10 cells
                // and i = 3 give x = -2.
                double x = -w + _size.Width * i / _widthCellsCount;
                yield return Tuple.Create(new Point3D(x, 0, -d), new Point3D(x, 0, d));
            }
            for (int j = first; j <= _heightCellsCount - first; j++)
            {
                double z = -d + _size.Height * j / _heightCellsCount;
                yield return Tuple.Create(new Point3D(-w, 0, z), new Point3D(w, 0, z));
            }
        }
    }

    /// <summary>Three lines along X, Y and Z through the origin, each LinesLength long.</summary>
    public class WireCrossVisual3D : BaseLineVisual3D
    {
        private double _linesLength = 1;

        public WireCrossVisual3D() { Update(); }

        public double LinesLength
        {
            get { return _linesLength; }
            set { _linesLength = value; Update(); }
        }

        protected override IEnumerable<Tuple<Point3D, Point3D>> GetLines()
        {
            // Each axis line is centred on the origin: LinesLength 1 runs from -0.5 to 0.5.
            double h = _linesLength / 2;
            yield return Tuple.Create(new Point3D(-h, 0, 0), new Point3D(h, 0, 0));
            yield return Tuple.Create(new Point3D(0, -h, 0), new Point3D(0, h, 0));
            yield return Tuple.Create(new Point3D(0, 0, -h), new Point3D(0, 0, h));
        }
    }
}

namespace Elvozo.Common.Models
{
    /// <summary>How a line visual ends.</summary>
    public enum LineCap
    {
        Flat,
        /// <summary>
        /// LineVisual3D's AddCaps adds a pyramid at the end point for this value.
        /// </summary>
        Arrow
    }
}
