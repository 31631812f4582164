using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using BitMiracle.LibTiff.Classic;

namespace XExportExtension
{
    /// <summary>Pixel helpers of the writers: format copies, the gray test, and 1-bit pages made 8-bit gray.</summary>
    internal static class Image
    {
        internal static Bitmap Clone(Bitmap src)
        {
            return Clone(src, src.PixelFormat);
        }

        internal static Bitmap Clone(Bitmap src, PixelFormat format)
        {
            if ((format & PixelFormat.Indexed) != 0)
                return src.Clone(new Rectangle(0, 0, src.Width, src.Height), format);
            Bitmap dst = new Bitmap(src.Width, src.Height, format);
            dst.SetResolution(Dpi(src.HorizontalResolution), Dpi(src.VerticalResolution));
            using (Graphics g = Graphics.FromImage(dst))
                g.DrawImage(src, new Rectangle(0, 0, src.Width, src.Height));
            return dst;
        }

        internal static bool IsGrayscale(Bitmap img)
        {
            if (img.PixelFormat == PixelFormat.Format1bppIndexed) return true;
            if (img.PixelFormat == PixelFormat.Format8bppIndexed)
            {
                foreach (Color c in img.Palette.Entries)
                    if (c.R != c.G || c.G != c.B) return false;
                return true;
            }
            return false;
        }

        internal static Bitmap BinaryToGray(Bitmap img)
        {
            return Gray(img, (r, g, b) => (r + g + b) / 3);
        }

        /// <summary>
        /// Page <paramref name="page"/> of a TIFF whose page is 1-bit, as a 1-bit bitmap with the resolution of
        /// <paramref name="frame"/> (that page as System.Drawing loaded it, with 24 bits under Mono), read by the
        /// TIFF library; null for any other image or page.
        /// </summary>
        internal static Bitmap Bilevel(byte[] buf, int page, Bitmap frame)
        {
            using (Tiff t = Tiff.ClientOpen("page", "r", new MemoryStream(buf), new TiffStream()))
            {
                if (t == null || !t.SetDirectory((short)page) || t.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)[0].ToInt() != 1 || t.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)[0].ToInt() != 1) return null;
                bool minIsWhite = (Photometric)t.GetFieldDefaulted(TiffTag.PHOTOMETRIC)[0].ToInt() == Photometric.MINISWHITE;
                int w = t.GetField(TiffTag.IMAGEWIDTH)[0].ToInt(), h = t.GetField(TiffTag.IMAGELENGTH)[0].ToInt();
                Bitmap dst = new Bitmap(w, h, PixelFormat.Format1bppIndexed);
                dst.SetResolution(Dpi(frame.HorizontalResolution), Dpi(frame.VerticalResolution));
                BitmapData d = dst.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed);
                byte[] line = new byte[Math.Max(t.ScanlineSize(), d.Stride)];
                for (int y = 0; y < h; y++)
                {
                    t.ReadScanline(line, y);
                    if (minIsWhite) for (int i = 0; i < line.Length; i++) line[i] = (byte)~line[i];   // index 0 of the bitmap is black
                    Marshal.Copy(line, 0, d.Scan0 + y * d.Stride, d.Stride);
                }
                dst.UnlockBits(d);
                return dst;
            }
        }

        internal static float Dpi(float dpi)
        {
            return dpi > 0 ? dpi : 96;
        }

        /// <summary>The image with each page that has no resolution (Mono reads 0 dpi, GDI+ on Windows 96) set to 96 dpi; its first page active.</summary>
        internal static Bitmap Dpi(Bitmap bm)
        {
            for (int f = bm.GetFrameCount(FrameDimension.Page); f-- > 0; )
            {
                bm.SelectActiveFrame(FrameDimension.Page, f);
                bm.SetResolution(Dpi(bm.HorizontalResolution), Dpi(bm.VerticalResolution));
            }
            return bm;
        }

        /// <summary>An 8-bit gray copy, each pixel weighted from its red, green and blue.</summary>
        internal static Bitmap Gray(Bitmap src, Func<int, int, int, int> weigh)
        {
            int w = src.Width, h = src.Height;
            byte[] rgb = Pixels32(src);
            Bitmap dst = new Bitmap(w, h, PixelFormat.Format8bppIndexed);
            dst.SetResolution(Dpi(src.HorizontalResolution), Dpi(src.VerticalResolution));
            ColorPalette pal = dst.Palette;
            for (int i = 0; i < 256; i++) pal.Entries[i] = Color.FromArgb(i, i, i);
            dst.Palette = pal;
            BitmapData d = dst.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
            byte[] line = new byte[d.Stride];
            for (int y = 0; y < h; y++)
            {
                for (int x = 0; x < w; x++)
                {
                    int p = (y * w + x) * 4;
                    line[x] = (byte)Math.Min(255, weigh(rgb[p + 2], rgb[p + 1], rgb[p]));
                }
                Marshal.Copy(line, 0, d.Scan0 + y * d.Stride, d.Stride);
            }
            dst.UnlockBits(d);
            return dst;
        }

        /// <summary>The pixels as 32-bit BGRA rows without padding.</summary>
        internal static byte[] Pixels32(Bitmap src)
        {
            int w = src.Width, h = src.Height;
            using (Bitmap argb = new Bitmap(w, h, PixelFormat.Format32bppArgb))
            {
                using (Graphics g = Graphics.FromImage(argb)) g.DrawImage(src, new Rectangle(0, 0, w, h));
                BitmapData d = argb.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
                byte[] buf = new byte[w * h * 4];
                for (int y = 0; y < h; y++) Marshal.Copy(d.Scan0 + y * d.Stride, buf, y * w * 4, w * 4);
                argb.UnlockBits(d);
                return buf;
            }
        }
    }

    /// <summary>8-bit gray by the R-Y weights 0.5, 0.419, 0.081.</summary>
    internal class GrayscaleRMY : IFilter
    {
        public Bitmap Apply(Bitmap img)
        {
            return Image.Gray(img, (r, g, b) => (int)(0.5 * r + 0.419 * g + 0.081 * b));
        }
    }

    /// <summary>1-bit black and white at the threshold of simple image statistics (gray levels weighted by their local gradient).</summary>
    internal class SISThresholdB : IFilter
    {
        public Bitmap Apply(Bitmap img)
        {
            int w = img.Width, h = img.Height;
            byte[] px = Image.Pixels32(img);
            byte[] gray = new byte[w * h];
            for (int i = 0; i < gray.Length; i++) gray[i] = (byte)((px[i * 4] + px[i * 4 + 1] + px[i * 4 + 2]) / 3);
            double weights = 0, total = 0;
            for (int y = 1; y < h - 1; y++)
                for (int x = 1; x < w - 1; x++)
                {
                    int i = y * w + x;
                    int e = Math.Max(Math.Abs(gray[i + 1] - gray[i - 1]), Math.Abs(gray[i + w] - gray[i - w]));
                    weights += e; total += e * gray[i];
                }
            int threshold = weights == 0 ? 128 : (int)(total / weights);
            Bitmap dst = new Bitmap(w, h, PixelFormat.Format1bppIndexed);
            dst.SetResolution(Image.Dpi(img.HorizontalResolution), Image.Dpi(img.VerticalResolution));
            BitmapData d = dst.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed);
            byte[] line = new byte[d.Stride];
            for (int y = 0; y < h; y++)
            {
                Array.Clear(line, 0, line.Length);
                for (int x = 0; x < w; x++)
                    if (gray[y * w + x] > threshold) line[x >> 3] |= (byte)(0x80 >> (x & 7));
                Marshal.Copy(line, 0, d.Scan0 + y * d.Stride, d.Stride);
            }
            dst.UnlockBits(d);
            return dst;
        }
    }

    /// <summary>Turns the page by an angle (degrees, clockwise) on a white ground that holds the whole turned page.</summary>
    internal class Rotate : IFilter
    {
        private readonly float angle;
        private readonly InterpolationMethod method;

        public Rotate(float angle, InterpolationMethod method)
        {
            this.angle = angle % 360;
            this.method = method;
        }

        public Bitmap Apply(Bitmap img)
        {
            double rad = angle * Math.PI / 180;
            double cos = Math.Abs(Math.Cos(rad)), sin = Math.Abs(Math.Sin(rad));
            int w = (int)Math.Round(img.Width * cos + img.Height * sin), h = (int)Math.Round(img.Width * sin + img.Height * cos);
            Bitmap dst = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            dst.SetResolution(Image.Dpi(img.HorizontalResolution), Image.Dpi(img.VerticalResolution));
            using (Graphics g = Graphics.FromImage(dst))
            {
                g.Clear(Color.White);
                g.InterpolationMode = Resize.Mode(method);
                g.TranslateTransform(w / 2f, h / 2f);
                g.RotateTransform(angle);
                g.DrawImage(img, -img.Width / 2f, -img.Height / 2f, img.Width, img.Height);
            }
            return dst;
        }
    }

    /// <summary>Scales the page to a new width and height.</summary>
    internal class Resize : IFilter
    {
        private readonly int width, height;

        public Resize(int width, int height)
        {
            this.width = width;
            this.height = height;
        }

        internal static InterpolationMode Mode(InterpolationMethod m)
        {
            return m == InterpolationMethod.NearestNeighbor ? InterpolationMode.NearestNeighbor
                : m == InterpolationMethod.Bicubic ? InterpolationMode.HighQualityBicubic : InterpolationMode.HighQualityBilinear;
        }

        public Bitmap Apply(Bitmap img)
        {
            Bitmap dst = new Bitmap(width, height, PixelFormat.Format24bppRgb);
            dst.SetResolution(Image.Dpi(img.HorizontalResolution) * width / img.Width, Image.Dpi(img.VerticalResolution) * height / img.Height);
            using (Graphics g = Graphics.FromImage(dst))
            {
                g.InterpolationMode = InterpolationMode.HighQualityBilinear;
                g.DrawImage(img, new Rectangle(0, 0, width, height));
            }
            return dst;
        }
    }
}

namespace Zendelor.AddIn.DGraphics
{
    // The same filters under the add-in library's names, as XImgWriter calls them.
    internal interface IFilter : XExportExtension.IFilter { }
    internal class SISThresholdB : XExportExtension.SISThresholdB, IFilter { }
    internal class GrayscaleRMY : XExportExtension.GrayscaleRMY, IFilter { }
    internal class Resize : XExportExtension.Resize, IFilter { public Resize(int w, int h) : base(w, h) { } }
    internal class Rotate : XExportExtension.Rotate, IFilter
    {
        public Rotate(float angle, XExportExtension.InterpolationMethod method) : base(angle, method) { }
    }
    internal static class Image
    {
        internal static System.Drawing.Bitmap Clone(System.Drawing.Bitmap b) => XExportExtension.Image.Clone(b);
        internal static System.Drawing.Bitmap Clone(System.Drawing.Bitmap b, System.Drawing.Imaging.PixelFormat f) => XExportExtension.Image.Clone(b, f);
        internal static bool IsGrayscale(System.Drawing.Bitmap b) => XExportExtension.Image.IsGrayscale(b);
        internal static System.Drawing.Bitmap BinaryToGray(System.Drawing.Bitmap b) => XExportExtension.Image.BinaryToGray(b);
    }
}
