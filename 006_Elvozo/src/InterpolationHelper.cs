/*
 * Builds in-between values for animation: straight-line blends of points and vectors, quaternion
 * blends of axis-angle rotations, and lists of per-frame translate, scale and rotate transforms
 * built from two keyframes. The list builders append to the caller's list, one transform per frame
 * after startFrame up to and including endFrame, so no key is added for the start keyframe itself.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media.Media3D;

class InterpolationHelper
{
    /// <summary>
    /// An offset of 0 returns startPoint and an offset of 1 returns toPoint; values outside 0..1
    /// extrapolate along the same line.
    /// </summary>
    public static Point3D LerpPoint(Point3D startPoint, Point3D toPoint, double offset)
    {
        double x = startPoint.X + (toPoint.X - startPoint.X) * offset;
        double y = startPoint.Y + (toPoint.Y - startPoint.Y) * offset;
        double z = startPoint.Z + (toPoint.Z - startPoint.Z) * offset;

        return new Point3D(x, y, z);
    }

    public static void SlerpRotation(Vector3D startAxis, double startAngle, Vector3D toAxis, double toAngle, double offset,
                                     out Vector3D outAxis, out double outAngle)
    {
        // An offset of exactly 0 or 1 hands back the inputs unchanged and skips the quaternion
        // round trip.
        if (offset == 0)
        {
            outAngle = startAngle;
            outAxis = startAxis;
            return;
        }

        if (offset == 1)
        {
            outAngle = toAngle;
            outAxis = toAxis;
            return;
        }

        Quaternion quaternionStart = new Quaternion(startAxis, startAngle);
        Quaternion quaternionTo = new Quaternion(toAxis, toAngle);

        // Angles are in degrees, as Media3D quaternions use them; passing false to Slerp does not
        // force the shorter of the two arcs.
        Quaternion interpolatedQuaternion = Quaternion.Slerp(quaternionStart, quaternionTo, offset, false);

        outAngle = interpolatedQuaternion.Angle;
        outAxis = interpolatedQuaternion.Axis;
    }

    public static Vector3D LerpVector(Vector3D startPoint, Vector3D toPoint, double offset)
    {
        double x = startPoint.X + (toPoint.X - startPoint.X) * offset;
        double y = startPoint.Y + (toPoint.Y - startPoint.Y) * offset;
        double z = startPoint.Z + (toPoint.Z - startPoint.Z) * offset;

        return new Vector3D(x, y, z);
    }

    public static void CreateTranslationKeys(int startFrame, Vector3D startValue, int endFrame, Vector3D endValue, List<TranslateTransform3D> transforms)
    {
        // A startFrame of -1, or adjacent frames, yields a single key holding endValue.
        if (startFrame == -1 || endFrame == (startFrame + 1))
        {
            transforms.Add(new TranslateTransform3D(endValue));
            return;
        }

        // Example: frames 2 to 5 from (0,0,0) to (3,6,0) span three frames with step (1,2,0),
        // giving keys (1,2,0), (2,4,0) and (3,6,0). When endFrame is not above startFrame, the
        // loop adds nothing.
        int numberOfFrames = endFrame - startFrame;
        double dx = (endValue.X - startValue.X) / numberOfFrames;
        double dy = (endValue.Y - startValue.Y) / numberOfFrames;
        double dz = (endValue.Z - startValue.Z) / numberOfFrames;

        for (int i = 1; i <= numberOfFrames; i++)
        {
            var interpolatedV = new Vector3D();
            interpolatedV.X = startValue.X + dx * i;
            interpolatedV.Y = startValue.Y + dy * i;
            interpolatedV.Z = startValue.Z + dz * i;

            transforms.Add(new TranslateTransform3D(interpolatedV));
        }
    }

    public static void CreateScaleKeys(int startFrame, Vector3D startValue, int endFrame, Vector3D endValue, List<ScaleTransform3D> transforms)
    {
        // Uses the same stepping as CreateTranslationKeys, applied to scale factors.
        if (startFrame == -1 || endFrame == (startFrame + 1))
        {
            transforms.Add(new ScaleTransform3D(endValue));
            return;
        }

        int numberOfFrames = endFrame - startFrame;
        double dx = (endValue.X - startValue.X) / numberOfFrames;
        double dy = (endValue.Y - startValue.Y) / numberOfFrames;
        double dz = (endValue.Z - startValue.Z) / numberOfFrames;

        for (int i = 1; i <= numberOfFrames; i++)
        {
            var interpolatedV = new Vector3D();
            interpolatedV.X = startValue.X + dx * i;
            interpolatedV.Y = startValue.Y + dy * i;
            interpolatedV.Z = startValue.Z + dz * i;

            transforms.Add(new ScaleTransform3D(interpolatedV));
        }
    }

    public static void CreateRotationKeys(int startFrame, Vector3D startAxis, double startAngle, int endFrame, Vector3D endAxis, double endAngle, List<RotateTransform3D> transforms)
    {
        if (endFrame == (startFrame + 1))
        {
            transforms.Add(new RotateTransform3D(new AxisAngleRotation3D(endAxis, endAngle)));
            return;
        }

        int numberOfFrames = endFrame - startFrame;

        // instead of calculating on which axis to rotate an object (interpolation between two axis)
        // we use always fixed rotations and split rotation angle to equal parts
        double angleStep = (endAngle - startAngle) / numberOfFrames;

        // Every key carries endAxis and the same angleStep, so each key is a relative step rather
        // than an absolute orientation; 0 to 90 degrees over frames 0 to 3 adds three 30-degree
        // keys.
        Vector3D interpolatedAxis = endAxis;
        double interpolatedAngle = angleStep;

        for (int i = 0; i < numberOfFrames; i++)
        {
            transforms.Add(new RotateTransform3D(new AxisAngleRotation3D(interpolatedAxis, interpolatedAngle)));
        }
    }
}
