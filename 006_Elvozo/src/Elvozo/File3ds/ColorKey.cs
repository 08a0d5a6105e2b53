/*
 * One colour keyframe: a KeyFrameHeader paired with the key's colour.
 */
using System.Windows.Media;

namespace Elvozo.File3ds
{
    public struct ColorKey
    {
        public KeyFrameHeader Header;
        public Color KeyColor;
    }
}
