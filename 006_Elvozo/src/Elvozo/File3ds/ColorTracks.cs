using System;
using System.IO;
using System.Windows.Media;

namespace Elvozo.File3ds
{
    public class ColorTracks : BaseKeyframesTrack
    {
        public ColorKey[] Keys;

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

        public ColorTracks() { }

        /// <summary>
        /// Reads the ColorTracks data from the BinaryReader
        /// This method is called by TracksChunks.
        /// </summary>
        /// <param name="reader">BinaryReader with stream of TracksChunks type.</param>
        internal ColorTracks(BinaryReader reader)
            : base()
        {
            Header = new TrackHeader(reader);
            // One key is read per header count, and the keys sit right after the header in the
            // stream.
            Keys = new ColorKey[Header.KeyCount];

            for (int i = 0; i < Header.KeyCount; i++)
            {
                var key = new ColorKey();
                key.Header = new KeyFrameHeader(reader);
                // Colour keys are always read as three floats, never as bytes.
                key.KeyColor = ChunkReader.ReadFloatColor(reader);

                Keys[i] = key;
            }
        }

        /// <summary>
        /// GetColorForFrame returns Color calculated for specified frame
        /// </summary>
        /// <param name="targetFrame">Number of frame/time to calculate for color</param>
        public Color GetColorForFrame(double targetFrame)
        {
            if (Keys == null || Keys.Length == 0)
                throw new ArgumentOutOfRangeException("Keys collection is not set!");

            var endFrame = Keys[Keys.Length - 1].Header.FrameNumber;

            Color retColor;

            // Frames at or before 0, or at or before the first key, clamp to the first key.
            if (targetFrame <= 0 || targetFrame <= Keys[0].Header.FrameNumber || Keys.Length == 1)
            {
                retColor = Keys[0].KeyColor;
            }
            else if (targetFrame >= endFrame)
            {
                retColor = Keys[Keys.Length - 1].KeyColor;
            }
            else
            {
                ColorKey fromKey = Keys[0];
                ColorKey toKey = fromKey; // init to keep the compiler happy

                int i;
                // After the loop, i is the first key whose frame is greater than targetFrame. The
                // range checks above ensure such a key exists.
                for (i = 1; i < Keys.Length; i++)
                {
                    toKey = Keys[i];
                    if (toKey.Header.FrameNumber > targetFrame)
                        break;

                    fromKey = toKey;
                }

                // Example: keys at frames 10 and 20 with targetFrame 15 give a fraction of 0.5.
                // The divisor is an int, but the double numerator makes the division floating
                // point.
                var fraction = (targetFrame - Keys[i - 1].Header.FrameNumber) / (Keys[i].Header.FrameNumber - Keys[i - 1].Header.FrameNumber);

                // Linear interpolation per channel. The result always lies between the two key
                // values, so Convert.ToByte cannot overflow.
                var r = Convert.ToByte(fromKey.KeyColor.R + (toKey.KeyColor.R - fromKey.KeyColor.R) * fraction);
                var g = Convert.ToByte(fromKey.KeyColor.G + (toKey.KeyColor.G - fromKey.KeyColor.G) * fraction);
                var b = Convert.ToByte(fromKey.KeyColor.B + (toKey.KeyColor.B - fromKey.KeyColor.B) * fraction);

                // FromRgb gives an opaque colour, matching the alpha of the key colours.
                retColor = Color.FromRgb(r, g, b);
            }

            return retColor;
        }
    }
}
