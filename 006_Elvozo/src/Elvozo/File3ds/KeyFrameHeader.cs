/*
 * Reads one keyframe's header: a 32-bit frame number, a 16-bit flag word, then one float for each
 * flag bit that is set, in the fixed order tension, continuity, bias, ease-to, ease-from. A field
 * whose bit is clear is set to 0 and nothing is read for it.
 */
using System.IO;

namespace Elvozo.File3ds
{
    public struct KeyFrameHeader
    {
        internal const ushort TensionFlag = 0x1;
        internal const ushort ContinuityFlag = 0x2;
        internal const ushort BiasFlag = 0x4;
        internal const ushort EaseToFlag = 0x8;
        internal const ushort EaseFromFlag = 0x10;

        public int FrameNumber;
        public ushort Flags;
        public double Tension;
        public double Continuity;
        public double Bias;
        public double EaseTo;
        public double EaseFrom;


        internal KeyFrameHeader(BinaryReader reader)
        {
            FrameNumber = reader.ReadInt32();

            // The header's length depends on these bits. For example, flags 0x5 read two floats
            // (tension and bias) and leave continuity, ease-to and ease-from at 0, so callers must
            // read this header before any key payload.
            var theflags = reader.ReadUInt16();
            Flags = theflags;

            if ((theflags & TensionFlag) != 0)
                Tension = reader.ReadSingle();
            else
                Tension = 0;

            if ((theflags & ContinuityFlag) != 0)
                Continuity = reader.ReadSingle();
            else
                Continuity = 0;

            if ((theflags & BiasFlag) != 0)
                Bias = reader.ReadSingle();
            else
                Bias = 0;

            if ((theflags & EaseToFlag) != 0)
                EaseTo = reader.ReadSingle();
            else
                EaseTo = 0;

            if ((theflags & EaseFromFlag) != 0)
                EaseFrom = reader.ReadSingle();
            else
                EaseFrom = 0;
        }
    }
}
