/*
 * Tests the imaging helpers in IO, Convert (used as ImgConvert) and Editing on small bitmaps built
 * here. Page sets 300 dpi. Halves paints a red and blue 24-bit page. Gray8 fills an 8-bit page
 * with one palette index. Bits1 repeats one row of 1-bit bytes. The tests cover encoding,
 * conversion to 1 bit and back out of it, rotation, cropping and cutting regions, 1-bit inserts at
 * awkward offsets, rotated rectangles, raw row bytes, overlays, scaling and empty pages.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Zendelor.Imaging;
using Xunit;
using ImgConvert = Zendelor.Imaging.Convert;

public class ImagingTests
{
    // A page as a scanner gives it: a resolution set (a new Bitmap under Mono has 0 dpi).
    static Bitmap Page(int w, int h, PixelFormat format)
    {
        var bmp = new Bitmap(w, h, format);
        bmp.SetResolution(300, 300);
        return bmp;
    }

    // Left half red, right half blue, 24bpp.
    static Bitmap Halves(int w, int h)
    {
        var bmp = Page(w, h, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(bmp))
        {
            g.FillRectangle(Brushes.Red, 0, 0, w / 2, h);
            // w − w / 2 covers odd widths: for w 9, red takes 4 columns and blue 5.
            g.FillRectangle(Brushes.Blue, w / 2, 0, w - w / 2, h);
        }
        return bmp;
    }

    static Bitmap Gray8(int w, int h, byte index)
    {
        var bmp = Page(w, h, PixelFormat.Format8bppIndexed);
        var data = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, bmp.PixelFormat);
        // The buffer is Stride × h bytes, so the row padding gets the index too; a 9-wide row is
        // 12 bytes.
        var row = new byte[data.Stride * h];
        for (int i = 0; i < row.Length; i++) row[i] = index;
        System.Runtime.InteropServices.Marshal.Copy(row, 0, data.Scan0, row.Length);
        bmp.UnlockBits(data);
        return bmp;
    }

    static void AssertColor(Color expected, Color actual)
    {
        Assert.Equal(expected.ToArgb(), actual.ToArgb());
    }

    [Fact]
    public void EncodesAndLoadsBitmapInAFileFormat()
    {
        var bmp = Halves(8, 4);
        byte[] png = IO.BitmapToByteArray(bmp, ImageFormat.Png);
        // A PNG file starts with the bytes 0x89 'P' 'N' 'G'.
        Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, new[] { png[0], png[1], png[2], png[3] });

        // The result is decoded from the encoded data, so RawFormat reads Png, and the lossless
        // format keeps the pure colours.
        Bitmap loaded = ImgConvert.BitmapToImageFormat(bmp, ImageFormat.Png);
        Assert.Equal(ImageFormat.Png, loaded.RawFormat);
        AssertColor(Color.Red, loaded.GetPixel(1, 1));
        AssertColor(Color.Blue, loaded.GetPixel(6, 1));
    }

    [Fact]
    public void ConvertsColourTo1BitByBrightestChannel()
    {
        var bmp = Page(16, 2, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(bmp))
        {
            g.Clear(Color.FromArgb(100, 100, 100));
            g.FillRectangle(Brushes.Yellow, 0, 0, 8, 2);
        }
        Bitmap bw = ImgConvert.BitmapTo1BitBitmap(bmp);
        Assert.Equal(PixelFormat.Format1bppIndexed, bw.PixelFormat);
        // Yellow's brightest channel is 255, so it turns white, while the grey of 100 turns black.
        AssertColor(Color.White, bw.GetPixel(3, 1));
        AssertColor(Color.Black, bw.GetPixel(12, 1));
        // A bitmap that is already 1-bit comes back as the very same object.
        Assert.Same(bw, ImgConvert.BitmapTo1BitBitmap(bw));
    }

    [Fact]
    public void Gray8UsesLowerThresholdThanColour()
    {
        // Index 100 is white from 8bpp (cut-off 70) but grey 100 is black from 24bpp (cut-off 128).
        AssertColor(Color.White, ImgConvert.BitmapTo1BitBitmap(Gray8(9, 1, 100)).GetPixel(0, 0));
        var rgb = Page(9, 1, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(rgb)) g.Clear(Color.FromArgb(100, 100, 100));
        AssertColor(Color.Black, ImgConvert.BitmapTo1BitBitmap(rgb).GetPixel(0, 0));
    }

    [Fact]
    public void Expands1BitTo8BitGreyAnd32Bit()
    {
        // 13 pixels: a whole byte and 5 bits of the next; pixel 0 and pixel 9 white.
        var bw = Page(13, 1, PixelFormat.Format1bppIndexed);
        var data = bw.LockBits(new Rectangle(0, 0, 13, 1), ImageLockMode.WriteOnly, bw.PixelFormat);
        // A 13-pixel 1-bit row is 4 bytes long. 0x80 sets pixel 0 and 0x40 in the second byte sets
        // pixel 9.
        System.Runtime.InteropServices.Marshal.Copy(new byte[] { 0x80, 0x40, 0, 0 }, 0, data.Scan0, 4);
        bw.UnlockBits(data);

        Bitmap grey = ImgConvert.BitmapTo8BitBitmap(bw);
        var gd = grey.LockBits(new Rectangle(0, 0, 13, 1), ImageLockMode.ReadOnly, grey.PixelFormat);
        var bytes = new byte[13];
        // Only the 13 pixel bytes are read, leaving out the row padding.
        System.Runtime.InteropServices.Marshal.Copy(gd.Scan0, bytes, 0, 13);
        grey.UnlockBits(gd);
        // Each set bit becomes 255 and each clear bit 0.
        Assert.Equal(new byte[] { 255, 0, 0, 0, 0, 0, 0, 0, 0, 255, 0, 0, 0 }, bytes);

        Bitmap argb = ImgConvert.BitmapTo32BitBitmap(bw);
        AssertColor(Color.White, argb.GetPixel(9, 0));
        AssertColor(Color.Black, argb.GetPixel(10, 0));
    }

    [Fact]
    public void RotatesQuarterTurnOntoWhiteCanvas()
    {
        Bitmap turned = Editing.RotateImage(Halves(40, 20), 90);
        // The 40 × 20 page turns to about 20 × 40, allowing one pixel of rounding.
        Assert.InRange(turned.Width, 20, 21);
        Assert.InRange(turned.Height, 40, 41);
        // The left (red) half turns to the top, the right (blue) half to the bottom.
        AssertColor(Color.Red, turned.GetPixel(10, 8));
        AssertColor(Color.Blue, turned.GetPixel(10, 32));
    }

    [Fact]
    public void CropsEqualMarginsFromEachSide()
    {
        var bmp = new Bitmap(10, 10);
        bmp.SetPixel(2, 3, Color.Red);
        Bitmap cropped = Editing.Crop(bmp, 2, 3);
        // Cutting 2 from the left and right and 3 from the top and bottom of 10 × 10 leaves 6 × 4,
        // and source pixel (2, 3) becomes (0, 0).
        Assert.Equal(new Size(6, 4), cropped.Size);
        AssertColor(Color.Red, cropped.GetPixel(0, 0));
    }

    [Fact]
    public void CutsRegionByRowCopyAndClipsToSource()
    {
        Bitmap part = (Bitmap)Editing.BitmapFromBitmap(Halves(10, 6), new Rectangle(3, 2, 20, 2));
        // The 20-wide request from x 3 is clipped to the 10-wide source, leaving 7 columns.
        Assert.Equal(new Size(7, 2), part.Size);
        AssertColor(Color.Red, part.GetPixel(1, 0));
        // Part column 1 is source column 4, the last red one, and part column 2 is source column
        // 5, the first blue one.
        AssertColor(Color.Blue, part.GetPixel(2, 1));
    }

    [Fact]
    public void Cuts4BitRegionFromItsOffset()
    {
        var bmp = Page(8, 1, PixelFormat.Format4bppIndexed);
        var data = bmp.LockBits(new Rectangle(0, 0, 8, 1), ImageLockMode.WriteOnly, bmp.PixelFormat);
        System.Runtime.InteropServices.Marshal.Copy(new byte[] { 0x01, 0x23, 0x45, 0x67 }, 0, data.Scan0, 4);
        bmp.UnlockBits(data);
        var pal = bmp.Palette; pal.Entries[3] = Color.FromArgb(1, 2, 3); bmp.Palette = pal;
        Bitmap part = (Bitmap)Editing.BitmapFromBitmap(bmp, new Rectangle(3, 0, 4, 1));
        AssertColor(Color.FromArgb(1, 2, 3), part.GetPixel(0, 0));
        // Starting at pixel 3 means starting at a low nibble, so part pixels 0 and 3 must hold
        // palette indexes 3 and 6.
        AssertColor(bmp.Palette.Entries[6], part.GetPixel(3, 0));
    }

    // 1bpp, each row the same bytes.
    static Bitmap Bits1(int w, int h, params byte[] row)
    {
        var bmp = Page(w, h, PixelFormat.Format1bppIndexed);
        var data = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, bmp.PixelFormat);
        for (int y = 0; y < h; y++)
            System.Runtime.InteropServices.Marshal.Copy(row, 0, data.Scan0 + y * data.Stride, row.Length);
        bmp.UnlockBits(data);
        return bmp;
    }

    [Fact]
    public void InsertLeftOfThePagePlacesTheInsertsVisiblePart()
    {
        Bitmap page = Bits1(16, 4, 0x00, 0x00);
        // Left 8 columns black, right 8 white; only the white half lies on the page.
        Editing.InsertBitmap(page, new Point(-8, 0), Bits1(16, 4, 0x00, 0xFF));
        AssertColor(Color.White, page.GetPixel(0, 0));
        AssertColor(Color.White, page.GetPixel(7, 3));
        // Page columns 0 to 7 take the insert's white right half, and column 8 onward stays black.
        AssertColor(Color.Black, page.GetPixel(8, 0));
    }

    [Fact]
    public void NarrowInsertAcrossAByteBoundaryKeepsItsRightPart()
    {
        Bitmap page = Bits1(16, 1, 0x00, 0x00);
        Editing.InsertBitmap(page, new Point(4, 0), Bits1(8, 1, 0xFF));
        // The white insert at x 4 covers columns 4 to 11, so column 10 is inside it and column 12
        // just past it.
        AssertColor(Color.White, page.GetPixel(10, 0));
        AssertColor(Color.Black, page.GetPixel(12, 0));
    }

    [Fact]
    public void InsertEndingOnAByteBoundaryLeavesTheNextByte()
    {
        Bitmap page = Bits1(64, 2, 0, 0, 0, 0, 0, 0, 0, 0);
        Editing.InsertBitmap(page, new Point(8, 0), Bits1(32, 2, 0xFF, 0, 0, 0));
        // The first insert byte whitens page columns 8 to 15. Column 40 is the first one past the
        // 32-wide insert and stays black.
        AssertColor(Color.Black, page.GetPixel(40, 0));
    }

    [Fact]
    public void InsertOffThePageChangesNothing()
    {
        Bitmap page = Bits1(16, 4, 0x00, 0x00);
        // x 20 is beyond the 16-wide page; the call must leave the page as it was and not throw.
        Editing.InsertBitmap(page, new Point(20, 0), Bits1(8, 4, 0xFF));
        AssertColor(Color.Black, page.GetPixel(15, 0));
    }

    [Fact]
    public void RotatedRectTurnsAboutItsOwnCentre()
    {
        // (10, 20, 40, 20) has its centre at (30, 30); turned 90° it is 20 wide and 40 high around
        // that centre, at x 20 and y 10.
        Assert.Equal(new Rectangle(20, 10, 20, 40), Editing.CalculateRotatedRect(new Rectangle(10, 20, 40, 20), 90));
        Assert.Equal(new Rectangle(20, 10, 20, 40), Rectangle.Round(Editing.RotateRectangle(new RectangleF(10, 20, 40, 20), 90)));
    }

    [Fact]
    public void RawBytesHoldEveryRow()
    {
        Bitmap bmp = Halves(10, 6);
        byte[] raw = IO.BitmapToByteArray(bmp);
        // Ten 24-bit pixels take 30 bytes, padded to 32, and there are 6 rows: 32 × 6 = 192 bytes.
        Assert.Equal(32 * 6, raw.Length);
        // Row 5, last pixel: blue (B, G, R).
        Assert.Equal(new byte[] { 255, 0, 0 }, new[] { raw[5 * 32 + 27], raw[5 * 32 + 28], raw[5 * 32 + 29] });
    }

    [Fact]
    public void OverlaysWithCornerColourTransparent()
    {
        var dest = new Bitmap(10, 10);
        using (var g = Graphics.FromImage(dest)) g.Clear(Color.White);
        var over = new Bitmap(4, 4);
        using (var g = Graphics.FromImage(over)) g.Clear(Color.Lime);
        over.SetPixel(0, 0, Color.Magenta);

        // The overlay's top-left colour, magenta, is made transparent; the overlay covers page
        // pixels 3 to 6 in each direction.
        Bitmap result = Editing.OverlayBitmap(dest, over, new Point(3, 3));
        AssertColor(Color.White, result.GetPixel(3, 3));
        AssertColor(Color.Lime, result.GetPixel(5, 5));
        // (3, 3) shows the white page through the magenta corner, (5, 5) is lime, and (8, 8) lies
        // outside the overlay.
        AssertColor(Color.White, result.GetPixel(8, 8));
    }

    [Fact]
    public void ScalesByZoomFactor()
    {
        Image scaled = Editing.ScaleBitmap(Halves(10, 4), 2.5f);
        // 10 × 4 scaled by 2.5 gives 25 × 10.
        Assert.Equal(new Size(25, 10), scaled.Size);
    }

    [Fact]
    public void EmptyBitmapIsWhiteAt300Dpi()
    {
        Bitmap empty = Editing.EmptyBitmap(new Size(5, 3), PixelFormat.Format24bppRgb);
        Assert.Equal(300f, empty.HorizontalResolution);
        // The new page is filled white and carries 300 dpi.
        AssertColor(Color.White, empty.GetPixel(4, 2));
    }
}
