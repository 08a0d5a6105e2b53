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
        private Bitmap _locked;
        private BitmapData _data;

        public FastBitmap(Bitmap bitmap)
        {
            _bitmap = bitmap;
        }

        public void LockImage()
        {
            // Locked as 32-bit ARGB whatever the bitmap's own format; GDI+ converts on lock and unlock.
            // Mono's GDI+ converts no indexed format (GIF, palette PNG) on lock: such a bitmap is read
            // through a 32-bit copy, so what is written into it is not kept.
            _locked = (_bitmap.PixelFormat & PixelFormat.Indexed) != 0 ? new Bitmap(_bitmap) : _bitmap;
            _data = _locked.LockBits(new Rectangle(0, 0, _bitmap.Width, _bitmap.Height), ImageLockMode.ReadWrite,
                PixelFormat.Format32bppArgb);
        }

        public void UnlockImage()
        {
            _locked.UnlockBits(_data);
            if (_locked != _bitmap) _locked.Dispose();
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
