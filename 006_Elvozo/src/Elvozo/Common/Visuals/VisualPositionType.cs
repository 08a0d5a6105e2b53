namespace Elvozo.Common.Visuals
{
    /// <summary>
    /// Defines which point of a visual is placed at its Position.
    /// </summary>
    public enum VisualPositionType
    {
        Center,
        BottomCenter
    }
}
