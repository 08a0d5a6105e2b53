/*
 * Groups the keyframe tracks of one animated scene node by kind: camera, spotlight, light and
 * object, each passing its kind to the base class. In each group, LastFrame is the largest
 * LastFrame among its non-null tracks, starting from 0, so a group without tracks ends at frame 0.
 * ObjectNode also uses its tracks to decide whether the object is animated at all.
 */
using System.Windows.Media.Media3D;
using Elvozo.File3ds;

class CameraNode : KeyframeTrackGroup
{
    public PositionTracks PositionTrack;

    public CameraNode() : base(KeyframeKind.Camera) { }

    public override int LastFrame
    {
        get
        {
            // Starting at 0 means the result is never negative, even if every track ends before
            // frame 0.
            int lastFrame = 0;

            if (PositionTrack != null && PositionTrack.LastFrame > lastFrame)
                lastFrame = PositionTrack.LastFrame;

            return lastFrame;
        }
    }
}

class SpotLightNode : KeyframeTrackGroup
{
    public PositionTracks PositionTrack;
    public PositionTracks TargetTrack;
    public ColorTracks ColorTrack;

    public SpotLightNode() : base(KeyframeKind.SpotLight) { }

    public override int LastFrame
    {
        get
        {
            // Takes the maximum over position, target and colour. For example, a position ending
            // at 20 and a colour ending at 45 give 45.
            int lastFrame = 0;

            if (PositionTrack != null && PositionTrack.LastFrame > lastFrame)
                lastFrame = PositionTrack.LastFrame;

            if (TargetTrack != null && TargetTrack.LastFrame > lastFrame)
                lastFrame = TargetTrack.LastFrame;

            if (ColorTrack != null && ColorTrack.LastFrame > lastFrame)
                lastFrame = ColorTrack.LastFrame;

            return lastFrame;
        }
    }
}

class LightNode : KeyframeTrackGroup
{
    public PositionTracks PositionTrack;
    public ColorTracks ColorTrack;

    public LightNode() : base(KeyframeKind.Light) { }

    public override int LastFrame
    {
        get
        {
            int lastFrame = 0;

            if (PositionTrack != null && PositionTrack.LastFrame > lastFrame)
                lastFrame = PositionTrack.LastFrame;

            if (ColorTrack != null && ColorTrack.LastFrame > lastFrame)
                lastFrame = ColorTrack.LastFrame;

            return lastFrame;
        }
    }
}

class ObjectNode : KeyframeTrackGroup
{
    public Point3D Pivot;
    public PositionTracks PositionTrack;
    public RotationTracks RotationTrack;
    public ScaleTracks ScaleTrack;

    public ObjectNode() : base(KeyframeKind.Object) { }

    /// <summary>
    /// An empty track reports LastFrame 0, so an object whose keys all sit at frame 0 counts as
    /// static even if those keys move, rotate or scale it.
    /// </summary>
    public bool IsStatic
    {
        get
        {
            // An object counts as non-static when any of its tracks exists and goes past
            // frame 0. Otherwise, the object is treated as static.
            if ((PositionTrack != null && PositionTrack.LastFrame > 0) ||
                (RotationTrack != null && RotationTrack.LastFrame > 0) ||
                (ScaleTrack != null && ScaleTrack.LastFrame > 0))
            {
                return false;
            }

            return true;
        }
    }

    public override int LastFrame
    {
        get
        {
            // Takes the maximum over position, rotation and scale. For example, position ending at
            // 30 and rotation at 50 give 50.
            int lastFrame = 0;

            if (PositionTrack != null && PositionTrack.LastFrame > lastFrame)
                lastFrame = PositionTrack.LastFrame;

            if (RotationTrack != null && RotationTrack.LastFrame > lastFrame)
                lastFrame = RotationTrack.LastFrame;

            if (ScaleTrack != null && ScaleTrack.LastFrame > lastFrame)
                lastFrame = ScaleTrack.LastFrame;

            return lastFrame;
        }
    }
}
