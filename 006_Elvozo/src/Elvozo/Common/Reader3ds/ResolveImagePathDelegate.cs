using System.Windows.Media.Imaging;

namespace Elvozo.Common.Reader3ds
{
    /// <summary>
    /// Returns the path or Uri that is written to XAML for the image.
    /// </summary>
    public delegate string ResolveImagePathDelegate(BitmapSource bitmap);
}
