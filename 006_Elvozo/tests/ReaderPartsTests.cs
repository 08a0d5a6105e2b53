/*
 * Builds byte streams in memory with BinaryWriter and reads them back through the 3ds reader's
 * chunk, header and track classes, checking both the values read and where each read leaves the
 * stream. It also checks how ProgressReporter maps stage percentages onto overall progress and how
 * IdentifierHelper turns names into identifiers.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using Elvozo.File3ds;
using Xunit;

// The parts of the 3ds reader that run without WPF (Mono has no PresentationCore), on chunk data made here.
public class ReaderPartsTests
{
    /// <summary>
    /// Rewinding to 0 after the flush is what makes the returned reader start at the first written
    /// byte.
    /// </summary>
    private static BinaryReader Bytes(Action<BinaryWriter> write)
    {
        var stream = new MemoryStream();
        var writer = new BinaryWriter(stream);
        write(writer);
        writer.Flush();
        stream.Position = 0;
        return new BinaryReader(stream);
    }

    private static void CString(BinaryWriter w, string text)
    {
        foreach (char c in text)
            w.Write((byte)c);
        w.Write((byte)0);
    }

    [Fact]
    public void PercentageChunksAreReadInBothFormsAndUnknownChunksSkipped()
    {
        var reader = Bytes(w =>
        {
            // Each chunk is a 2-byte id and a 4-byte length that counts the 6-byte header, then
            // data: 8 = 6 + a short, 10 = 6 + a float or int.
            w.Write((ushort)0x0030); w.Write(8); w.Write((short)75);     // shininess as short percentage
            w.Write((ushort)0x0031); w.Write(10); w.Write(0.5f);         // as float
            w.Write((ushort)0x7777); w.Write(10); w.Write(123);          // unknown: skipped, gives 0
            w.Write((ushort)0x0031); w.Write(10); w.Write(0.25f);
        });

        // The short 75 comes back as 0.75, and the unknown chunk as 0 once its 10 bytes are
        // skipped, leaving the stream at the next chunk.
        Assert.Equal(0.75f, ChunkReader.ReadFloatChunk(reader));
        Assert.Equal(0.5f, ChunkReader.ReadFloatChunk(reader));
        Assert.Equal(0f, ChunkReader.ReadFloatChunk(reader));
        Assert.Equal(0.25f, ChunkReader.ReadFloatChunk(reader));
    }

    [Fact]
    public void BrokenChunkLengthsAreRefusedOrStopAtTheEnd()
    {
        // A length of 3 is shorter than the 6-byte header itself.
        var tooShort = Bytes(w => { w.Write((ushort)0x7777); w.Write(3); });
        Assert.Throws<InvalidDataException>(() => ChunkReader.ReadFloatChunk(tooShort));

        // A length of 1000 runs past the 10 bytes written; the read must give 0 and end exactly at
        // the stream's end.
        var overrun = Bytes(w => { w.Write((ushort)0x7777); w.Write(1000); w.Write(1); });
        Assert.Equal(0f, ChunkReader.ReadFloatChunk(overrun));
        Assert.Equal(overrun.BaseStream.Length, overrun.BaseStream.Position);
    }

    [Fact]
    public void NamesEndAtNulOrAtTheLimit()
    {
        var reader = Bytes(w => { CString(w, "Box01"); CString(w, "Camera01"); w.Write((byte)'X'); });

        Assert.Equal("Box01", ChunkReader.ReadCString(reader));
        Assert.Equal("Cam", ChunkReader.ReadStringWithLimit(reader, 3));
        // The limit has already read one byte past the last kept character ('e').
        Assert.Equal((byte)'r', reader.ReadByte());
    }

    [Fact]
    public void KeyHeaderReadsOnlyTheSplineValuesItsFlagsName()
    {
        var reader = Bytes(w =>
        {
            w.Write(12);                                  // frame
            // Only the tension and ease-from bits are set, so exactly two floats follow the frame
            // and flags, in that order.
            w.Write((ushort)(KeyFrameHeader.TensionFlag | KeyFrameHeader.EaseFromFlag));
            w.Write(2.7f);                                // tension
            w.Write(-1.5f);                               // ease from
            w.Write(99f);                                 // first value of the key
        });

        var header = new KeyFrameHeader(reader);

        Assert.Equal(12, header.FrameNumber);
        Assert.Equal(2.7f, header.Tension);
        Assert.Equal(-1.5f, header.EaseFrom);
        // The unset values stay 0, and 99 still coming next shows the header took exactly 4 + 2 +
        // 8 = 14 bytes.
        Assert.Equal(0, header.Continuity + header.Bias + header.EaseTo);
        Assert.Equal(99f, reader.ReadSingle());
    }

    [Fact]
    public void TrackHeaderAndNodeHeaderHaveTheirMixedWidths()
    {
        var reader = Bytes(w =>
        {
            // Mixed widths: 4-byte flags, 2-byte start, 4-byte end, 2-byte key count and 2 more
            // bytes.
            w.Write(0x4000u); w.Write((ushort)5); w.Write(80u); w.Write((ushort)3); w.Write((ushort)0);
            CString(w, "Box01"); w.Write((short)-1); w.Write((short)0); w.Write((short)-1);
            w.Write(7);
        });

        var track = new TrackHeader(reader);
        Assert.Equal(new uint[] { 0x4000, 5, 80, 3 }, new[] { track.TrackFlags, track.StartFrame, track.EndFrame, track.KeyCount });

        var node = new NamedObjectRecord(reader);
        Assert.Equal("Box01", node.Name);
        Assert.Equal(-1, node.ParentIndex);
        Assert.Equal(-1, node.Flags);                     // no parent node
        Assert.Equal(-1, node.Id);
        Assert.Equal("", node.Tag);
        // The int 7 written after the record must come next, so the record read its name, the NUL
        // and three shorts and nothing more.
        Assert.Equal(7, reader.ReadInt32());
    }

    private static FovTracks FovTrack(params float[] frameAndFov)
    {
        return new FovTracks(Bytes(w =>
        {
            // Key count is the number of pairs; each key is a 4-byte frame, 2-byte flags of 0 so
            // no spline values follow, then the field of view.
            w.Write(0u); w.Write((ushort)0); w.Write(0u); w.Write((ushort)(frameAndFov.Length / 2)); w.Write((ushort)0);
            for (int i = 0; i < frameAndFov.Length; i += 2)
            {
                w.Write((int)frameAndFov[i]); w.Write((ushort)0);
                w.Write(frameAndFov[i + 1]);
            }
        }));
    }

    [Fact]
    public void FovIsInterpolatedBetweenKeysAndHeldOutside()
    {
        var track = FovTrack(5, 40, 15, 60, 25, 30);

        Assert.Equal(5, track.StartFrame);
        Assert.Equal(25, track.LastFrame);
        // Frame 10 is halfway from key 5 (40) to key 15 (60), giving 50; frame 20 is halfway from
        // 60 to 30, giving 45.
        Assert.Equal(50, track.GetFovForFrame(10));
        Assert.Equal(45, track.GetFovForFrame(20));
        Assert.Equal(60, track.GetFovForFrame(15));
        // Outside the keys the nearest key's value is held: 40 at frames 0 and 2, 30 at 100, and
        // an empty track throws.
        Assert.Equal(40, track.GetFovForFrame(0));
        Assert.Equal(40, track.GetFovForFrame(2));
        Assert.Equal(30, track.GetFovForFrame(100));
        Assert.Throws<ArgumentOutOfRangeException>(() => FovTrack().GetFovForFrame(1));
    }

    [Fact]
    public void ReadingProgressIsMappedOntoTheStagesOfTheReader()
    {
        // The regions and reports of Reader3ds.Initialize and Reader3ds.ReadStream
        var progress = new ProgressReporter();
        progress.AddRegion(Elvozo.Reader3ds.ReadingFileStage, 0, 40);
        progress.AddRegion(Elvozo.Reader3ds.ProcessingModelsStage, 40, 60);
        progress.AddRegion(Elvozo.Reader3ds.ShadingStage, 60, 95);
        progress.AddRegion(Elvozo.Reader3ds.AnimationStage, 95, 100);

        Assert.False(progress.HasSubscribers);
        progress.Report(10, "NoSuchStage");               // nobody listens: not even looked up

        var reported = new List<int>();
        ProgressChangedEventHandler handler = (s, e) => reported.Add(e.ProgressPercentage);
        progress.ProgressChanged += handler;

        progress.SelectStartRegion();
        // In the 0 to 40 region, 30% maps to 12 and 100% to 40; the expected list keeps 0, 12 and
        // 40 from these six reports, not one value each.
        foreach (int percent in new[] { 0, 5, 10, 30, 31, 100 })
            progress.Report(percent, Elvozo.Reader3ds.ReadingFileStage);
        progress.Report(50, Elvozo.Reader3ds.ProcessingModelsStage);
        // A report naming only a stage is expected to give the end of its region: 95 here, then
        // 100.
        progress.Report(Elvozo.Reader3ds.ShadingStage);
        progress.Report(Elvozo.Reader3ds.AnimationStage);

        Assert.Equal(new[] { 0, 12, 40, 50, 95, 100 }, reported);
        Assert.Throws<Exception>(() => progress.Report("NoSuchStage"));

        progress.ProgressChanged -= handler;
        Assert.False(progress.HasSubscribers);
    }

    [Theory]
    [InlineData("Box01", "Box01")]
    [InlineData("3 d", "_3_d")]
    [InlineData("9abc", "_9abc")]
    [InlineData("Light.Target", "Light_Target")]
    public void XamlElementNamesBecomeIdentifiers(string name, string expected)
    {
        // Leading digits get a '_' prefix and spaces and dots become '_', so "3 d" becomes "_3_d".
        Assert.Equal(expected, IdentifierHelper.EnsureIdentifier(ref name));
    }
}
