// Stand-in for the video readers of Graphics Mill's codecs (its DirectShow, QuickTime and Windows Media
// readers), which 009 names in its "Aurigma" video mode: each enumerates the frames of a video file in
// order, and a frame copies itself into a Graphics Mill bitmap. Debian's ffmpeg decodes the file.
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using ImageMagick;

namespace Aurigma.GraphicsMill.Codecs
{
    public interface IFrame
    {
        void GetBitmap(Bitmap bitmap);
    }

    public abstract class VideoReader : IEnumerable<IFrame>
    {
        private readonly string _fileName;

        protected VideoReader(string fileName)
        {
            _fileName = fileName;
        }

        /// <summary>Decodes as it goes; leaving the loop early ends the decoder.</summary>
        public IEnumerator<IFrame> GetEnumerator()
        {
            var start = new ProcessStartInfo("ffmpeg", "-v error -i \"" + _fileName + "\" -map 0:v:0 -f image2pipe -c:v ppm -")
            {
                UseShellExecute = false,
                RedirectStandardOutput = true
            };
            using (Process ffmpeg = Process.Start(start))
            {
                try
                {
                    Frame frame;
                    while ((frame = Frame.Read(ffmpeg.StandardOutput.BaseStream)) != null)
                        yield return frame;
                }
                finally
                {
                    if (!ffmpeg.HasExited) ffmpeg.Kill();
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public sealed class DSReader : VideoReader
    {
        public DSReader(string fileName) : base(fileName)
        {
        }
    }

    public sealed class QTReader : VideoReader
    {
        public QTReader(string fileName) : base(fileName)
        {
        }
    }

    public sealed class WMReader : VideoReader
    {
        public WMReader(string fileName) : base(fileName)
        {
        }
    }

    /// <summary>One decoded frame, 24-bit RGB.</summary>
    internal sealed class Frame : IFrame
    {
        private readonly uint _width, _height;
        private readonly byte[] _pixels;

        private Frame(uint width, uint height, byte[] pixels)
        {
            _width = width;
            _height = height;
            _pixels = pixels;
        }

        public void GetBitmap(Bitmap bitmap)
        {
            var image = new MagickImage();
            image.ReadPixels(_pixels, new PixelReadSettings(_width, _height, StorageType.Char, PixelMapping.RGB));
            bitmap.Assign(image);
        }

        // A binary PPM picture: "P6", width, height and maximum value (255), then the RGB rows.
        internal static Frame Read(Stream stream)
        {
            string magic = Token(stream);
            if (magic == null) return null;
            if (magic != "P6") throw new InvalidDataException("Not a PPM frame: " + magic);
            uint width = uint.Parse(Token(stream)), height = uint.Parse(Token(stream));
            Token(stream);
            var pixels = new byte[width * height * 3];
            for (int got = 0, read; got < pixels.Length; got += read)
                if ((read = stream.Read(pixels, got, pixels.Length - got)) == 0) return null;
            return new Frame(width, height, pixels);
        }

        // The next header field; the single white space after it is consumed.
        private static string Token(Stream stream)
        {
            var text = new StringBuilder();
            int b;
            while ((b = stream.ReadByte()) >= 0)
            {
                if (!char.IsWhiteSpace((char)b)) text.Append((char)b);
                else if (text.Length > 0) break;
            }
            return text.Length > 0 ? text.ToString() : null;
        }
    }
}
