// Stand-in for the AudioLab settings types of the DirectShow video component set used by 009, 014 and
// 016. The designer sets them; nothing here plays or records sound.
using OpenWire.Proxy;

namespace Mitov.AudioLab
{
    public class DSGraph
    {
        public SourcePin GraphPin { get; set; }
    }

    public class DSPlaybackPrefill
    {
        public int Interval { get; set; }
    }

    public class DSPlaybackRate
    {
        public double Rate { get; set; } = 1;
    }

    public class DSCompressionItemParams
    {
        public Vcl.VclBinaryData InternalData { get; set; }
    }

    public class DSAudioCompression
    {
    }
}
