/*
 * Drives the document output plug-in as a host would and checks what lands on disk: a PDF named
 * after the document, a TIFF chosen through FormatId, mapped bookmarks, cleanup on Abort, and an
 * unwritable output path. Feed hands one image per Run with the stream's document, skip and
 * last-image flags set per page; End and Abort then decide what is kept. The temp folder set in
 * SystemVariables.TempDir is also where the tests find the output files.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using BitMiracle.LibTiff.Classic;
using IDRSNET;
using IPSxCore;
using IPSxPlugin;
using PdfSharp.Pdf.IO;
using Xunit;

// The document output plug-in (018's OutputContext) run as a host runs it: factory, Begin, Run per image of the stream, End, Free.
public class OutputContextTests : IDisposable
{
    readonly string _dir = Path.Combine(Path.GetTempPath(), "ipsx-output-tests-" + Guid.NewGuid().ToString("N"));

    /// <summary>
    /// Output and temporary files are expected in this test folder, which the assertions list.
    /// </summary>
    public OutputContextTests() { Directory.CreateDirectory(_dir); SystemVariables.TempDir = _dir; }
    public void Dispose() { try { Directory.Delete(_dir, true); } catch (IOException) { } }

    static OutputSettings Settings()
    {
        typeof(OutputDocumentFactory).ToString();   // the plug-in assembly is loaded, so the manager finds its factory
        PluginFactory factory = PluginManager.GetFactory("OutputDocument");
        Assert.IsType<OutputDocumentFactory>(factory);
        return (OutputSettings)factory.CreateSettings();
    }

    static IPSxCore.Image Page(int number)
    {
        // A white 200×100 page with a black bar 20·number pixels wide, so each page differs.
        var bitmap = new Bitmap(200, 100);
        using (var g = Graphics.FromImage(bitmap)) { g.Clear(Color.White); g.FillRectangle(Brushes.Black, 10, 10, 20 * number, 30); }
        return new IPSxCore.Image(new CImage(Idrs.Instance, bitmap));
    }

    // Begins the plug-in on a stream of one document and hands it the images; total is the stream's image count (-1: unknown),
    // skipped the number of an image the stream skips.
    static (Plugin, IPluginContext) Feed(OutputSettings settings, int images, int total, int skipped = 0)
    {
        Plugin plugin = PluginManager.GetFactory("OutputDocument").CreateInstance(null);
        IPluginContext context = plugin.Begin(settings);
        context.Stream = new StreamContext();
        context.Stream.Global.Document = new Folder { Name = "Invoice 1" };
        for (int i = 1; i <= images; i++)
        {
            // Only the first image starts the document and only the last is flagged last; skipped
            // 0 matches no image, because i starts at 1.
            context.Stream.NewDocument = i == 1;
            context.Stream.Skipped = i == skipped;
            context.Stream.LastImage = i == images;
            context.Stream.Global.PageIndex = i;
            context.Stream.Global.ImageTotalCount = total;
            context.Stream.Global.Image = Page(i);
            plugin.Run(context);
        }
        return (plugin, context);
    }

    [Fact]
    public void ThreePageImagesBecomeOnePdfAtTheOutputPath()
    {
        var (plugin, context) = Feed(Settings(), 3, 3);
        plugin.End(context);
        plugin.Free(context);

        string output = Path.Combine(_dir, "Invoice 1.pdf");
        Assert.Equal(new[] { output }, Directory.GetFiles(_dir));   // the temporary file was moved there; no bookmark file
        using (var pdf = PdfReader.Open(output, PdfDocumentOpenMode.Import))
        {
            Assert.Equal(3, pdf.PageCount);
            Assert.Equal(0, pdf.Outlines.Count);
        }
        // The document records its final file, and one temporary file is counted in the summary.
        Assert.Equal(output, (string)context.Stream.Global.Document.OutputPath);
        Assert.Equal(1, context.Stream.Global.Summary.TemporaryFiles);
    }

    [Fact]
    public void TiffChosenBySettingsIsWrittenAtEndWhenTheTotalIsUnknownAndLeavesOutASkippedImage()
    {
        var settings = Settings();
        settings.FormatId = "tif";
        // With total -1 the image count is unknown, and the second image is skipped.
        var (plugin, context) = Feed(settings, 3, -1, skipped: 2);
        string output = Path.Combine(_dir, "Invoice 1.tif");
        // Unlike the PDF with a known total, which exists before End in the abort test, nothing is
        // written yet.
        Assert.False(File.Exists(output));

        plugin.End(context);

        using (Tiff tiff = Tiff.Open(output, "r"))
        {
            // Pages 1 and 3 remain; 200 is the bitmap's width.
            Assert.Equal(2, tiff.NumberOfDirectories());
            Assert.Equal(200, tiff.GetField(TiffTag.IMAGEWIDTH)[0].ToInt());
        }
    }

    [Fact]
    public void MappedBookmarksPutTheDocumentNameOnTheFirstPage()
    {
        var settings = Settings();
        // Mapping mode writes a sidecar XML beside the PDF as well as an outline in it.
        settings.BookmarksMode = eBookmarksMode.eBookmarksMapping;
        var (plugin, context) = Feed(settings, 3, 3);
        plugin.End(context);

        Assert.Equal("Invoice 1", XDocument.Load(Path.Combine(_dir, "Invoice 1.xml")).Root.Element("Bookmark").Value);
        using (var pdf = PdfReader.Open(Path.Combine(_dir, "Invoice 1.pdf")))
        {
            Assert.Equal("Invoice 1", pdf.Outlines.Single().Title);
            // The single outline entry points at the first page.
            Assert.Same(pdf.Pages[0], pdf.Outlines[0].DestinationPage);
        }
    }

    [Fact]
    public void AbortAfterTheDocumentWasWrittenRemovesIt()
    {
        var (plugin, context) = Feed(Settings(), 3, 3);
        // With a known total, the last image already gets the file written during Run.
        Assert.True(File.Exists(Path.Combine(_dir, "Invoice 1.pdf")));

        plugin.Abort(context);

        Assert.False(File.Exists(Path.Combine(_dir, "Invoice 1.pdf")));
    }

    [Fact]
    public void OutputPathThatCannotBeWrittenEndsWithoutADocument()
    {
        Directory.CreateDirectory(Path.Combine(_dir, "Invoice 1.pdf"));   // a folder holds the output's name
        var (plugin, context) = Feed(Settings(), 3, -1);

        plugin.End(context);   // the failure is logged, not thrown

        // Nothing is recorded as output, the document keeps no output path and no temporary file
        // is counted.
        Assert.Empty(context.Stream.Global.OutputDocuments);
        Assert.Null(context.Stream.Global.Document.OutputPath);
        Assert.Equal(0, context.Stream.Global.Summary.TemporaryFiles);
    }
}
