/*
 * Builds WPF 3D geometry for two scene items, a sphere and a flat text label, each a ModelVisual3D
 * whose Content is one GeometryModel3D. Neither keeps its mesh between changes: the constructor
 * and every property setter call the class's Update, which builds a new mesh from all current
 * field values and replaces Content. Setting three properties in a row therefore builds three
 * meshes, and only the last one stays.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Media3D;

namespace Elvozo.Visuals
{
    /// <summary>A sphere of Radius around CenterPosition (24 segments round, 12 from pole to pole) in Material.</summary>
    public class SphereVisual3D : ModelVisual3D
    {
        private Point3D _centerPosition;
        private double _radius = 1;
        private Material _material = new DiffuseMaterial(Brushes.White);

        public SphereVisual3D() { Update(); }

        public Point3D CenterPosition
        {
            get { return _centerPosition; }
            set { _centerPosition = value; Update(); }
        }

        public double Radius
        {
            get { return _radius; }
            set { _radius = value; Update(); }
        }

        public Material Material
        {
            get { return _material; }
            set { _material = value; Update(); }
        }

        private void Update()
        {
            // The grid has (rings + 1) × (segments + 1) = 13 × 25 = 325 vertices; the first and
            // last column of each ring share a place (phi 0 and 2π) so u can run the full 0 to 1
            // without wrapping.
            const int segments = 24, rings = 12;
            var mesh = new MeshGeometry3D();
            for (int r = 0; r <= rings; r++)
            {
                double theta = Math.PI * r / rings;
                for (int s = 0; s <= segments; s++)
                {
                    double phi = 2 * Math.PI * s / segments;
                    // n is a unit vector used twice: scaled by the radius it places the vertex,
                    // unscaled it is the normal, so normals stay unit length whatever Radius is; y
                    // = cos(theta) puts ring 0 at the +Y pole.
                    var n = new Vector3D(Math.Sin(theta) * Math.Cos(phi), Math.Cos(theta), Math.Sin(theta) * Math.Sin(phi));
                    mesh.Positions.Add(_centerPosition + n * _radius);
                    mesh.Normals.Add(n);
                    mesh.TextureCoordinates.Add(new Point((double)s / segments, (double)r / rings));
                }
            }
            for (int r = 0; r < rings; r++)
                for (int s = 0; s < segments; s++)
                {
                    // a is column s of ring r and b the same column one ring lower; r = 0, s = 0
                    // gives a = 0, b = 25 and triangles (0, 1, 25) and (1, 26, 25), 576 triangles
                    // in all.
                    int a = r * (segments + 1) + s, b = a + segments + 1;
                    // Each triangle is counter-clockwise seen from outside, so its front face, the
                    // only one drawn without a BackMaterial, faces outward.
                    foreach (int t in new[] { a, a + 1, b, a + 1, b + 1, b })
                        mesh.TriangleIndices.Add(t);
                }
            Content = new GeometryModel3D(mesh, _material);
        }
    }

    /// <summary>
    /// Text in Foreground on a flat rectangle in the XY plane whose lower left corner is at Position;
    /// FontSize is the height of the text in scene units. Both faces show the text.
    /// </summary>
    public class TextVisual3D : ModelVisual3D
    {
        private string _text = "";
        private Point3D _position;
        private double _fontSize = 1;
        private Brush _foreground = Brushes.White;

        public TextVisual3D() { Update(); }

        public string Text
        {
            get { return _text; }
            set { _text = value ?? ""; Update(); }
        }

        public Point3D Position
        {
            get { return _position; }
            set { _position = value; Update(); }
        }

        public double FontSize
        {
            get { return _fontSize; }
            set { _fontSize = value; Update(); }
        }

        public Brush Foreground
        {
            get { return _foreground; }
            set { _foreground = value; Update(); }
        }

        private void Update()
        {
            // FontSize 20 is only a size to measure at: the label's height comes from _fontSize,
            // and the block sets only the width-to-height ratio.
            var block = new TextBlock { Text = _text, Foreground = _foreground, FontSize = 20 };
            block.Measure(new Size(double.PositiveInfinity, double.PositiveInfinity));
            // A block measured 120 by 30 gives aspect 4, so FontSize 0.5 makes a quad 2 wide and
            // 0.5 high; a zero height falls back to a square.
            double aspect = block.DesiredSize.Height > 0 ? block.DesiredSize.Width / block.DesiredSize.Height : 1;
            double h = _fontSize, w = _fontSize * aspect;
            var mesh = new MeshGeometry3D();
            mesh.Positions.Add(_position);
            mesh.Positions.Add(_position + new Vector3D(w, 0, 0));
            mesh.Positions.Add(_position + new Vector3D(w, h, 0));
            mesh.Positions.Add(_position + new Vector3D(0, h, 0));
            // v runs opposite to the quad's y because a brush's y grows downward, so the lower
            // corners show the bottom of the text.
            mesh.TextureCoordinates.Add(new Point(0, 1));
            mesh.TextureCoordinates.Add(new Point(1, 1));
            mesh.TextureCoordinates.Add(new Point(1, 0));
            mesh.TextureCoordinates.Add(new Point(0, 0));
            foreach (int t in new[] { 0, 1, 2, 0, 2, 3 })
                mesh.TriangleIndices.Add(t);
            var material = new DiffuseMaterial(new VisualBrush(block));
            // Reusing the material as BackMaterial draws the quad from -Z as well; without it the
            // label disappears when seen from behind.
            Content = new GeometryModel3D(mesh, material) { BackMaterial = material };
        }
    }
}
