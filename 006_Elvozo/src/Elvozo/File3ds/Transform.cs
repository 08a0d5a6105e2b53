/*
 * Reads and evaluates the position, rotation and scale keyframe tracks of an animated node. Each
 * track constructor reads a TrackHeader and then KeyCount keys, each a variable-length
 * KeyFrameHeader followed by float values, so the stream must start at the header. The
 * Get…ForFrame methods clamp to the first or last key and otherwise interpolate between the two
 * keys around the frame; rotations are first composed into cumulative quaternions and then
 * slerped. SampleValue instead walks the keys in pairs through InterpolationHelper to fill a list
 * of WPF transforms.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Media.Media3D;

namespace Elvozo.File3ds
{
    public class PositionTracks : BaseKeyframesTrack
    {
        public PositionKey[] Keys;

        /// <summary>FrameNumber of last keyframe in this track.</summary>
        public override int LastFrame
        {
            get
            {
                // A missing or empty key array reports frame 0, so the node-level LastFrame
                // maximums effectively ignore this track.
                if (Keys == null || Keys.Length == 0)
                    return 0;

                return Keys[Keys.Length - 1].Header.FrameNumber;
            }
        }

        public override int StartFrame
        {
            get
            {
                // With no keys this falls back to the base class value; otherwise it is the first
                // key's frame, which BuildTransform uses to hold back translation until that
                // frame.
                if (Keys == null || Keys.Length == 0)
                    return base.StartFrame;

                return Keys[0].Header.FrameNumber;
            }
        }

        public PositionTracks() { }

        /// <summary>
        /// Reads the PositionTracks data from the BinaryReader
        /// This method is called by TracksChunks.
        /// </summary>
        /// <param name="reader">BinaryReader with stream of TracksChunks type.</param>
        internal PositionTracks(BinaryReader reader)
            : base()
        {
            Header = new TrackHeader(reader);
            // The array is sized from the header's count and the loop reads exactly that many
            // keys, so the count must match the keys that follow in the stream.
            Keys = new PositionKey[Header.KeyCount];

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = new PositionKey();
                // The key header comes before the coordinates and its length varies with its flag
                // bits, so this order cannot change.
                key.Header = new KeyFrameHeader(reader);
                key.X = reader.ReadSingle();
                key.Y = reader.ReadSingle();
                key.Z = reader.ReadSingle();

                Keys[i] = key;
            }
        }

        internal override object SampleValue(int frameCount)
        {
            // The first key is paired with a previous frame of -1 and a zero vector; the list
            // capacity is only a size hint taken from frameCount.
            var previousVector = new Vector3D();
            var transforms = new List<TranslateTransform3D>(frameCount);
            int previousFrame = -1;

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = Keys[i];
                int frame = key.Header.FrameNumber;
                var vector = new Vector3D(key.X, key.Y, key.Z);

                // Keys are handed over in array order, one pair of neighbouring keys per call, all
                // appending into the same transforms list, so the keys are expected in ascending
                // frame order.
                InterpolationHelper.CreateTranslationKeys(previousFrame, previousVector, frame, vector, transforms);

                previousFrame = frame;
                previousVector = vector;
            }

            return transforms;
        }

        /// <summary>
        /// GetPositionForFrame returns position calculated for specified frame
        /// </summary>
        /// <param name="targetFrame">Number of frame/time to calculate for position</param>
        public Point3D GetPositionForFrame(double targetFrame)
        {
            if (Keys == null || Keys.Length == 0)
                throw new ArgumentOutOfRangeException("Keys collection is not set!");

            var endFrame = Keys[Keys.Length - 1].Header.FrameNumber;

            Point3D retPosition;

            // Clamp: a frame at or below 0, a frame at or below the first key, or any frame when
            // there is only one key returns the first key unchanged.
            if (targetFrame <= 0 || targetFrame <= Keys[0].Header.FrameNumber || Keys.Length == 1)
            {
                retPosition = Keys[0].GetPoint3D();
            }
            else if (targetFrame >= endFrame)
            {
                retPosition = Keys[Keys.Length - 1].GetPoint3D();
            }
            else
            {
                // Linear scan: after the loop, fromKey is the last key at or before targetFrame
                // and toKey is the first key after it. Example: keys at 0, 10 and 20 with target
                // 14 stop at i=2, giving from 10 and to 20.
                PositionKey fromKey = Keys[0];
                PositionKey toKey = fromKey;

                int i;
                for (i = 1; i < Keys.Length; i++)
                {
                    toKey = Keys[i];
                    if (toKey.Header.FrameNumber > targetFrame)
                        break;

                    fromKey = toKey;
                }

                // The numerator is a double, so this is floating-point division. With from 10, to
                // 20 and target 14: (14-10)/(20-10) = 0.4. The two frames cannot be equal here,
                // because toKey's frame is strictly greater than the target.
                var fraction = (targetFrame - fromKey.Header.FrameNumber) / (toKey.Header.FrameNumber - fromKey.Header.FrameNumber);

                retPosition = InterpolationHelper.LerpPoint(new Point3D(fromKey.X, fromKey.Y, fromKey.Z),
                                                                   new Point3D(toKey.X, toKey.Y, toKey.Z),
                                                                   fraction);
            }

            return retPosition;
        }
    }

    public struct PositionKey
    {
        public KeyFrameHeader Header;
        public float X;
        public float Y;
        public float Z;

        /// <summary>
        /// Narrows each double coordinate to float, so any precision beyond single precision is
        /// lost.
        /// </summary>
        internal void SetFromPoint3D(Point3D point)
        {
            X = Convert.ToSingle(point.X);
            Y = Convert.ToSingle(point.Y);
            Z = Convert.ToSingle(point.Z);
        }

        public Point3D GetPoint3D()
        {
            return new Point3D(X, Y, Z);
        }
    }

    public class RollTracks : BaseKeyframesTrack
    {
        public RollTracks() { }
    }

    public class RotationTracks : BaseKeyframesTrack
    {
        public RotationKey[] Keys;

        /// <summary>
        /// Lazily built cache holding one cumulative rotation per key. EnsureAccumulatedRotations
        /// fills it on first use and never rebuilds it, so Keys must not change after the first
        /// query past the first key.
        /// </summary>
        private Quaternion[] accumulatedRotations;

        /// <summary>FrameNumber of last keyframe in this track.</summary>
        public override int LastFrame
        {
            get
            {
                if (Keys == null || Keys.Length == 0)
                    return 0;

                return Keys[Keys.Length - 1].Header.FrameNumber;
            }
        }

        public override int StartFrame
        {
            get
            {
                if (Keys == null || Keys.Length == 0)
                    return base.StartFrame;

                return Keys[0].Header.FrameNumber;
            }
        }

        public RotationTracks() { }

        /// <summary>
        /// Reads the RotationTracks data from the BinaryReader
        /// This method is called by TracksChunks.
        /// </summary>
        /// <param name="reader">BinaryReader with stream of TracksChunks type.</param>
        internal RotationTracks(BinaryReader reader)
            : base()
        {
            Header = new TrackHeader(reader);
            Keys = new RotationKey[Header.KeyCount];

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = new RotationKey();
                key.Header = new KeyFrameHeader(reader);
                // The angle is stored in radians and comes before the three axis components;
                // AngleInDegrees converts it.
                key.RotationRad = reader.ReadSingle();
                key.AxisX = reader.ReadSingle();
                key.AxisY = reader.ReadSingle();
                key.AxisZ = reader.ReadSingle();

                Keys[i] = key;
            }
        }

        internal override object SampleValue(int frameCount)
        {
            double previousAngle = 0;
            var transforms = new List<RotateTransform3D>(frameCount);
            int previousFrame = -1;
            var previousAxis = new Vector3D();

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = Keys[i];
                int frame = key.Header.FrameNumber;
                // The angle is negated, the same sign convention used by
                // EnsureAccumulatedRotations and GetRotationForFrame.
                double angle = -key.AngleInDegrees;
                var axis = new Vector3D(key.AxisX, key.AxisY, key.AxisZ);

                InterpolationHelper.CreateRotationKeys(previousFrame, previousAxis, previousAngle, frame, axis, angle, transforms);

                previousFrame = frame;
                previousAngle = angle;
                previousAxis = axis;
            }

            return transforms;
        }

        // Each key's rotation is relative to the previous key, so the rotations are accumulated
        private void EnsureAccumulatedRotations()
        {
            if (accumulatedRotations != null)
                return;

            accumulatedRotations = new Quaternion[Keys.Length];

            // The running product starts from the default quaternion, which is the identity
            // rotation in WPF.
            var rotation = new Quaternion();

            for (int i = 0; i < Keys.Length; i++)
            {
                var key = Keys[i];

                // A key with a zero-length axis adds no rotation and repeats the previous
                // cumulative value. Otherwise the key's rotation, given in degrees as the WPF
                // Quaternion constructor expects, is multiplied onto the left of the running
                // product. Example: two keys of a quarter turn about Z accumulate to a half turn
                // about Z.
                if (key.GetAxis().Length > 0)
                    rotation = new Quaternion(key.GetAxis(), -key.AngleInDegrees) * rotation;

                accumulatedRotations[i] = rotation;
            }
        }

        /// <summary>
        /// GetRotationForFrame returns rotation axis and angle calculated for specified frame
        /// </summary>
        /// <param name="targetFrame">Number of frame/time to calculate for rotation</param>
        /// <param name="axis">rotation axis</param>
        /// <param name="angle">rotation angle in degrees</param>
        public void GetRotationForFrame(double targetFrame, out Vector3D axis, out double angle)
        {
            if (Keys == null || Keys.Length == 0)
                throw new ArgumentOutOfRangeException("Keys collection is not set!");

            var endFrame = Keys[Keys.Length - 1].Header.FrameNumber;

            // At or before the first key, the first key's raw axis and negated angle are returned
            // directly, without building the cache.
            if (targetFrame <= 0 || targetFrame <= Keys[0].Header.FrameNumber || Keys.Length == 1)
            {
                axis = Keys[0].GetAxis();
                angle = -Keys[0].AngleInDegrees;
                return;
            }

            // Past the last key, the result is the final cumulative rotation, not the last key's
            // own relative rotation.
            if (targetFrame >= endFrame)
            {
                EnsureAccumulatedRotations();

                var lastRotation = accumulatedRotations[accumulatedRotations.Length - 1];
                axis = lastRotation.Axis;
                angle = lastRotation.Angle;
                return;
            }

            EnsureAccumulatedRotations();

            int i;
            // Finds the first key after targetFrame. Because targetFrame is above the first key's
            // frame and below endFrame, the loop breaks with 1 <= i < Keys.Length, so both
            // Keys[i-1] and Keys[i] are valid.
            for (i = 1; i < Keys.Length; i++)
            {
                if (Keys[i].Header.FrameNumber > targetFrame)
                    break;
            }

            var fraction = (targetFrame - Keys[i - 1].Header.FrameNumber) / (Keys[i].Header.FrameNumber - Keys[i - 1].Header.FrameNumber);

            // Spherical interpolation between neighbouring cumulative rotations; false for
            // useShortestPath keeps the arc the two quaternions define instead of switching to the
            // shorter one. The result's Angle is in degrees, which matches what RotateTransform3D
            // expects.
            var rotation = Quaternion.Slerp(accumulatedRotations[i - 1], accumulatedRotations[i], fraction, false);

            axis = rotation.Axis;
            angle = rotation.Angle;
        }
    }

    public struct RotationKey
    {
        public KeyFrameHeader Header;
        public float RotationRad;
        public float AxisX;
        public float AxisY;
        public float AxisZ;

        public float AngleInDegrees
        {
            // Radians to degrees and back. For example, a RotationRad of about 1.5708 reads as
            // about 90, and setting 180 stores about 3.1416.
            get { return Convert.ToSingle(RotationRad * 180f / Math.PI); }
            set { RotationRad = Convert.ToSingle(value / 180f * Math.PI); }
        }

        internal void SetAxis(Vector3D axis)
        {
            AxisX = Convert.ToSingle(axis.X);
            AxisY = Convert.ToSingle(axis.Y);
            AxisZ = Convert.ToSingle(axis.Z);
        }

        public Vector3D GetAxis()
        {
            return new Vector3D(AxisX, AxisY, AxisZ);
        }
    }

    public class ScaleTracks : BaseKeyframesTrack
    {
        public ScaleKey[] Keys;

        /// <summary>FrameNumber of last keyframe in this track.</summary>
        public override int LastFrame
        {
            get
            {
                if (Keys == null || Keys.Length == 0)
                    return 0;

                return Keys[Keys.Length - 1].Header.FrameNumber;
            }
        }

        public override int StartFrame
        {
            get
            {
                if (Keys == null || Keys.Length == 0)
                    return base.StartFrame;

                return Keys[0].Header.FrameNumber;
            }
        }

        public ScaleTracks() { }

        /// <summary>
        /// Reads the ScaleTracks data from the BinaryReader
        /// This method is called by TracksChunks.
        /// </summary>
        /// <param name="reader">BinaryReader with stream of TracksChunks type.</param>
        internal ScaleTracks(BinaryReader reader)
            : base()
        {
            Header = new TrackHeader(reader);
            // Same stream layout as the position track: the track header, then for each key a
            // KeyFrameHeader followed by three floats.
            Keys = new ScaleKey[Header.KeyCount];

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = new ScaleKey();
                key.Header = new KeyFrameHeader(reader);
                key.ScaleX = reader.ReadSingle();
                key.ScaleY = reader.ReadSingle();
                key.ScaleZ = reader.ReadSingle();

                Keys[i] = key;
            }
        }

        internal override object SampleValue(int frameCount)
        {
            // Same pairwise walk as the position sampling, starting from a zero vector at frame -1
            // and producing ScaleTransform3D entries.
            var previousVector = new Vector3D();
            var transforms = new List<ScaleTransform3D>(frameCount);
            int previousFrame = -1;

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = Keys[i];
                int frame = key.Header.FrameNumber;
                var vector = new Vector3D(key.ScaleX, key.ScaleY, key.ScaleZ);

                InterpolationHelper.CreateScaleKeys(previousFrame, previousVector, frame, vector, transforms);

                previousFrame = frame;
                previousVector = vector;
            }

            return transforms;
        }

        /// <summary>
        /// GetScaleVectorForFrame returns scale calculated for specified frame
        /// </summary>
        /// <param name="targetFrame">Number of frame/time to calculate for scale</param>
        public Vector3D GetScaleVectorForFrame(double targetFrame)
        {
            if (Keys == null || Keys.Length == 0)
                throw new ArgumentOutOfRangeException("Keys collection is not set!");

            var endFrame = Keys[Keys.Length - 1].Header.FrameNumber;

            Vector3D retScale;

            // Same clamping as position: a single key, or a frame at or before the first key,
            // yields the first key's scale.
            if (targetFrame <= 0 || targetFrame <= Keys[0].Header.FrameNumber || Keys.Length == 1)
            {
                retScale = Keys[0].GetScaleVector();
            }
            else if (targetFrame >= endFrame)
            {
                retScale = Keys[Keys.Length - 1].GetScaleVector();
            }
            else
            {
                ScaleKey fromKey = Keys[0];
                ScaleKey toKey = fromKey;

                int i;
                for (i = 1; i < Keys.Length; i++)
                {
                    toKey = Keys[i];
                    if (toKey.Header.FrameNumber > targetFrame)
                        break;

                    fromKey = toKey;
                }

                // Here fromKey's frame <= targetFrame < toKey's frame, so fraction is at least 0
                // and below 1.
                var fraction = (targetFrame - fromKey.Header.FrameNumber) / (toKey.Header.FrameNumber - fromKey.Header.FrameNumber);

                retScale = InterpolationHelper.LerpVector(fromKey.GetScaleVector(), toKey.GetScaleVector(), fraction);
            }

            return retScale;
        }
    }

    public struct ScaleKey
    {
        public KeyFrameHeader Header;
        public float ScaleX;
        public float ScaleY;
        public float ScaleZ;

        internal void SetScaleVector(Vector3D scale)
        {
            // Narrows each double component to float.
            ScaleX = Convert.ToSingle(scale.X);
            ScaleY = Convert.ToSingle(scale.Y);
            ScaleZ = Convert.ToSingle(scale.Z);
        }

        public Vector3D GetScaleVector()
        {
            return new Vector3D(ScaleX, ScaleY, ScaleZ);
        }
    }

    public struct TrackHeader
    {
        /// <summary>
        /// Header layout as read: a 32-bit flag word, a 16-bit start frame, a 32-bit end frame, a
        /// 16-bit key count and a final 16-bit field, 14 bytes in all.
        /// </summary>
        public uint TrackFlags;
        public uint StartFrame;
        public uint EndFrame;
        public uint KeyCount;

        internal TrackHeader(BinaryReader reader)
        {
            TrackFlags = reader.ReadUInt32();
            // StartFrame and KeyCount are 16-bit in the stream but widened to uint, so KeyCount is
            // at most 65535.
            StartFrame = reader.ReadUInt16();
            EndFrame = reader.ReadUInt32();
            KeyCount = reader.ReadUInt16();
            // The last 16-bit field is read only to move the stream to the first key; its value is
            // dropped.
            reader.ReadUInt16();
        }
    }
}
