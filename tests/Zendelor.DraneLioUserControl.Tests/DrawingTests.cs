/*
 * Tests the DGraphics drawing and the bitmap helpers in Tools. A rectangle list is drawn at a
 * zoom, over a visible page area and with a scroll offset. A rectangle is rotated about its
 * centre. A 4-bit region is cut from an odd pixel offset. 1-bit bitmaps are inserted at positions
 * that do not start, or that end, on a byte boundary, or that lie partly left of the target.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using Zendelor.DraneLioUserControl.DGraphics;
using Xunit;

public class DrawingTests
{
    [Fact]
    public void DrawsRectangleInsideTheScrolledPageArea()
    {
        var list = new DRectangleList("boxes");
        list.BoundingBoxSettings.PenColor = Color.Black;
        // Taken as x, y, width and height, the box covers page x 60..70 and y 10..20.
        list.Add(new DRectangle(60, 10, 10, 10));
        var shot = new Bitmap(100, 100);
        using (var g = Graphics.FromImage(shot))
        {
            g.Clear(Color.White);
            // Zoom 2, scrolled so that page x 50..100 is shown from the left edge.
            list.Draw(g, 2f, new RectangleF(50, 0, 50, 50), new PointF(-100, 0));
        }

        // At zoom 2 with offset −100, page x 60 lands at screen x 60 × 2 − 100 = 20, and page y
        // 10..20 at 20..40. So (20, 30) is on the box's left edge.
        Assert.Equal(Color.Black.ToArgb(), shot.GetPixel(20, 30).ToArgb());
    }

    [Fact]
    public void RotatedRectangleStartsAtItsTopmostCorner()
    {
        // A 20×10 rectangle turned about its centre (10, 5) becomes 10×20 around the same centre:
        // top 5 − 10 = −5, height 20.
        RectangleF r = Tools.RotateRectangle(new RectangleF(0, 0, 20, 10), 90);

        Assert.Equal(-5f, r.Top, 3);
        Assert.Equal(20f, r.Height, 3);
    }

    [Fact]
    public void Cuts4BitRegionFromItsOffset()
    {
        var src = new Bitmap(8, 1, PixelFormat.Format4bppIndexed);
        src.SetResolution(300, 300);
        BitmapData d = src.LockBits(new Rectangle(0, 0, 8, 1), ImageLockMode.WriteOnly, src.PixelFormat);
        // Two pixels per byte, high nibble first: the bytes give pixels 0 to 7 the palette indexes
        // 0 to 7.
        Marshal.Copy(new byte[] { 0x01, 0x23, 0x45, 0x67 }, 0, d.Scan0, 4);
        src.UnlockBits(d);
        // Palette entry 3 gets a colour of its own, so the cut's first pixel can be matched to it.
        var pal = src.Palette; pal.Entries[3] = Color.FromArgb(1, 2, 3); src.Palette = pal;

        var part = (Bitmap)Tools.BitmapFromBitmap(src, new Rectangle(3, 0, 4, 1));

        // The region starts at pixel 3, the low nibble of byte 1. The cut must therefore realign
        // the nibbles: part pixel 0 is index 3 and part pixel 3 is index 6.
        Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb(), part.GetPixel(0, 0).ToArgb());
        Assert.Equal(src.Palette.Entries[6].ToArgb(), part.GetPixel(3, 0).ToArgb());
    }

    [Fact]
    public void InsertEndingOnAByteBoundaryLeavesTheNextByte()
    {
        var target = new Bitmap(64, 2, PixelFormat.Format1bppIndexed);
        var insert = new Bitmap(32, 2, PixelFormat.Format1bppIndexed);
        BitmapData d = insert.LockBits(new Rectangle(0, 0, 32, 2), ImageLockMode.WriteOnly, insert.PixelFormat);
        // Rows are padded to Stride, so the second row starts Stride bytes after Scan0.
        Marshal.WriteByte(d.Scan0, d.Stride, 0xFF);   // second row's first byte
        insert.UnlockBits(d);

        Tools.InsertBitmap(target, new Point(8, 0), insert);

        d = target.LockBits(new Rectangle(0, 0, 64, 1), ImageLockMode.ReadOnly, target.PixelFormat);
        // The 32-wide insert at x 8 covers bytes 1 to 4 of the 8-byte row, so byte 5 lies just
        // past it and has to stay 0.
        byte after = Marshal.ReadByte(d.Scan0, 5);
        target.UnlockBits(d);
        Assert.Equal(0, after);
    }

    [Fact]
    public void InsertsNarrowBinaryBitmapAcrossAByteBoundary()
    {
        var target = new Bitmap(16, 1, PixelFormat.Format1bppIndexed);
        var insert = new Bitmap(8, 1, PixelFormat.Format1bppIndexed);
        BitmapData d = insert.LockBits(new Rectangle(0, 0, 8, 1), ImageLockMode.WriteOnly, insert.PixelFormat);
        Marshal.WriteByte(d.Scan0, 0xFF);
        insert.UnlockBits(d);

        Tools.InsertBitmap(target, new Point(4, 0), insert);

        d = target.LockBits(new Rectangle(0, 0, 16, 1), ImageLockMode.ReadOnly, target.PixelFormat);
        byte[] row = { Marshal.ReadByte(d.Scan0, 0), Marshal.ReadByte(d.Scan0, 1) };
        target.UnlockBits(d);
        // Eight set bits at x 4 cover columns 4 to 11, leftmost pixel in the high bit: 0x0F in
        // byte 0 and 0xF0 in byte 1.
        Assert.Equal(new byte[] { 0x0F, 0xF0 }, row);
    }

    [Fact]
    public void InsertLeftOfTheTargetPlacesTheInsertsVisiblePart()
    {
        var target = new Bitmap(16, 1, PixelFormat.Format1bppIndexed);
        var insert = new Bitmap(16, 1, PixelFormat.Format1bppIndexed);
        insert.SetResolution(300, 300);   // a scanned page's; a new Bitmap under Mono has 0 dpi
        BitmapData d = insert.LockBits(new Rectangle(0, 0, 16, 1), ImageLockMode.WriteOnly, insert.PixelFormat);
        Marshal.WriteByte(d.Scan0, 1, 0xFF);   // right half set
        insert.UnlockBits(d);

        // At x −8 the insert's left half falls off the target and its set right half lands on
        // columns 0 to 7.
        Tools.InsertBitmap(target, new Point(-8, 0), insert);

        d = target.LockBits(new Rectangle(0, 0, 16, 1), ImageLockMode.ReadOnly, target.PixelFormat);
        byte[] row = { Marshal.ReadByte(d.Scan0, 0), Marshal.ReadByte(d.Scan0, 1) };
        target.UnlockBits(d);
        // Only the visible half is placed: byte 0 is all set and byte 1 stays clear.
        Assert.Equal(new byte[] { 0xFF, 0x00 }, row);
    }
}
