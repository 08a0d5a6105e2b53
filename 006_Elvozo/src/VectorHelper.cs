/*
 * Builds a unit up vector perpendicular to a forward direction, optionally rolled about the Z axis
 * by the given number of degrees.
 */
using System.Windows.Media.Media3D;

internal static class VectorHelper
{
    public static Vector3D GetPerpendicularVector(Vector3D forwardVector, double rotation)
    {
        Vector3D upVector;

        if (rotation == 0)
        {
            upVector = new Vector3D(0, 1, 0);
        }
        else
        {
            var rotateTransform = new RotateTransform3D(new AxisAngleRotation3D(new Vector3D(0, 0, 1), rotation));
            upVector = rotateTransform.Transform(new Vector3D(0, 1, 0));
        }

        // Project upVector
        upVector = Vector3D.CrossProduct(Vector3D.CrossProduct(forwardVector, upVector), forwardVector);
        // The double cross product removes the part of upVector that lies along forwardVector. For
        // example, forward (0,0,-1) with up (0,1,0) gives (1,0,0), then (0,1,0).
        upVector.Normalize();

        return upVector;
    }
}
