/// <summary>
/// Marks scene items that are turned into models.
/// </summary>
interface IRenderable
{
}
