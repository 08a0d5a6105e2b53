namespace Elvozo.Common.Reader3ds
{
    /// <summary>
    /// Adds nothing of its own; it exists as a concrete type because the base class is abstract.
    /// </summary>
    public class WpfXamlWriterSettings : BaseXamlWriterSettings
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="WpfXamlWriterSettings"/> class.
        /// </summary>
        public WpfXamlWriterSettings()
        {
        }
    }
}
