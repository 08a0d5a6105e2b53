// Stand-in for Snappy.SnappyCodec of the Snappy library that 014 (Main.SaveAndLoadFormats.vb) reads .snp files with; only the
// members it calls, handing the work on to the Snappier package.
using System;

namespace Snappy
{
    public static class SnappyCodec
    {
        /// <summary>The uncompressed length that the Snappy data at input[offset], length bytes long, declares.</summary>
        public static int GetUncompressedLength(byte[] input, int offset, int length) =>
            Snappier.Snappy.GetUncompressedLength(new ReadOnlySpan<byte>(input, offset, length));

        /// <summary>Uncompresses the Snappy data at input[offset] into output from outOffset; returns the bytes written.</summary>
        public static int Uncompress(byte[] input, int offset, int length, byte[] output, int outOffset) =>
            Snappier.Snappy.Decompress(new ReadOnlySpan<byte>(input, offset, length), new Span<byte>(output, outOffset, output.Length - outOffset));
    }
}
