using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace BRAROZO.X4D.Import.XImportExtension.Codecs
{
    // The page decoder and TIFF encoder XImportConverter splits an image file with, over GDI+ (System.Drawing),
    // which Mono has where the WPF imaging classes are missing.
    internal enum BitmapCreateOptions { PreservePixelFormat }
    internal enum BitmapCacheOption { None }
    internal enum TiffCompressOption { Lzw }

    internal class BitmapFrame
    {
        internal Bitmap Bitmap;
    }

    /// <summary>Reads every page (frame) of an image stream; frames keep their pixel format and resolution.</summary>
    internal class BitmapDecoder
    {
        public List<BitmapFrame> Frames = new List<BitmapFrame>();

        public static BitmapDecoder Create(Stream stream, BitmapCreateOptions createOptions, BitmapCacheOption cacheOption)
        {
            BitmapDecoder decoder = new BitmapDecoder();
            using (System.Drawing.Image image = System.Drawing.Image.FromStream(stream))
            {
                FrameDimension pages = new FrameDimension(image.FrameDimensionsList[0]);
                int count = image.GetFrameCount(pages);
                for (int i = 0; i < count; i++)
                {
                    image.SelectActiveFrame(pages, i);
                    Bitmap frame = ((Bitmap)image).Clone(new Rectangle(0, 0, image.Width, image.Height), image.PixelFormat);
                    if (image.HorizontalResolution > 0 && image.VerticalResolution > 0) frame.SetResolution(image.HorizontalResolution, image.VerticalResolution);
                    decoder.Frames.Add(new BitmapFrame { Bitmap = frame });
                }
            }
            return decoder;
        }
    }

    /// <summary>Writes one frame as a TIFF file.</summary>
    internal class TiffBitmapEncoder
    {
        public TiffCompressOption Compression;
        public List<BitmapFrame> Frames = new List<BitmapFrame>();

        public void Save(Stream stream)
        {
            ImageCodecInfo tiff = null;
            foreach (ImageCodecInfo codec in ImageCodecInfo.GetImageEncoders())
                if (codec.MimeType == "image/tiff") tiff = codec;
            EncoderParameters parameters = new EncoderParameters(1);
            parameters.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.CompressionLZW);
            Frames[0].Bitmap.Save(stream, tiff, parameters);
        }
    }
}
