/*
 * Writes TIFF files through TiffClass and reads them back with LibTiff.Net to check page count,
 * compression and pixel colors. It also checks that a failed open and a JPEG quality over 100
 * raise ApplicationException.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using BitMiracle.LibTiff.Classic;
using PdfSharp;
using Xunit;

public class TiffClassTests
{
    /// <summary>
    /// Each 40x30 page is white with a 10x10 square of the given color at the top left, so
    /// raster[0] shows that color.
    /// </summary>
    private static Bitmap Page(Color c)
    {
        var bmp = new Bitmap(40, 30, PixelFormat.Format24bppRgb);
        using (var g = Graphics.FromImage(bmp)) { g.Clear(Color.White); g.FillRectangle(new SolidBrush(c), 0, 0, 10, 10); }
        return bmp;
    }

    private static string Temp() { return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".tif"); }

    [Fact]
    public void SaveThenSaveAddWritesMultiPageTiffAndConvertToLzwCopiesIt()
    {
        string file = Temp(), lzw = Temp();
        using (var tc = new TiffClass())
        {
            tc.Compression = TiffClass.CompressionType.ZIP;
            Assert.True(tc.Save(file, false, Page(Color.Red)));
            Assert.True(tc.SaveAdd(Page(Color.Blue)));
            // flush comes before ConvertToLZW, so both pages are written before the file is read
            // for conversion.
            tc.flush();
            Assert.True(tc.ConvertToLZW(file, lzw));
        }
        using (Tiff t = Tiff.Open(lzw, "r"))
        {
            Assert.Equal(2, t.NumberOfDirectories());
            Assert.Equal(Compression.LZW, (Compression)t.GetField(TiffTag.COMPRESSION)[0].ToInt());
            int[] raster = new int[40 * 30];
            // Directory 1 is the second, blue page: at its first pixel blue is 255 and red is 0.
            t.SetDirectory(1);
            Assert.True(t.ReadRGBAImageOriented(40, 30, raster, Orientation.TOPLEFT));
            Assert.Equal(255, Tiff.GetB(raster[0]));
            Assert.Equal(0, Tiff.GetR(raster[0]));
        }
    }

    [Fact]
    public void BilevelPageDefaultsToGroup4()
    {
        string file = Temp();
        var bw = new Bitmap(40, 30, PixelFormat.Format1bppIndexed);
        var data = bw.LockBits(new Rectangle(0, 0, 40, 30), ImageLockMode.WriteOnly, PixelFormat.Format1bppIndexed);
        byte[] rows = new byte[data.Stride * 30];
        // The first byte of each row is 0 and the rest 0xFF, so pixels 0..7 are black and the rest
        // white. Hence red 0 is expected at column 0 and 255 at column 39.
        for (int i = 0; i < rows.Length; i++) rows[i] = (byte)(i % data.Stride == 0 ? 0x00 : 0xFF);
        System.Runtime.InteropServices.Marshal.Copy(rows, 0, data.Scan0, rows.Length);
        bw.UnlockBits(data);
        using (var tc = new TiffClass())
            Assert.True(tc.Save(file, false, bw));
        using (Tiff t = Tiff.Open(file, "r"))
        {
            Assert.Equal(Compression.CCITTFAX4, (Compression)t.GetField(TiffTag.COMPRESSION)[0].ToInt());
            int[] raster = new int[40 * 30];
            Assert.True(t.ReadRGBAImageOriented(40, 30, raster, Orientation.TOPLEFT));
            Assert.Equal(0, Tiff.GetR(raster[0]));
            Assert.Equal(255, Tiff.GetR(raster[39]));
        }
    }

    [Fact]
    public void OpenFailureRaisesTheLibraryErrorAsException()
    {
        using (var tc = new TiffClass())
            Assert.Throws<ApplicationException>(() => tc.Open(Path.Combine(Temp(), "missing", "x.tif"), false));
    }

    [Fact]
    public void JpegQualityAbove100IsRefusedAndKeepsOldValue()
    {
        var tc = new TiffClass();
        // 75 is the starting value of a new TiffClass, which stays in place after 101 is refused.
        Assert.Throws<ApplicationException>(() => tc.JPEGQuality = 101);
        Assert.Equal(75, tc.JPEGQuality);
    }
}
