/*
 * A scene node for a mesh. It holds geometry, material, transforms, its place in the parent/child
 * hierarchy and a link to its ObjectNode animation. Setting Parent also registers the node in the
 * parent's Children, and IsMirrored is computed once from the parent chain or the transform's
 * determinant. Clone makes an instance that shares the heavy data and resets per-node state.
 * BuildTransform and GetScaleForFrame sample the animation tracks at a frame to produce WPF
 * transforms.
 */
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using Elvozo.File3ds;

class MeshNode : SceneItem, IRenderable
{
    private MeshNode parent;

    public bool IsLocked;
    public bool IsHidden;
    public bool InheritsMirror;
    public bool HasFaceGroups;
    public int[] FaceIndices;
    public bool IsDummy;
    public bool IsInstance;
    public MeshNode SourceNode;
    public string ObjectName;
    public Material Material;
    public bool IsSelected;
    public Point3D Center;
    public Matrix3D Transform;
    public List<Point3D> VertexPositions;
    public OptimizedMeshGeometry3D Geometry;
    public bool HasSingleSmoothingGroup;
    public bool IsPrepared;
    public List<uint> SmoothingGroups;
    public GeometryModel3D Model;
    public bool HasMirroringTransform;
    public int NodeId;
    public int ParentId;
    public List<MeshNode> Children;
    public int SegmentStartFrame;
    public int SegmentEndFrame;
    public List<BaseKeyframesTrack> Tracks;
    public ObjectNode Animation;
    public double TransformFrame;
    public Matrix3D InitialTransform;
    /// <summary>
    /// Volatile because PendingFrame may be read and written from more than one thread.
    /// </summary>
    public volatile float PendingFrame;

    private volatile bool isProcessed;
    /// <summary>
    /// Cache for IsMirrored; it stays null until the first read.
    /// </summary>
    private bool? isMirrored;

    public bool IsProcessed
    {
        get { return isProcessed; }
        set { isProcessed = value; }
    }

    public MeshNode Parent
    {
        get { return parent; }
        // Assigning a parent appends this node to that parent's Children, which every constructed
        // node creates. The getter simply returns the stored field.
        set
        {
            parent = value;

            if (parent != null)
                parent.Children.Add(this);
        }
    }

    public bool IsMirrored
    {
        get
        {
            // Computed on first read and then cached, so later changes to Transform,
            // InheritsMirror or Parent are not reflected. With InheritsMirror set, Parent must be
            // non-null; otherwise a negative determinant, which means an odd number of axis flips,
            // counts as mirrored.
            if (!isMirrored.HasValue)
            {
                if (InheritsMirror)
                    isMirrored = Parent.IsMirrored;
                else if (Transform.Determinant < 0)
                    isMirrored = true;
                else
                    isMirrored = false;
            }

            return isMirrored.GetValueOrDefault();
        }
    }

    public MeshNode()
    {
        IsLocked = false;
        IsHidden = false;
        InheritsMirror = false;
        HasFaceGroups = false;
        IsSelected = false;
        IsDummy = false;
        // -1 is the starting value of NodeId, ParentId and PendingFrame; Clone resets the ids to
        // it as well.
        NodeId = -1;
        ParentId = -1;
        PendingFrame = -1;
        Kind = NodeKind.Mesh;
        Tracks = new List<BaseKeyframesTrack>();
        Children = new List<MeshNode>();
        IsPrepared = false;
    }

    /// <summary>
    /// Creates an instance that shares geometry, material, smoothing groups and transform with this node.
    /// Per-instance state such as tracks and children starts fresh, and SourceNode points back to
    /// this node.
    /// </summary>
    public MeshNode Clone()
    {
        // MemberwiseClone makes a shallow copy, so Geometry, Material, SmoothingGroups,
        // VertexPositions, Model and Animation all refer to the same objects as this node.
        var clone = MemberwiseClone() as MeshNode;

        clone.Geometry = Geometry;
        clone.ObjectName = ObjectName;
        clone.Material = Material;
        clone.Center = Center;
        clone.Transform = Transform;
        clone.SmoothingGroups = SmoothingGroups;
        clone.HasSingleSmoothingGroup = HasSingleSmoothingGroup;
        clone.IsSelected = IsSelected;
        clone.PendingFrame = PendingFrame;

        // Resets per-instance state. The private parent field and the isMirrored cache still carry
        // over from the memberwise copy, and the clone is not added to any parent's Children.
        clone.SegmentStartFrame = 0;
        clone.SegmentEndFrame = 0;
        clone.IsLocked = false;
        clone.IsHidden = false;
        clone.InheritsMirror = false;
        clone.HasFaceGroups = false;
        clone.IsDummy = false;
        clone.NodeId = -1;
        clone.ParentId = -1;
        clone.Tracks = new List<BaseKeyframesTrack>();
        clone.Children = new List<MeshNode>();
        clone.IsPrepared = false;

        clone.IsInstance = true;
        clone.SourceNode = this;

        return clone;
    }

    /// <summary>
    /// Composes scale, then rotation, then translation into one group, in that order, for the given
    /// frame. Each component is converted with AxisConverter when convertAxes is set. Returns null
    /// when there is no Animation or when no component differs from identity.
    /// </summary>
    public Transform3D BuildTransform(double frame, bool convertAxes)
    {
        if (Animation == null)
            return null;

        var transformGroup = new Transform3DGroup();

        var objectNode = Animation;
        var scaleTrack = objectNode.ScaleTrack;
        var rotationTrack = objectNode.RotationTrack;
        var positionTrack = objectNode.PositionTrack;

        if (scaleTrack != null && scaleTrack.Keys != null && scaleTrack.Keys.Length != 0)
        {
            var scale = scaleTrack.GetScaleVectorForFrame(frame);

            // An identity scale adds nothing. For example, a scale of (1,1,1) is skipped and
            // (2,1,1) adds a ScaleTransform3D.
            if (scale.X != 1 || scale.Y != 1 || scale.Z != 1)
            {
                var scaleVector = new Vector3D(scale.X, scale.Y, scale.Z);

                if (convertAxes)
                    scaleVector = AxisConverter.ConvertVectorSwapYZ(scaleVector);

                transformGroup.Children.Add(new ScaleTransform3D(scaleVector));
            }
        }

        if (rotationTrack != null && rotationTrack.Keys != null && rotationTrack.Keys.Length != 0)
        {
            Vector3D axis;
            double angle;
            rotationTrack.GetRotationForFrame(frame, out axis, out angle);

            // A zero angle is skipped, so the axis is never converted or used in that case.
            if (angle != 0)
            {
                if (convertAxes)
                    axis = AxisConverter.ConvertVector(axis);

                transformGroup.Children.Add(new RotateTransform3D(new AxisAngleRotation3D(axis, angle)));
            }
        }

        // Translation is skipped before the position track's StartFrame, unlike scale and
        // rotation, which clamp to their first key.
        if (positionTrack != null && positionTrack.Keys != null && positionTrack.Keys.Length != 0 && frame >= positionTrack.StartFrame)
        {
            var position = positionTrack.GetPositionForFrame(frame);

            if (position.X != 0 || position.Y != 0 || position.Z != 0)
            {
                var offset = new Vector3D(position.X, position.Y, position.Z);

                if (convertAxes)
                    offset = AxisConverter.ConvertVector(offset);

                transformGroup.Children.Add(new TranslateTransform3D(offset));
            }
        }

        Transform3D result;

        // An empty group becomes null so that callers can tell no transform applies; a single
        // child is returned without the group wrapper.
        if (transformGroup.Children.Count == 0)
            result = null;
        else if (transformGroup.Children.Count == 1)
            result = transformGroup.Children[0];
        else
            result = transformGroup;

        return result;
    }

    public Vector3D GetScaleForFrame(double frame)
    {
        Vector3D scale;

        // Without a scale track the unit scale (1,1,1) is returned, so callers can multiply by it
        // with no effect.
        if (Animation == null || Animation.ScaleTrack == null || Animation.ScaleTrack.Keys.Length == 0)
            scale = new Vector3D(1, 1, 1);
        else
            scale = Animation.ScaleTrack.GetScaleVectorForFrame(frame);

        return scale;
    }
}

class SceneItem
{
    public string Name;
    public NodeKind Kind;
}

class MeshItem : SceneItem
{
}

class ShapeItem : SceneItem
{
}
