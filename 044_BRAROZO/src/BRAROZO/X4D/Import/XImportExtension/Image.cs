/*
 * Image supplies bitmap helpers, and SISThreshold uses them to turn any bitmap that is not 1 bpp
 * into a 1 bpp one. It first gets a grey 8 bpp image, then sums gradient-weighted grey values over
 * the inner pixels to find one global threshold, then sets each output bit against that threshold.
 * The output keeps the source resolution, and any grey copy made along the way is disposed before
 * returning.
 */
using System.Drawing;
using System.Drawing.Imaging;

namespace BRAROZO.X4D.Import.XImportExtension
{
    /// <summary>
    /// Bitmap helpers of the filters: copies in a given pixel format and empty 8 bpp grey or 1 bpp images.
    /// </summary>
    internal static class Image
    {
        /// <summary>
        /// Draws the source into a new bitmap of the requested format. Graphics.FromImage throws
        /// for indexed formats, so this overload needs a target format that is not indexed.
        /// </summary>
        public static Bitmap Clone(Bitmap source, PixelFormat format)
        {
            Bitmap bitmap = new Bitmap(source.Width, source.Height, format);
            bitmap.SetResolution(source.HorizontalResolution, source.VerticalResolution);
            using (Graphics g = Graphics.FromImage(bitmap))
                g.DrawImage(source, 0, 0, source.Width, source.Height);
            return bitmap;
        }

        public static Bitmap Clone(Bitmap source)
        {
            // Indexed sources are cloned directly, which keeps their palette and format, because
            // they cannot be drawn into.
            if ((source.PixelFormat & PixelFormat.Indexed) != 0)
                return (Bitmap)source.Clone();
            return Clone(source, source.PixelFormat);
        }

        public static Bitmap CreateGrayscaleImage(int width, int height)
        {
            Bitmap image = new Bitmap(width, height, PixelFormat.Format8bppIndexed);
            ColorPalette palette = image.Palette;
            // Index i maps to grey (i, i, i), the layout IsGrayscale tests for.
            for (int i = 0; i < 256; i++)
                palette.Entries[i] = Color.FromArgb(i, i, i);
            image.Palette = palette;
            return image;
        }

        /// <summary>
        /// True for an 8 bpp image whose palette gives each index its own grey level, so its indices are its grey values.
        /// </summary>
        public static bool IsGrayscale(Bitmap image)
        {
            if (image.PixelFormat != PixelFormat.Format8bppIndexed)
                return false;
            Color[] entries = image.Palette.Entries;
            for (int i = 0; i < entries.Length; i++)
                if (entries[i].R != i || entries[i].G != i || entries[i].B != i)
                    return false;
            return true;
        }

        /// <summary>
        /// Index 0 is black and index 1 is white, so a set bit is a white pixel.
        /// </summary>
        public static Bitmap CreateBinaryImage(int width, int height)
        {
            Bitmap image = new Bitmap(width, height, PixelFormat.Format1bppIndexed);
            ColorPalette palette = image.Palette;
            palette.Entries[0] = Color.Black;
            palette.Entries[1] = Color.White;
            image.Palette = palette;
            return image;
        }
    }

    /// <summary>
    /// Threshold by simple image statistics: the mean grey value weighted by the local gradient,
    /// brighter pixels become white in a 1 bpp image.
    /// </summary>
    internal class SISThreshold : IFilter
    {
        public unsafe Bitmap Apply(Bitmap srcImg)
        {
            // Returns a copy, so the caller can dispose the result without affecting the input.
            if (srcImg.PixelFormat == PixelFormat.Format1bppIndexed) return (Bitmap)srcImg.Clone();
            float hr = srcImg.HorizontalResolution, vr = srcImg.VerticalResolution;
            bool converted = !Image.IsGrayscale(srcImg);
            if (converted) srcImg = new GrayscaleRMY().Apply(srcImg);
            int width = srcImg.Width, height = srcImg.Height;
            BitmapData src = srcImg.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadOnly, PixelFormat.Format8bppIndexed);
            double weightTotal = 0, total = 0;
            // Border rows and columns are skipped because each pixel reads its left, right, upper
            // and lower neighbours.
            for (int y = 1; y < height - 1; y++)
            {
                byte* row = (byte*)src.Scan0.ToPointer() + y * src.Stride;
                for (int x = 1; x < width - 1; x++)
                {
                    int ex = System.Math.Abs(row[x + 1] - row[x - 1]);
                    int ey = System.Math.Abs(row[x + src.Stride] - row[x - src.Stride]);
                    // The weight is the larger of the horizontal and vertical differences, so flat
                    // areas add little and edges dominate the mean.
                    int weight = System.Math.Max(ex, ey);
                    weightTotal += weight;
                    total += weight * row[x];
                }
            }
            // For example, weight 10 at grey 200 and weight 30 at grey 40 give 3200 / 40 = 80. A
            // flat image, or one under 3 pixels in either direction, has no weight and falls back
            // to 128.
            int threshold = weightTotal == 0 ? 128 : (int)(total / weightTotal);
            Bitmap dstImg = Image.CreateBinaryImage(width, height);
            dstImg.SetResolution(hr, vr);
            BitmapData dst = dstImg.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.ReadWrite, PixelFormat.Format1bppIndexed);
            for (int y = 0; y < height; y++)
            {
                byte* s = (byte*)src.Scan0.ToPointer() + y * src.Stride;
                byte* d = (byte*)dst.Scan0.ToPointer() + y * dst.Stride;
                // Pixel x sits in byte x >> 3 under mask 0x80 >> (x & 7); for example, x = 10 uses
                // byte 1 with mask 0x20. Bits are cleared as well as set, so the new bitmap's
                // starting content does not matter.
                for (int x = 0; x < width; x++)
                    if (s[x] > threshold) d[x >> 3] |= (byte)(0x80 >> (x & 7));
                    else d[x >> 3] &= (byte)~(0x80 >> (x & 7));
            }
            dstImg.UnlockBits(dst);
            srcImg.UnlockBits(src);
            // Only the grey copy made here is disposed; the caller's bitmap is left alone.
            if (converted) srcImg.Dispose();
            return dstImg;
        }
    }
}
