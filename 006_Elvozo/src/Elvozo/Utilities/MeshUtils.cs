using System.Windows.Media.Media3D;

namespace Elvozo.Utilities
{
    /// <summary>Helpers for WPF meshes.</summary>
    public static class MeshUtils
    {
        /// <summary>
        /// One normal a position: the sum of the normals of the triangles that use it, each as long
        /// as twice the triangle's area, normalised. A position no triangle uses gets (0,0,0).
        /// </summary>
        public static Vector3DCollection CalculateNormals(MeshGeometry3D mesh)
        {
            var sums = new Vector3D[mesh.Positions.Count];
            var indices = mesh.TriangleIndices;
            for (int t = 0; t + 2 < indices.Count; t += 3)
            {
                int a = indices[t], b = indices[t + 1], c = indices[t + 2];
                Vector3D n = Vector3D.CrossProduct(mesh.Positions[b] - mesh.Positions[a], mesh.Positions[c] - mesh.Positions[a]);
                sums[a] += n;
                sums[b] += n;
                sums[c] += n;
            }
            var normals = new Vector3DCollection(sums.Length);
            foreach (var n in sums)
            {
                var v = n;
                if (v.Length > 0) v.Normalize();
                normals.Add(v);
            }
            return normals;
        }
    }
}
