/// <summary>
/// Base class of the XAML writers.
/// </summary>
internal abstract class XamlWriterBase
{
}
