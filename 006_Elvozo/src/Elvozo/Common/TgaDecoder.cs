using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace Elvozo.Common
{
    /// <summary>
    /// Decodes TGA files into GDI+ bitmaps; the decoding is done by the Pfim package.
    /// </summary>
    internal static class TgaDecoder
    {
        public static Bitmap ConvertTgaToBitmap(string tgaFileName)
        {
            using (var image = Pfim.Pfim.FromFile(tgaFileName))
            {
                PixelFormat pixelFormat;
                switch (image.Format)
                {
                    case Pfim.ImageFormat.Rgba32: pixelFormat = PixelFormat.Format32bppArgb; break;
                    case Pfim.ImageFormat.Rgb24: pixelFormat = PixelFormat.Format24bppRgb; break;
                    case Pfim.ImageFormat.R5g6b5: pixelFormat = PixelFormat.Format16bppRgb565; break;
                    case Pfim.ImageFormat.R5g5b5: pixelFormat = PixelFormat.Format16bppRgb555; break;
                    case Pfim.ImageFormat.R5g5b5a1: pixelFormat = PixelFormat.Format16bppArgb1555; break;
                    case Pfim.ImageFormat.Rgb8: pixelFormat = PixelFormat.Format8bppIndexed; break;
                    default: throw new NotSupportedException("TGA pixel format " + image.Format + " is not supported.");
                }

                var bitmap = new Bitmap(image.Width, image.Height, pixelFormat);

                if (pixelFormat == PixelFormat.Format8bppIndexed)
                {
                    // 8 bit TGA files are gray scale
                    ColorPalette palette = bitmap.Palette;
                    for (int i = 0; i < 256; i++)
                        palette.Entries[i] = Color.FromArgb(i, i, i);
                    bitmap.Palette = palette;
                }

                // Pfim keeps the rows in file order: most TGA files store the bottom row first
                var targa = image as Pfim.Targa;
                bool isBottomUp = targa != null && (targa.Header.Orientation == Pfim.TargaHeader.TargaOrientation.BottomLeft ||
                                                    targa.Header.Orientation == Pfim.TargaHeader.TargaOrientation.BottomRight);

                BitmapData bitmapData = bitmap.LockBits(new Rectangle(0, 0, image.Width, image.Height), ImageLockMode.WriteOnly, pixelFormat);
                int rowLength = Math.Min(image.Stride, Math.Abs(bitmapData.Stride));
                for (int y = 0; y < image.Height; y++)
                {
                    int sourceRow = isBottomUp ? image.Height - 1 - y : y;
                    Marshal.Copy(image.Data, sourceRow * image.Stride, bitmapData.Scan0 + y * bitmapData.Stride, rowLength);
                }
                bitmap.UnlockBits(bitmapData);

                return bitmap;
            }
        }
    }
}
