/*
 * Exercises the DraneLio bitmap helpers on small synthetic 300 dpi bitmaps. Covered are conversion
 * to 8-bit gray and 1-bit bitonal, counting pixels at or below a threshold with and without a
 * mask, building a bitmap from a byte array, rescaling and histograms. Most expected counts follow
 * from the 16x4 half-black image: 32 dark pixels out of 64.
 */
using System.Drawing;
using System.Drawing.Imaging;
using ObdaRia;
using Xunit;

public class DraneLioTests
{
    // Made bitmaps carry a resolution as scans do (libgdiplus leaves new bitmaps at 0 dpi).
    static Bitmap Make(int w, int h, PixelFormat f)
    {
        var bmp = new Bitmap(w, h, f);
        bmp.SetResolution(300, 300);
        return bmp;
    }

    // A 16x4 24 bit bitmap: left half black, right half white.
    static Bitmap HalfBlack()
    {
        var bmp = Make(16, 4, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(bmp))
        {
            g.Clear(Color.White);
            g.FillRectangle(Brushes.Black, 0, 0, 8, 4);
        }
        return bmp;
    }

    [Fact]
    public void GrayConversionTakesChannelMaximum()
    {
        var bmp = Make(2, 1, PixelFormat.Format24bppRgb);
        bmp.SetPixel(0, 0, Color.FromArgb(10, 200, 30));
        bmp.SetPixel(1, 0, Color.FromArgb(0, 0, 0));
        var gray = DraneLio.BitmapTo8BitGrayBitmap(bmp);
        Assert.Equal(PixelFormat.Format8bppIndexed, gray.PixelFormat);
        var hist = DraneLio.Get8BitHistogram(gray);
        // Pixel (10,200,30) lands in bucket 200, its largest channel, not an average of the
        // channels. The black pixel lands in bucket 0.
        Assert.Equal(1, hist[200]);
        Assert.Equal(1, hist[0]);
    }

    [Fact]
    public void BitonalConversionKeepsDarkPixelsClear()
    {
        var bw = DraneLio.BitmapTo1BitBitmap(HalfBlack());
        Assert.Equal(PixelFormat.Format1bppIndexed, bw.PixelFormat);
        // At threshold 0 only black pixels count, so the 8x4 black half must still give 32 after
        // conversion.
        Assert.Equal(32, DraneLio.CountThresholdedPixel(bw, 0));
    }

    [Fact]
    public void CountsPixelsAtOrBelowThreshold()
    {
        Assert.Equal(32, DraneLio.CountThresholdedPixel(HalfBlack(), 100));
        // At 255 every pixel counts: 16 x 4 = 64.
        Assert.Equal(64, DraneLio.CountThresholdedPixel(HalfBlack(), 255));
    }

    [Fact]
    public void MaskedCountOnlySeesMaskedArea()
    {
        var mask = Make(16, 4, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(mask))
        {
            g.Clear(Color.Black);
            g.FillRectangle(Brushes.White, 4, 0, 8, 4); // columns 4..11: half dark, half bright
        }
        // Columns 4..7 are the dark part of the masked area: 4 columns x 4 rows = 16 pixels at or
        // below 100.
        Assert.Equal(16, DraneLio.CountMaskedThresholdedPixel(HalfBlack(), mask, 100));
    }

    [Fact]
    public void MaskArrayOneBecomesBlack()
    {
        var muster = Make(4, 2, PixelFormat.Format8bppIndexed);
        var data = new byte[64];
        // Two bytes set to 1 with the rest 0 must give exactly two black pixels, counted at
        // threshold 0.
        data[0] = 1; data[1] = 1;
        var bmp = DraneLio.CreateBitmapFromArray(muster, data);
        Assert.Equal(2, DraneLio.CountThresholdedPixel(bmp, 0));
    }

    [Fact]
    public void MaskArrayIsFreedWithItsBitmap()
    {
        var muster = Make(2000, 1000, PixelFormat.Format8bppIndexed);
        var data = new byte[2000 * 1000];
        // GetTotalMemory(true) collects first. Ten kept 2,000,000-byte masks would add about 20
        // MB, so a rise under 10,000,000 bytes shows each is freed by Dispose.
        long before = System.GC.GetTotalMemory(true);
        for (int i = 0; i < 10; i++) DraneLio.CreateBitmapFromArray(muster, data).Dispose();
        Assert.True(System.GC.GetTotalMemory(true) - before < 10000000);
    }

    [Fact]
    public void RescalePadsWithWhite()
    {
        var big = DraneLio.RescaleBitmap(HalfBlack(), 32, 8);
        Assert.Equal(new Size(32, 8), big.Size);
        // The 16x4 image is not stretched: its 32 dark pixels stay 32 and the added area of 32x8
        // is white.
        Assert.Equal(32, DraneLio.CountThresholdedPixel(big, 100));
    }

    [Fact]
    public void CumulatedHistogramEndsAtPixelCount()
    {
        var cum = DraneLio.Get8BitCumulatedHistogram(HalfBlack());
        // Cumulated bucket i holds the pixels with value at most i. That is the 32 black pixels
        // from bucket 0 through 254, and all 64 once white is added at 255.
        Assert.Equal(32, cum[0]);
        Assert.Equal(32, cum[254]);
        Assert.Equal(64, cum[255]);
    }

    [Fact]
    public void EightBitInputThresholdsAtSeventy()
    {
        var bmp = Make(2, 1, PixelFormat.Format24bppRgb);
        bmp.SetPixel(0, 0, Color.FromArgb(80, 80, 80));   // above 70, below 128
        bmp.SetPixel(1, 0, Color.FromArgb(60, 60, 60));
        var fromGray = DraneLio.BitmapTo1BitBitmap(DraneLio.BitmapTo8BitGrayBitmap(bmp));
        var fromColor = DraneLio.BitmapTo1BitBitmap(bmp);
        // Through 8-bit gray the 80-valued pixel turns white and only the 60 one counts. Straight
        // from color both count, so there the cut lies above 80.
        Assert.Equal(1, DraneLio.CountThresholdedPixel(fromGray, 0));
        Assert.Equal(2, DraneLio.CountThresholdedPixel(fromColor, 0));
    }

    [Fact]
    public void BitonalCountIgnoresRowPadding()
    {
        // A 13-pixel row needs two bytes with three spare bits. The one black pixel in the last
        // column must count as 1, with the spare bits not counted.
        var bmp = Make(13, 3, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(bmp)) g.Clear(Color.White);
        bmp.SetPixel(12, 2, Color.Black);
        Assert.Equal(1, DraneLio.CountThresholdedPixel(DraneLio.BitmapTo1BitBitmap(bmp), 0));
    }

    [Fact]
    public void GrayFromBitonalKeepsNextRowWhenWidthIsNoMultipleOfEight()
    {
        var bw = Make(9, 2, PixelFormat.Format1bppIndexed);                 // row 0 white, row 1 black
        var data = bw.LockBits(new Rectangle(0, 0, 9, 2), ImageLockMode.WriteOnly, bw.PixelFormat);
        var rows = new byte[data.Stride * 2];
        // Only the first stride of bytes is set to 0xFF, which makes row 0 white; row 1 stays 0,
        // black. Nine dark pixels means row 1 is read from its own stride, not shifted by the
        // 9-pixel width.
        for (int i = 0; i < data.Stride; i++) rows[i] = 0xFF;
        System.Runtime.InteropServices.Marshal.Copy(rows, 0, data.Scan0, rows.Length);
        bw.UnlockBits(data);
        Assert.Equal(9, DraneLio.CountThresholdedPixel(DraneLio.BitmapTo8BitGrayBitmap(bw), 100));
    }

    [Fact]
    public void BitonalImageGetsBitonalMask()
    {
        var mask = Make(16, 4, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(mask))
        {
            g.Clear(Color.Black);
            g.FillRectangle(Brushes.White, 0, 0, 8, 2); // top half of the dark area
        }
        var bw = DraneLio.BitmapTo1BitBitmap(HalfBlack());
        // The mask's white 8x2 area covers dark pixels only, 8 x 2 = 16, counted at 0. This shows
        // the mask also applies to a bitonal image.
        Assert.Equal(16, DraneLio.CountMaskedThresholdedPixel(bw, mask, 0));
    }
}
