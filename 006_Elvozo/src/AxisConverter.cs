/*
 * Remaps 3D coordinates from one axis convention to another: points and vectors map (x, y, z) to
 * (x, z, -y), or to (-x, z, y) when InvertHandedness is set, and a separate helper only swaps Y
 * and Z.
 */
using System.Windows.Media.Media3D;

static class AxisConverter
{
    /// <summary>
    /// Read as row vectors multiplied on the left, as Media3D does, this matrix gives (x, z, -y),
    /// the same mapping as the default branch of CreatePoint.
    /// </summary>
    internal static readonly Matrix3D AxisRotationMatrix = new Matrix3D(1, 0, 0, 0,
                                                                        0, 0, -1, 0,
                                                                        0, 1, 0, 0,
                                                                        0, 0, 0, 1);

    public static bool InvertHandedness = false;

    public static Point3D ConvertPoint(Point3D p)
    {
        return CreatePoint(p.X, p.Y, p.Z);
    }

    public static Point3D CreatePoint(double x, double y, double z)
    {
        // Example: (1, 2, 3) becomes (-1, 3, 2) here and (1, 3, -2) in the default branch.
        if (InvertHandedness)
            return new Point3D(-x, z, y);
        else
            return new Point3D(x, z, -y);
    }

    public static Vector3D ConvertVector(Vector3D p)
    {
        return ConvertVectorComponents(p.X, p.Y, p.Z);
    }

    public static Vector3D ConvertVectorComponents(double x, double y, double z)
    {
        if (InvertHandedness)
            return new Vector3D(-x, z, y);
        else
            return new Vector3D(x, z, -y);
    }

    public static Vector3D ConvertVectorSwapYZ(Vector3D p)
    {
        return SwapVectorYZComponents(p.X, p.Y, p.Z);
    }

    public static Vector3D SwapVectorYZComponents(double x, double y, double z)
    {
        return new Vector3D(x, z, y);
    }
}
