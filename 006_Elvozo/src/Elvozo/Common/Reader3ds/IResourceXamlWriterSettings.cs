using System;

namespace Elvozo.Common.Reader3ds
{
    /// <summary>
    /// Settings for writing the SolidColorBrush and Pen objects that are used many times as resources.
    /// </summary>
    public interface IResourceXamlWriterSettings
    {
        /// <summary>
        /// A color or pen becomes a resource when it is used at least this many times; 0 or less writes no resources.
        /// </summary>
        int ResourcesCountLimit { get; }

        int ResourcesBrushStartIndex { get; }

        int ResourcesPenStartIndex { get; }

        /// <summary>
        /// Format of the brush key; {0} is the color name.
        /// </summary>
        string ResourcesSolidColorBrushKeyFormatString { get; }

        /// <summary>
        /// Format of the pen key; {0} is the pen index.
        /// </summary>
        string ResourcesPenKeyFormatString { get; }

        /// <summary>
        /// Called with the resource object and its key; returns the key to use.
        /// </summary>
        Func<object, string, string> ResolveResourceKey { get; }
    }
}
