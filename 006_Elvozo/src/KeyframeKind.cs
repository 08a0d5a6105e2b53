/// <summary>
/// The kind of the keyframer node a KeyframeTrackGroup was read from.
/// </summary>
enum KeyframeKind
{
    Mesh,
    Object,
    Camera,
    Light,
    SpotLight
}
