using System;
using System.IO;

namespace Elvozo.File3ds
{
    public class FovTracks : BaseKeyframesTrack
    {
        public FovKey[] Keys;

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

        public FovTracks() { }

        /// <summary>
        /// Reads the FovTracks data from the BinaryReader
        /// This method is called by TracksChunks.
        /// </summary>
        /// <param name="reader">BinaryReader with stream of TracksChunks type.</param>
        internal FovTracks(BinaryReader reader)
            : base()
        {
            Header = new TrackHeader(reader);
            Keys = new FovKey[Header.KeyCount];

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = new FovKey();
                key.Header = new KeyFrameHeader(reader);

                key.Fov = reader.ReadSingle();

                Keys[i] = key;
            }
        }

        /// <summary>
        /// Field-of-view tracks produce no sampled frames, so callers must handle null.
        /// </summary>
        internal override object SampleValue(int frameCount)
        {
            return null;
        }

        /// <summary>
        /// GetFovForFrame returns field of view calculated for specified frame
        /// </summary>
        /// <param name="targetFrame">Number of frame/time to calculate for field of view</param>
        public double GetFovForFrame(double targetFrame)
        {
            if (Keys == null || Keys.Length == 0)
                throw new ArgumentOutOfRangeException("Keys collection is not set!");

            var endFrame = Keys[Keys.Length - 1].Header.FrameNumber;

            double retFov;

            // Same clamping rule as the other tracks: a frame at or below 0 or the first key, or a
            // single key, returns the first key.
            if (targetFrame <= 0 || targetFrame <= Keys[0].Header.FrameNumber || Keys.Length == 1)
            {
                retFov = Keys[0].Fov;
            }
            else if (targetFrame >= endFrame)
            {
                retFov = Keys[Keys.Length - 1].Fov;
            }
            else
            {
                FovKey fromKey = Keys[0];
                FovKey toKey = fromKey;

                int i;
                for (i = 1; i < Keys.Length; i++)
                {
                    toKey = Keys[i];
                    if (toKey.Header.FrameNumber > targetFrame)
                        break;

                    fromKey = toKey;
                }

                // Example: FOV 40 at frame 0 and 60 at frame 10 gives 50 at frame 5.
                var fraction = (targetFrame - fromKey.Header.FrameNumber) / (toKey.Header.FrameNumber - fromKey.Header.FrameNumber);

                retFov = fromKey.Fov + (toKey.Fov - fromKey.Fov) * fraction;
            }

            return retFov;
        }
    }
}
