// Stands in for the OCR/imaging SDK's .NET wrapper IDRSNET: the engine handle and its image, held as a System.Drawing bitmap.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;

namespace IDRSNET
{
    /// <summary>The engine handle images and processing objects are made with.</summary>
    public class CIDRS : IDisposable
    {
        public void Dispose() { }
    }

    public enum FileFormat { TIFFG4, TIFFLZW, JPEGColor, JPEGGray, PNG, BMP, PDF }

    public partial class CImage : IDisposable
    {
        public CImage(CIDRS idrs) { }
        public CImage(CIDRS idrs, string path) { Bitmap = new Bitmap(path); }
        public CImage(CIDRS idrs, Bitmap bitmap) { Bitmap = bitmap; }

        public Bitmap Bitmap { get; set; }
        public int Width { get { return Bitmap == null ? 0 : Bitmap.Width; } }
        public int Height { get { return Bitmap == null ? 0 : Bitmap.Height; } }
        public int BitsPerPixel { get { return Bitmap == null ? 0 : Image.GetPixelFormatSize(Bitmap.PixelFormat); } }

        /// <summary>Takes over the other image's pixels (and, when owner is true, its ownership).</summary>
        public void Adopt(CImage other, bool owner)
        {
            Bitmap = other == null ? null : other.Bitmap;
            if (owner && other != null) other.Bitmap = null;
        }

        /// <summary>Encodes the image in the given format; the JPEG formats write gray or colour JPEG.</summary>
        public void Save(Stream stream, FileFormat format)
        {
            if (Bitmap == null) throw new InvalidOperationException("The image holds no pixels");
            switch (format)
            {
                case FileFormat.JPEGColor:
                case FileFormat.JPEGGray:
                    using (var rgb = new Bitmap(Bitmap.Width, Bitmap.Height, PixelFormat.Format24bppRgb))
                    {
                        using (var g = Graphics.FromImage(rgb)) g.DrawImage(Bitmap, 0, 0, Bitmap.Width, Bitmap.Height);
                        if (format == FileFormat.JPEGGray) ToGray(rgb);
                        rgb.Save(stream, ImageFormat.Jpeg);
                    }
                    break;
                case FileFormat.PNG: Bitmap.Save(stream, ImageFormat.Png); break;
                case FileFormat.BMP: Bitmap.Save(stream, ImageFormat.Bmp); break;
                default: Bitmap.Save(stream, ImageFormat.Tiff); break;
            }
        }

        public void Save(string path, FileFormat format)
        {
            using (var fs = File.Create(path)) Save(fs, format);
        }

        private static void ToGray(Bitmap b)
        {
            for (int y = 0; y < b.Height; y++)
                for (int x = 0; x < b.Width; x++)
                {
                    Color c = b.GetPixel(x, y);
                    int l = (c.R * 30 + c.G * 59 + c.B * 11) / 100;
                    b.SetPixel(x, y, Color.FromArgb(l, l, l));
                }
        }

        public void Dispose()
        {
            if (Bitmap != null) { Bitmap.Dispose(); Bitmap = null; }
        }
    }
}
