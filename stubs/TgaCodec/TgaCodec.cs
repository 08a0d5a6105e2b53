// Stand-in for TgaCodec, the outside Targa (.tga) reader that can't be had here. It hands the
// decoding on to the Pfim package (managed code, so it runs on every processor Mono runs on).
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

public static class TgaCodec
{
    /// <summary>
    /// Reads a .tga file into a bitmap; info gets its depth and channels, e.g. "24bit RGB".
    /// </summary>
    public static Bitmap ConvertTga2Bmp(string path, ref string info)
    {
        using (var image = Pfim.Pfim.FromFile(path))
        {
            PixelFormat format;
            switch (image.Format)
            {
                case Pfim.ImageFormat.Rgba32: format = PixelFormat.Format32bppArgb; info = "32bit RGBA"; break;
                case Pfim.ImageFormat.Rgb24: format = PixelFormat.Format24bppRgb; info = "24bit RGB"; break;
                case Pfim.ImageFormat.R5g5b5: format = PixelFormat.Format16bppRgb555; info = "16bit RGB"; break;
                case Pfim.ImageFormat.R5g6b5: format = PixelFormat.Format16bppRgb565; info = "16bit RGB"; break;
                case Pfim.ImageFormat.R5g5b5a1: format = PixelFormat.Format16bppArgb1555; info = "16bit RGBA"; break;
                default: format = PixelFormat.Format8bppIndexed; info = "8bit Gray"; break;
            }
            var bitmap = new Bitmap(image.Width, image.Height, format);
            if (format == PixelFormat.Format8bppIndexed)
            {
                var palette = bitmap.Palette;
                for (int i = 0; i < 256; i++)
                    palette.Entries[i] = Color.FromArgb(i, i, i);
                bitmap.Palette = palette;
            }
            // Rows are kept in the file's order: bottom row first, unless the header says top first.
            var orientation = ((Pfim.Targa)image).Header.Orientation;
            bool bottomUp = orientation == Pfim.TargaHeader.TargaOrientation.BottomLeft
                || orientation == Pfim.TargaHeader.TargaOrientation.BottomRight;
            var data = bitmap.LockBits(new Rectangle(0, 0, image.Width, image.Height), ImageLockMode.WriteOnly, format);
            for (int y = 0; y < image.Height; y++)
                Marshal.Copy(image.Data, (bottomUp ? image.Height - 1 - y : y) * image.Stride, data.Scan0 + y * data.Stride,
                    image.Width * image.BitsPerPixel / 8);
            bitmap.UnlockBits(data);
            return bitmap;
        }
    }
}
