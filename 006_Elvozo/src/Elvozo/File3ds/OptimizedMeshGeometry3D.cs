using System.Collections.Generic;
using System.Windows;
using System.Windows.Media.Media3D;

namespace Elvozo.File3ds
{
    /// <summary>
    /// Mesh data as read from the 3ds file, kept in plain lists until a MeshGeometry3D is created for a frame.
    /// It is a struct: a MeshNode holds it as a field and the normal calculation rewrites it in place.
    /// </summary>
    public struct OptimizedMeshGeometry3D
    {
        public List<Point3D> Positions;
        public List<int> TriangleIndices;
        public List<Vector3D> Normals;
        public List<Point> TextureCoordinates;
    }
}
