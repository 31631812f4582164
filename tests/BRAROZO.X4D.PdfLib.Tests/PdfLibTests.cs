/*
 * Exercises ConvertToPs, which counts pages and extracts text into DOCText, and ConvToPdf, which
 * prints pages to TIFF files with the converter found in ConverterPath. The input PDFs are
 * generated with PdfPig's PdfDocumentBuilder. Each test instance gets its own GUID-named temp
 * folder, created in the constructor and deleted recursively in Dispose.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using BRAROZO.X4D.DOCTEXT;
using BRAROZO.X4D.PdfLib;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;
using Xunit;

public class PdfLibTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), "pdflib" + Guid.NewGuid().ToString("N"));

    public PdfLibTests() { Directory.CreateDirectory(dir); }
    public void Dispose() { Directory.Delete(dir, true); }

    // Page 1 (A4): "Hello world" at (72, 720); page 2: blank, width x height points.
    private string MakePdf(double width = 595, double height = 842)
    {
        var builder = new PdfDocumentBuilder();
        var font = builder.AddStandard14Font(Standard14Font.Helvetica);
        builder.AddPage(PageSize.A4).AddText("Hello world", 12, new PdfPoint(72, 720), font);
        // Width and height are in points, and the defaults 595 x 842 match A4.
        builder.AddPage(width, height);
        string file = Path.Combine(dir, "in.pdf");
        File.WriteAllBytes(file, builder.Build());
        return file;
    }

    /// <summary>
    /// The converter is expected in the test output folder; a folder without it makes the
    /// ConverterPath setter throw.
    /// </summary>
    private static string ConverterFolder { get { return AppDomain.CurrentDomain.BaseDirectory; } }

    [Fact]
    public void PageCount_CountsPages_AndMinusOneForMissingFile()
    {
        var conv = new ConvertToPs();
        Assert.Equal(2, conv.PageCount(MakePdf()));
        // A nonexistent file gives -1 instead of an exception.
        Assert.Equal(-1, conv.PageCount(Path.Combine(dir, "none.pdf")));
    }

    [Fact]
    public void PDF2Text_FillsDocTextWithPositionedWords()
    {
        var text = new DOCText();
        // Zero means success, while a file that is not a PDF gives 1.
        Assert.Equal(0, new ConvertToPs().PDF2Text(MakePdf(), text));

        Assert.Equal(new[] { 1, 2 }, text.Pages.Select(p => p.Pageno).ToArray());
        // The blank page still gets an entry, numbered 2, with no lines.
        Assert.Empty(text.Pages[1].Lines);
        TextWord hello = text.Pages[0].Lines.Single().Words[0];
        Assert.Equal(new[] { "Hello", "world" }, text.Pages[0].Lines[0].Words.Select(w => w.Value).ToArray());
        Assert.Equal(72, hello.Left, 0);
        // Device space from the top of the page: the baseline at y=720 lies 122 points down.
        Assert.InRange(hello.Top, 121, 123);
        Assert.True(hello.Bottom < hello.Top);
        Assert.Equal(5, hello.TextChars.Count);
        // The font size is 12, as passed to AddText, within one decimal place.
        Assert.Equal(12, hello.FontSize, 1);
        // The text layer survives the DOCText round trip that the importer stores.
        var back = new DOCText();
        back.LoadFromBuffer(text.ToByteBuffer());
        Assert.Equal("world", back.Pages[0].Lines[0].Words[1].Value);
    }

    [Fact]
    public void PDF2Text_ReturnsOneForAFileThatIsNoPdf()
    {
        string file = Path.Combine(dir, "no.pdf");
        File.WriteAllText(file, "not a pdf");
        Assert.Equal(1, new ConvertToPs().PDF2Text(file, new DOCText()));
    }

    [Fact]
    public void Pdf2bmp_PrintsEveryPageToA300DpiTiff()
    {
        string pdf = MakePdf();
        var cp = new ConvToPdf { ConverterPath = ConverterFolder };
        string dest = Path.Combine(dir, "in");
        // /p:-1 prints every page and %04d numbers the files 0001 and 0002; at /rx:300 /ry:300 an
        // A4 page is 2480 x 3508 pixels.
        Assert.True(cp.pdf2bmp("/c:print /s:\"" + pdf + "\" /d:\"" + dest + "%04d.tif\" /p:-1 /f:tiff24nc /rx:300 /ry:300"));

        Assert.True(File.Exists(dest + "0002.tif"));
        using (var bmp = new Bitmap(dest + "0001.tif"))
        {
            Assert.Equal(2480, bmp.Width);
            Assert.Equal(3508, bmp.Height);
            Assert.Equal(300, bmp.HorizontalResolution, 0);
            Assert.True(bmp.PropertyItems.Length > 0);
            // Some ink in the "Hello" box (x 72-100 pt, y 113-122 pt from the top), white paper elsewhere.
            bool ink = false;
            // Points scale by 300/72, so x 72 to 100 pt becomes pixels 300 to 417 and y 113 to 122
            // pt becomes pixels 471 to 508; this window therefore covers the word.
            for (int x = 300; x < 415; x++) for (int y = 470; y < 510; y++) ink |= bmp.GetPixel(x, y).R < 128;
            Assert.True(ink);
            // A pixel far from the text must be pure white.
            Assert.Equal(255, bmp.GetPixel(1200, 2000).R);
        }
    }

    [Fact]
    public void Pdf2bmp_VariableFormatKeepsThePageSize_ElseA4()
    {
        string pdf = MakePdf(144, 72);
        var cp = new ConvToPdf { ConverterPath = ConverterFolder, VariableFormat = true };
        string dest = Path.Combine(dir, "p");
        // /p:2 prints only the second page, and %d names the file p2.tif.
        string args = "/c:print /s:\"" + pdf + "\" /d:\"" + dest + "%d.tif\" /p:2 /f:tiff24nc /rx:100 /ry:100";
        Assert.True(cp.pdf2bmp(args));
        // VariableFormat keeps the 144 x 72 pt page, which is 2 x 1 inches, so at 100 dpi it
        // becomes 200 x 100 pixels.
        using (var bmp = new Bitmap(dest + "2.tif")) Assert.Equal(new Size(200, 100), bmp.Size);
        cp.VariableFormat = false;
        Assert.True(cp.pdf2bmp(args));
        // Without VariableFormat the page becomes A4 in landscape, 11.69 x 8.27 inches, which is
        // 1169 x 827 pixels at 100 dpi; the same file name is overwritten.
        using (var bmp = new Bitmap(dest + "2.tif")) Assert.Equal(new Size(1169, 827), bmp.Size);
    }

    [Fact]
    public void ConvToPdf_RejectsFolderWithoutConverterAndMissingPage()
    {
        var cp = new ConvToPdf();
        Assert.Throws<ApplicationException>(() => cp.ConverterPath = dir);
        cp.ConverterPath = ConverterFolder;
        // A call with no /p: page argument is rejected.
        Assert.Throws<ApplicationException>(() => cp.pdf2bmp("/c:print /s:a.pdf /d:b /f:tiff24nc /rx:300 /ry:300"));
    }
}
