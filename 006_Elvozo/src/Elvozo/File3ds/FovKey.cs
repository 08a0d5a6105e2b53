/*
 * One field-of-view keyframe: a KeyFrameHeader paired with its Fov value.
 */
namespace Elvozo.File3ds
{
    public struct FovKey
    {
        public KeyFrameHeader Header;
        public float Fov;
    }
}
