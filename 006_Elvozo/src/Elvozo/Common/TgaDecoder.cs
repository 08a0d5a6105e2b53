using System.Drawing;

namespace Elvozo.Common
{
    /// <summary>
    /// Decodes TGA files into GDI+ bitmaps; the decoding is done by the TGA reader the programs use (TgaCodec).
    /// </summary>
    internal static class TgaDecoder
    {
        public static Bitmap ConvertTgaToBitmap(string tgaFileName)
        {
            string info = null;
            return TgaCodec.ConvertTga2Bmp(tgaFileName, ref info);
        }
    }
}
