using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using System.Windows;
using Elvozo.File3ds;
using System.Windows.Media.Animation;

/// <summary>
/// KeyframeTrackGroup is a base class that is used to represet Camera or Object keyframes.
/// </summary>
class KeyframeTrackGroup
{
    /// <summary>
    /// Uses TrackKind to tell camera groups from mesh groups without checking the derived type.
    /// </summary>
    public KeyframeKind TrackKind;

    public NamedObjectRecord Settings;

    public List<BaseKeyframesTrack> Tracks;


    public virtual int LastFrame
    {
        get
        {
            // A group with no tracks ends at frame 0. Derived groups override this to return the
            // highest last frame of their own tracks.
            return 0;
        }
    }

    public KeyframeTrackGroup(KeyframeKind trackKind)
    {
        this.TrackKind = trackKind;

        Tracks = new List<BaseKeyframesTrack>();
    }
}

/// <summary>
/// CameraKeyframes derives from KeyframeTrackGroup and extends it with Camera specific Position, Target, Roll and Field of View (FOV) tracks.
/// </summary>
class CameraKeyframes : KeyframeTrackGroup
{
    /// <summary>
    /// Position x,y,z position track
    /// </summary>
    public PositionTracks Position;

    /// <summary>
    /// TargetPosition x,y,z position track
    /// </summary>
    public PositionTracks TargetPosition;

    /// <summary>
    /// Fov track
    /// </summary>
    public FovTracks Fov;

    /// <summary>
    /// Roll track
    /// </summary>
    public RollTracks Roll;


    public override int LastFrame
    {
        get
        {
            // Starts at 0 and takes the maximum of the tracks that are present; tracks left null
            // are skipped, so a camera with no tracks reports 0.
            int lastFrame = 0;

            if (Position != null && Position.LastFrame > lastFrame)
                lastFrame = Position.LastFrame;

            if (TargetPosition != null && TargetPosition.LastFrame > lastFrame)
                lastFrame = TargetPosition.LastFrame;

            if (Fov != null && Fov.LastFrame > lastFrame)
                lastFrame = Fov.LastFrame;

            if (Roll != null && Roll.LastFrame > lastFrame)
                lastFrame = Roll.LastFrame;

            return lastFrame;
        }
    }

    public CameraKeyframes()
        : base(KeyframeKind.Camera)
    {
    }
}

///<summary>
/// PositionKeyframes contains the position track of a named-object keyframe.
/// </summary>
class PositionKeyframes : KeyframeTrackGroup
{
    /// <summary>
    /// Only a position track is held here, yet the kind is Mesh, and LastFrame reports
    /// the last frame of that track, or 0 when it is null.
    /// </summary>
    public PositionTracks Position;

    public override int LastFrame
    {
        get
        {
            if (Position != null && Position.LastFrame > 0)
                return Position.LastFrame;

            return 0;
        }
    }

    public PositionKeyframes()
        :base(KeyframeKind.Mesh)
    {
    }
}
