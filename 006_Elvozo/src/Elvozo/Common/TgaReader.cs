using System;
using System.Windows.Media.Imaging;

namespace Elvozo.Common
{
    /// <summary>
    /// TGA reader can be used to read TGA bitmaps that are not supported in WPF.
    /// </summary>
    public static class TgaReader
    {
        /// <summary>
        /// Reads the specified TGA file
        /// </summary>
        /// <param name="tgaFileName">Name of the TGA file.</param>
        /// <returns>BitmapImage</returns>
        [System.Security.SecuritySafeCritical]
        public static BitmapImage Read(string tgaFileName)
        {
            // Check if Reader3ds.LicenseHelper.ApplicationLicenseKey or Reader3ds.LicenseHelper.EmbeddedLicenseAssembly were set
            if (LicenseGuard2.AssemblyLicense == null)
                LicenseGuard.EnsureLicensed(null);

            // When no license is found after the lookup, this check does not block reading.
            if (LicenseGuard2.AssemblyLicense != null && !LicenseGuard2.AssemblyLicense.IsProVersion)
                throw new Exception("Reading tga files is available only in Professional version!");

            var bitmap = TgaDecoder.ConvertTgaToBitmap(tgaFileName);

            BitmapImage bitmapImage;
            // A null bitmap from the decoder is returned as null, not as an exception.
            if (bitmap != null)
                bitmapImage = BitmapImageConverter.ToBitmapImage(bitmap);
            else
                bitmapImage = null;

            return bitmapImage;
        }

    }
}
