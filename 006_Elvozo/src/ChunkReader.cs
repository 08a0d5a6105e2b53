using System;
using System.IO;
using System.Windows.Media;

/// <summary>
/// Static helpers for reading chunk values from a 3DS stream. Every Read call advances the reader,
/// so the reader must sit at the start of the expected value.
/// </summary>
static class ChunkReader
{
    #region Read routines

    // Percentage values
    public static float ReadFloatChunk(BinaryReader br)
    {
        var chunkID = br.ReadUInt16();
        // The length counts the whole chunk, including this 6-byte header (2 for the ID, 4 for the
        // length).
        var chunkLength = br.ReadInt32(); // subtract 6 bytes to get the size of value (6 = header)

        float retValue;

        switch (chunkID)
        {
            case 0x0030: // percentage stored as short
                // A short percentage is stored as a whole number, so 75 becomes 0.75F.
                retValue = Convert.ToSingle(br.ReadInt16()) / 100F;
                break;

            case 0x0031: // percentage stored as float
                retValue = br.ReadSingle();
                break;

            // Unknown IDs yield 0 after skipping the payload, so the caller cannot tell an unknown
            // chunk from a real zero.
            default:
                // Unknown chunk - skip to next chunk
                SkipChunkData(br, chunkLength);
                retValue = 0;
                break;
        }

        return retValue;
    }

    // Color values
    public static Color ReadColorChunk(BinaryReader br)
    {
        var chunkID = br.ReadUInt16();
        var chunkLength = br.ReadInt32(); // subtract 6 bytes to get the size of value (6 = header)

        Color retValue;

        switch (chunkID)
        {
            case 0x0010: // float color
                retValue = ReadFloatColor(br);
                break;

            case 0x0011: // byte color
                retValue = ReadByteColor(br);
                break;

            case 0x0012: // gamma corrected byte color
                retValue = ReadByteColor(br);
                break;

            case 0x0013: // gamma corrected float color
                retValue = ReadFloatColor(br);
                break;

            // Unknown colour chunks yield opaque black after the payload is skipped, so parsing
            // can go on with the next chunk.
            default:
                // Unknown chunk - skip to next chunk
                SkipChunkData(br, chunkLength);
                retValue = Colors.Black;
                break;
        }

        return retValue;
    }

    // Skips the value part of a chunk (chunk length minus the 6 byte header)
    private static void SkipChunkData(BinaryReader br, int chunkLength)
    {
        // Widened to long so that length minus 6 cannot overflow. A length below 6 cannot be a
        // valid chunk and is rejected.
        long remaining = (long)chunkLength - 6;
        if (remaining < 0)
            throw new InvalidDataException("Invalid chunk length: " + chunkLength);

        var stream = br.BaseStream;
        if (stream.CanSeek)
        {
            long available = Math.Max(0, stream.Length - stream.Position);
            // The skip is clamped to the bytes left, so a length that overruns the file stops at
            // end of stream instead of seeking past it.
            stream.Seek(Math.Min(remaining, available), SeekOrigin.Current);
            return;
        }

        while (remaining > 0)
        {
            // Non-seekable streams are drained in blocks of at most 4096 bytes. An empty read
            // means end of stream and ends the loop early.
            var read = br.ReadBytes((int)Math.Min(remaining, 4096)).Length;
            if (read == 0)
                break;

            remaining -= read;
        }
    }

    // Float values
    public static Color ReadFloatColor(BinaryReader br)
    {
        // Components are expected in 0..1. Convert.ToByte rounds, so 0.5 becomes 127.5 and then
        // 128; values outside 0..1 make Convert.ToByte throw OverflowException.
        var r = Convert.ToByte(br.ReadSingle() * 255);
        var g = Convert.ToByte(br.ReadSingle() * 255);
        var b = Convert.ToByte(br.ReadSingle() * 255);

        return new Color
        {
            A = 0xFF,
            R = r,
            G = g,
            B = b
        };
    }

    // Byte values
    public static Color ReadByteColor(BinaryReader br)
    {
        return new Color
        {
            A = 0xFF,
            R = br.ReadByte(),
            G = br.ReadByte(),
            B = br.ReadByte()
        };
    }

    // Read asciiz string
    public static string ReadCString(BinaryReader br)
    {
        return ReadStringWithLimit(br, int.MaxValue);
    }

    // Read asciiz string with limited size
    public static string ReadStringWithLimit(BinaryReader br, int size)
    {
        string strval = "";
        char ch = Convert.ToChar(br.ReadByte());
        // The terminator byte is consumed even when it ends the loop. When the limit stops the
        // loop, one extra byte after the last kept character has already been read.
        while (ch != '\0' && (size-- > 0))
        {
            // Each byte maps straight to one char (Latin-1 style), with no encoding step.
            strval += ch;
            ch = Convert.ToChar(br.ReadByte());
        }

        return strval;
    }

    #endregion
}
