// Stand-in for Aurigma.GraphicsMill.Bitmap, the bitmap class of the commercial Graphics Mill imaging
// library that can't be had here, with the members the programs call to read Photoshop (.psd)
// files. It hands the decoding on to the Magick.NET package (ImageMagick).
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using ImageMagick;

namespace Aurigma.GraphicsMill
{
    public class Bitmap : IDisposable
    {
        private MagickImage _image;

        public Bitmap()
        {
        }

        public Bitmap(string fileName)
        {
            Load(fileName);
        }

        public void Load(string fileName)
        {
            Dispose();
            // The first image of a .psd file is its merged (flattened) picture.
            _image = new MagickImage(fileName);
        }

        /// <summary>
        /// A new GDI+ bitmap of the picture (32-bit ARGB with alpha, else 24-bit RGB); it stays valid after Dispose.
        /// </summary>
        public System.Drawing.Bitmap ToGdiplusBitmap()
        {
            int width = (int)_image.Width, height = (int)_image.Height;
            bool alpha = _image.HasAlpha;
            byte[] pixels;
            using (var collection = _image.GetPixels())
                pixels = collection.ToByteArray(alpha ? PixelMapping.BGRA : PixelMapping.BGR);
            int rowBytes = width * (alpha ? 4 : 3);
            var bitmap = new System.Drawing.Bitmap(width, height, alpha ? PixelFormat.Format32bppArgb : PixelFormat.Format24bppRgb);
            var data = bitmap.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, bitmap.PixelFormat);
            for (int y = 0; y < height; y++)
                Marshal.Copy(pixels, y * rowBytes, data.Scan0 + y * data.Stride, rowBytes);
            bitmap.UnlockBits(data);
            return bitmap;
        }

        // Takes a picture decoded elsewhere (a video frame of the readers in Codecs).
        internal void Assign(MagickImage image)
        {
            Dispose();
            _image = image;
        }

        public void Dispose()
        {
            if (_image != null)
            {
                _image.Dispose();
                _image = null;
            }
        }
    }
}
