using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace BitmapProcessing
{
    /// <summary>
    /// Reads and writes the pixels of a bitmap through its locked bits: LockImage, then GetPixel and
    /// SetPixel, then UnlockImage to write the changes back.
    /// </summary>
    public class FastBitmap
    {
        private readonly Bitmap _bitmap;
        private BitmapData _data;

        public FastBitmap(Bitmap bitmap)
        {
            _bitmap = bitmap;
        }

        public void LockImage()
        {
            // Locked as 32-bit ARGB whatever the bitmap's own format; GDI+ converts on lock and unlock.
            _data = _bitmap.LockBits(new Rectangle(0, 0, _bitmap.Width, _bitmap.Height), ImageLockMode.ReadWrite,
                PixelFormat.Format32bppArgb);
        }

        public void UnlockImage()
        {
            _bitmap.UnlockBits(_data);
            _data = null;
        }

        public Color GetPixel(int x, int y)
        {
            return Color.FromArgb(Marshal.ReadInt32(_data.Scan0, y * _data.Stride + x * 4));
        }

        public void SetPixel(int x, int y, Color color)
        {
            Marshal.WriteInt32(_data.Scan0, y * _data.Stride + x * 4, color.ToArgb());
        }
    }
}
