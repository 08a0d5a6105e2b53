/// <summary>
/// What a node of the scene graph holds; only meshes have geometry.
/// </summary>
enum NodeKind
{
    Mesh,
    Camera,
    Light
}
