/*
 * Converts a GDI+ Bitmap into a WPF BitmapImage by saving it as PNG into a memory stream and
 * decoding that stream. Optional width and height set the decoded pixel size so its aspect ratio
 * matches the request. ToBitmapImage passes zeros, which keep the source size.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Media.Imaging;

internal class BitmapImageConverter
{
    public static BitmapImage ToBitmapImage(Bitmap source) => ToBitmapImageScaled(source, 0, 0);

    public static BitmapImage ToBitmapImageScaled(Bitmap source, double width, double height)
    {
        BitmapImage bitmapImage = new BitmapImage();

        if (source == null)
            return bitmapImage;

        // A zero width or height stands for that source dimension, so passing zero for both keeps
        // the source ratio.
        if (width == 0)
            width = source.Width;

        if (height == 0)
            height = source.Height;

        double sourceImageRatio = (double)source.Width / source.Height;
        double requestedImageRatio = width / height;

        MemoryStream memoryStream = new MemoryStream();
        source.Save(memoryStream, ImageFormat.Png);

        bitmapImage.BeginInit();
        // OnLoad reads the whole stream during EndInit, which is what allows the stream to be
        // disposed right afterwards.
        bitmapImage.CacheOption = BitmapCacheOption.OnLoad;

        if (requestedImageRatio == sourceImageRatio)
        {
            bitmapImage.DecodePixelWidth = source.Width; // This forces the image, once in memory, to be 1:1 the size of the source image
            bitmapImage.DecodePixelHeight = source.Height;
        }
        else if (requestedImageRatio > sourceImageRatio)
        {
            // A wider request keeps the source height and stretches the width, e.g. a 100x50
            // source (ratio 2) with 300x100 requested (ratio 3) decodes as 150x50.
            bitmapImage.DecodePixelWidth = Convert.ToInt32(source.Height * requestedImageRatio);
            bitmapImage.DecodePixelHeight = source.Height;
        }
        else
        {
            bitmapImage.DecodePixelWidth = source.Width;
            // A narrower request keeps the source width, e.g. a 100x50 source with 100x100
            // requested decodes as 100x100.
            bitmapImage.DecodePixelHeight = Convert.ToInt32(source.Width / requestedImageRatio);
        }

        bitmapImage.StreamSource = memoryStream;

        bitmapImage.EndInit();

        bitmapImage.StreamSource.Dispose();

        return bitmapImage;
    }
}
