/*
 * Tests the imaging library with xUnit, mostly starting from a 40x20 grey fixture split into a
 * dark left half and a light right half. The fixture is loaded into ImageGrey or Image objects and
 * binarised by Otsu or by a fixed threshold, then cropped and rotated. Other tests write binary
 * TIFF files and read them back, either one page with ImageBin or several pages built directly
 * with LibTiff. The checks read pixel arrays in G_ALIGN_1_L2R format at one byte per pixel, where
 * 0 is black and 255 is white, and also check resolution, size and the detected file format.
 */
using System.IO;
using System.Windows;
using BitMiracle.LibTiff.Classic;
using BRAROZO.X4D.Imaging;
using Xunit;

public class ImagingTests
{
    // 40x20 grey image: left half dark (30), right half light (220).
    private static byte[] Grey()
    {
        var a = new byte[40 * 20];
        // The index is row * 40 + column, so columns 0 to 19 get 30 and columns 20 to 39 get 220
        // on every row.
        for (int y = 0; y < 20; y++) for (int x = 0; x < 40; x++) a[y * 40 + x] = (byte)(x < 20 ? 30 : 220);
        return a;
    }

    [Fact]
    public void Otsu_binarises_dark_half_to_black()
    {
        using (var grey = new ImageGrey())
        {
            // Width 40 and height 20 match the fixture; the 300, 300 pair is what later shows up
            // as XResolution 300 on the binarised result.
            grey.SetPixelArray(PixelArrayFormat.G_ALIGN_1_L2R, Grey(), 40, 20, 300, 300);
            using (ImageBin bin = Binarisation.BinarisationOtsu(grey))
            {
                byte[] back = bin.GetPixelArray(PixelArrayFormat.G_ALIGN_1_L2R);
                // Row 5, column 3 lies in the dark half (30) and must come out black (0). Column
                // 30 lies in the light half (220) and must come out white (255).
                Assert.Equal(0, back[5 * 40 + 3]);
                Assert.Equal(255, back[5 * 40 + 30]);
                Assert.Equal(300, bin.XResolution);
            }
        }
    }

    [Fact]
    public void Binary_tiff_round_trip_keeps_pixels_resolution_and_format()
    {
        string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".tif");
        try
        {
            using (var bin = new ImageBin())
            {
                bin.Create(40, 20);
                bin.OverwriteImageResolution(200, 200);
                // Blackens columns 30 and 31 over all 20 rows of a fresh white image. Row 0 then
                // has black at index 31 and white at index 35, which the read-back checks.
                bin.FillRectBlack(new Int32Rect(30, 0, 2, 20));
                bin.WriteToTiffFile(path, new TiffParams { Compression = CompressionFormat.BinCCITTFax4 });
            }
            // The detector opens the written file, and because CCITT Group 4 compression was
            // requested it must report a binary TIFF.
            using (var detector = new ImageFormatDetector(path)) Assert.Equal(FileFormat.TiffBinary, detector.FileFormat);
            using (var image = new Image())
            {
                image.ReadFromFile(path);
                Assert.Equal(ImageType.ImageBin, image.ImageType);
                Assert.Equal(200, image.XResolution);
                // Reading through the general Image type must still give a binary image type and
                // the 200 dpi that was stored.
                byte[] bits = image.GetPixelArray(PixelArrayFormat.G_ALIGN_1_L2R);
                Assert.Equal(0, bits[31]);
                Assert.Equal(255, bits[35]);
            }
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void Images_reads_page_2_of_a_tiff_of_two_resolutions()
    {
        string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".tif");
        try
        {
            // Writes two pages by hand: 200 dpi gives a width of 200/5 = 40 pixels and 300 dpi
            // gives 60 pixels. Each page is 20 rows high in a single strip.
            using (Tiff t = Tiff.Open(path, "w"))
                foreach (int dpi in new[] { 200, 300 })
                {
                    t.SetField(TiffTag.IMAGEWIDTH, dpi / 5); t.SetField(TiffTag.IMAGELENGTH, 20); t.SetField(TiffTag.BITSPERSAMPLE, 1);
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE); t.SetField(TiffTag.XRESOLUTION, dpi); t.SetField(TiffTag.YRESOLUTION, dpi);
                    t.SetField(TiffTag.ROWSPERSTRIP, 20); t.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
                    // The strip holds whole bytes per row times 20 rows. For 60 pixels that is
                    // (60+7)/8 = 8 bytes, so 160 bytes; for 40 pixels it is 5 bytes, so 100 bytes.
                    // All-zero data under MINISWHITE is a white page.
                    t.WriteEncodedStrip(0, new byte[(dpi / 5 + 7) / 8 * 20], (dpi / 5 + 7) / 8 * 20);
                    t.WriteDirectory();
                }
            // Items[1] is the second directory. Its 300 dpi and width of 60 show that the pages
            // keep their order and that each keeps its own resolution.
            var images = new Images();
            images.ReadFromFile(path);
            Assert.Equal(2, images.Items.Count);
            Assert.Equal(300, images.Items[1].XResolution);
            Assert.Equal(60, images.Items[1].Width);
        }
        finally { File.Delete(path); }
    }

    [Fact]
    public void Threshold_and_CopyRect_and_rotation()
    {
        using (var image = new Image())
        {
            image.SetPixelArray(PixelArrayFormat.G_ALIGN_1_L2R, Grey(), 40, 20, 300, 300);
            // A threshold of 100 lies between the fixture's values of 30 and 220.
            using (ImageBin bin = Binarisation.BinarisationThreshold(image, 100))
            {
                // The rectangle starts at column 10 and is 20 wide, so it covers both halves.
                var part = (ImageBin)bin.CopyRect(new Int32Rect(10, 0, 20, 20));
                Assert.Equal(20, part.Width);
                // A 90-degree turn swaps the sides, so 40x20 becomes 20 wide and 40 high.
                var rotated = (ImageBin)bin.GetRotatedImage(90, new ImageRotationParams());
                Assert.Equal(20, rotated.Width);
                Assert.Equal(40, rotated.Height);
            }
        }
    }

    [Fact]
    public void Binarising_a_binary_image_is_refused()
    {
        using (var image = new Image())
        {
            // The image is created as binary, so Otsu binarisation must throw ImagingException
            // instead of returning a result.
            image.Create(10, 10, ImageType.ImageBin);
            Assert.Throws<ImagingException>(() => Binarisation.BinarisationOtsu(image));
        }
    }
}
