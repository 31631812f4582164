// Stands in for the OCR/imaging SDK's .NET wrapper IDRSNET: pages (colour and black-and-white image), page sets and the
// binarisers (a fixed threshold, or the mean brightness of the page as threshold for the adaptive one), with System.Drawing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;

namespace IDRSNET
{
    public partial class CPage : IDisposable
    {
        public CPage(CIDRS idrs, CImage image) { Image = image; }
        public CImage Image { get; private set; }
        public CImage BlackAndWhiteImage { get; private set; }
        public void SetBlackAndWhiteImage(CImage image) { BlackAndWhiteImage = image; }
        public void Dispose() { }
    }

    /// <summary>The pages of a document, in order.</summary>
    public partial class IPageSet : List<CPage> { }

    public partial class CBinarize
    {
        public CBinarize(CIDRS idrs) { }

        public void ThresholdBinarization(CImage destination, CImage source, byte smoothing, byte threshold) { destination.Bitmap = Binary.Threshold(source.Bitmap, threshold); }

        public void AdaptiveBinarization(CImage destination, CImage source, byte smoothing) { destination.Bitmap = Binary.Threshold(source.Bitmap, Binary.MeanLuminance(source.Bitmap)); }
    }

    public partial class CAdvancedBinarize
    {
        private int _threshold, _brightness;
        public CAdvancedBinarize(CIDRS idrs) { }
        public void SetBrightness(int value) { _brightness = value; }
        public void SetContrast(int value) { }
        public void SetSmoothingLevel(int value) { }
        /// <summary>0 takes the page's mean brightness.</summary>
        public void SetThreshold(int value) { _threshold = value; }
        public void ThresholdBinarization(CImage destination, CImage source)
        {
            int t = _threshold > 0 ? _threshold : Binary.MeanLuminance(source.Bitmap);
            destination.Bitmap = Binary.Threshold(source.Bitmap, Math.Max(0, Math.Min(255, t + _brightness)));
        }
    }

    internal static class Binary
    {
        private static int Luminance(Color c) { return (c.R * 30 + c.G * 59 + c.B * 11) / 100; }

        public static int MeanLuminance(Bitmap b)
        {
            long sum = 0;
            for (int y = 0; y < b.Height; y++) for (int x = 0; x < b.Width; x++) sum += Luminance(b.GetPixel(x, y));
            return b.Width * b.Height == 0 ? 128 : (int)(sum / (b.Width * b.Height));
        }

        /// <summary>Black where the luminance is below the threshold, else white (a 1-bit bitmap).</summary>
        public static Bitmap Threshold(Bitmap source, int threshold)
        {
            var result = new Bitmap(source.Width, source.Height, PixelFormat.Format1bppIndexed);
            var data = result.LockBits(new Rectangle(0, 0, source.Width, source.Height), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed);
            var row = new byte[data.Stride];
            for (int y = 0; y < source.Height; y++)
            {
                Array.Clear(row, 0, row.Length);
                for (int x = 0; x < source.Width; x++)
                    if (Luminance(source.GetPixel(x, y)) >= threshold) row[x >> 3] |= (byte)(0x80 >> (x & 7));
                System.Runtime.InteropServices.Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, row.Length);
            }
            result.UnlockBits(data);
            return result;
        }
    }
}
