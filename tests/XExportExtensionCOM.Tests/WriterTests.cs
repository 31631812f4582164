/*
 * Exercises the export writers as late-bound COM objects. Each test creates a writer by ProgID (or
 * directly, for XPS) and initializes it against a controller connected to a store under a per-test
 * temp folder. It then feeds the writer pages, images or raw TIFF bytes and closes it. The
 * successful tests call Close before reading the finished TIFF or PDF through helper readers, and
 * disposal removes the temp folder after each test.
 */
using System;
using System.IO;
using System.Linq;
using BitMiracle.LibTiff.Classic;
using Microsoft.VisualBasic;
using Xunit;
using Zendelor.DCore.Interop;

public class WriterTests : IDisposable
{
    /// <summary>
    /// xUnit builds a new instance per test, so each test gets its own GUID-named folder and
    /// outputs never collide between tests.
    /// </summary>
    private readonly string dir = Path.Combine(Path.GetTempPath(), "xexport-tests-" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        // Cleanup is best effort: a failed delete is swallowed so it cannot turn a passed test
        // into a failure.
        try { Directory.Delete(dir, true); } catch { }
    }

    /// <summary>
    /// Creates the writer through its registered ProgID and connects it to a store in the test
    /// folder. The result is dynamic, so every member call on it is resolved at run time.
    /// </summary>
    private dynamic Writer(string progId)
    {
        dynamic w = Interaction.CreateObject(progId);
        w.Initialize(Batch.Connect(Path.Combine(dir, "store")));
        return w;
    }

    [Fact]
    public void ImgWriter_writes_the_pages_of_a_document_as_a_multipage_tiff()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // Three pages 300, 400 and 500 pixels wide must come back as three TIFF pages in the same
        // order.
        w.AddPages(file, Batch.Document(300, 400, 500));
        w.Close();
        Assert.Equal(new[] { 300, 400, 500 }, Batch.Widths(file));
    }

    [Fact]
    public void ImgWriter_leaves_out_attachments_and_deleted_pages()
    {
        string file = Path.Combine(dir, "out.tif");
        SuperDoc doc = Batch.Document(300, 400, 500);
        // The second child becomes an attachment and the third is marked deleted, so only the
        // first page's width, 300, may remain.
        doc.Children[1].Kind = EDocKind.crKindAttachment;
        doc.Children[2].State = EDocState.crStateDeleted;
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        w.AddPages(file, doc);
        w.Close();
        Assert.Equal(new[] { 300 }, Batch.Widths(file));
    }

    [Fact]
    public void ImgWriter_refuses_a_document_as_a_page()
    {
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // AddPage expects a page-level superdoc; passing a whole document must fail with a message
        // naming the wrong kind.
        Exception e = Assert.ThrowsAny<Exception>(() => { w.AddPage(Path.Combine(dir, "out.tif"), Batch.Document(300)); });
        Assert.Contains("Not a Page superdoc", e.Message);
    }

    [Fact]
    public void ImgWriter_writes_a_1_bit_page_as_g4()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // The compression is set before the first page is added. The single 1-bit input must end
        // up carrying the CCITT group 4 tag.
        w.Compression = XExportExtension.ECompressionType.G4;
        w.AddTiffPage(file, File.ReadAllBytes(Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 200f, 1))));
        w.Close();
        Assert.Equal(new[] { (int)Compression.CCITTFAX4 }, Batch.Tag(file, TiffTag.COMPRESSION));
    }

    [Fact]
    public void ImgWriter_adds_every_page_of_a_multipage_image()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // Each tuple describes one page of the input TIFF as width, resolution and bits per
        // sample; AddImage is expected to copy both pages.
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8), (400, 200f, 8)));
        w.Close();
        Assert.Equal(new[] { 300, 400 }, Batch.Widths(file));
    }

    [Fact]
    public void ImgWriter_adds_the_pages_of_a_multipage_image_as_binary()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // Both 8-bit input pages are converted to bilevel, so every output page reports one bit
        // per sample.
        w.AddImageEx(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8), (400, 200f, 8)), XExportExtension.EImageType.Binary);
        w.Close();
        Assert.Equal(new[] { 1, 1 }, Batch.Tag(file, TiffTag.BITSPERSAMPLE));
    }

    [Fact]
    public void ImgWriter_adds_an_image_that_another_program_has_open()
    {
        string file = Path.Combine(dir, "out.tif");
        string image = Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8));
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // The input stays open with read sharing while the writer reads it, so the writer's own
        // open must not demand exclusive access.
        using (new FileStream(image, FileMode.Open, FileAccess.Read, FileShare.Read))
            w.AddImageEx(file, image, XExportExtension.EImageType.Color);
        w.Close();
        Assert.Equal(new[] { 300 }, Batch.Widths(file));
    }

    [Fact]
    public void ImgWriter_writes_a_1_bit_page_of_a_batch_as_jpeg()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // With JPEG chosen, the 1-bit second page is also expected to carry the JPEG compression
        // tag rather than stay bilevel.
        w.Compression = XExportExtension.ECompressionType.JPEG;
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8), (400, 200f, 1)));
        w.Close();
        Assert.Equal(new[] { (int)Compression.JPEG, (int)Compression.JPEG }, Batch.Tag(file, TiffTag.COMPRESSION));
    }

    [Fact]
    public void ImgWriter_adds_the_1_bit_page_of_a_multipage_image_as_color()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        // Color output turns the 1-bit page, as well as the 8-bit one, into three samples per
        // pixel.
        w.AddImageEx(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8), (400, 200f, 1)), XExportExtension.EImageType.Color);
        w.Close();
        Assert.Equal(new[] { 3, 3 }, Batch.Tag(file, TiffTag.SAMPLESPERPIXEL));
    }

    [Fact]
    public void Pdf_writer_adds_every_page_of_a_multipage_image()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Writer("Zendelor.XExportExtension.XPdfWriter");
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8), (400, 200f, 1)));
        w.Close();
        // PDF widths are in points, 72 per inch. 300 px at 100 dpi is 3 in, which is 216 pt; 400
        // px at 200 dpi is 2 in, which is 144 pt.
        using (var pdf = PdfSharp.Pdf.IO.PdfReader.Open(file, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import))
            Assert.Equal(new[] { 216, 144 }, pdf.Pages.Cast<PdfSharp.Pdf.PdfPage>().Select(p => (int)Math.Round(p.Width.Point)));
    }

    [Fact]
    public void Pdf_writer_draws_each_image_over_its_whole_page()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Writer("Zendelor.XExportExtension.XPdfWriter");
        // Both pages are 8 in wide (1200/150 and 2400/300). Each page and its image therefore span
        // 576 pt and sit at the origin.
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1200, 150f, 8), (2400, 300f, 1)));
        w.Close();
        Assert.Equal(new[] { "576x96 576x96@0,0", "576x48 576x48@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void Pdf_writer_sizes_a_fax_page_by_each_of_its_resolutions()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Writer("Zendelor.XExportExtension.XPdfWriter");
        // The fax tuple gives separate horizontal and vertical resolutions. The width is 1728/204
        // in × 72 ≈ 610 pt and the height is 1100/98 in × 72 ≈ 808 pt, so each axis is sized by
        // its own resolution.
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1728, 1100, 204f, 98f, 1)));
        w.Close();
        Assert.Equal(new[] { "610x809 610x808@0,1" }, Batch.PdfPages(file));
    }

    [Fact]
    public void Pdf_writer_resamples_a_fax_page_to_the_result_resolution_by_each_of_its_resolutions()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Writer("Zendelor.XExportExtension.XPdfWriter");
        // With ResultDPI set, the image is resampled to 200 dpi, and the expected page and image
        // sizes then agree with no offset.
        w.ResultDPI = 200;
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1728, 1100, 204f, 98f, 1)));
        w.Close();
        Assert.Equal(new[] { "610x808 610x808@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void Pdf_writer_is_refused_with_a_job_of_the_batch_loaded()
    {
        Controller ctr = Batch.Connect(Path.Combine(dir, "store"));
        // The job must be sent and fetched before the writer sees it. Even with the batch's job
        // loaded, the PDF export still fails on the licence check.
        Assert.True(ctr.SendJob("QExport", Batch.Document(300), 0) && ctr.GetJob());
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XPdfWriter");
        w.Initialize(ctr);
        Exception e = Assert.ThrowsAny<Exception>(() => { w.AddPages(Path.Combine(dir, "out.pdf"), ctr.CurrentJob.SuperDoc); });
        Assert.Equal("XExportPDF not licensed", e.Message);
    }

    [Theory]
    [InlineData("Zendelor.XExportExtension.XPdfWriter", "XExportPDF not licensed")]
    [InlineData(null, "XExportXPS not licensed")]
    public void Pdf_and_xps_writers_are_refused_without_a_licence(string progId, string message)
    {
        string file = Path.Combine(dir, "out");
        // The XPS writer's type holds WPF types, which Mono cannot load for CreateObject's type scan: made directly.
        dynamic w = progId != null ? Writer(progId) : new XExportExtension.XXpsWriter();
        // The directly built XPS writer skips the Writer helper, so it is initialized here by hand
        // with the same kind of store.
        if (progId == null) w.Initialize(Batch.Connect(Path.Combine(dir, "store")));
        Exception e = Assert.ThrowsAny<Exception>(() => { w.AddPages(file, Batch.Document(300)); });
        Assert.Equal(message, e.Message);
        // A refused export must leave no output file behind.
        Assert.False(File.Exists(file));
    }

    [Fact]
    public void Pdf_writer_sizes_a_page_without_resolution_at_96_dpi()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Writer("Zendelor.XExportExtension.XPdfWriter");
        // The raw TIFF bytes come from the first page's FScanImage property. At the 96 dpi
        // default, 960 px is 10 in, which is 720 pt.
        w.AddTiffPage(file, (byte[])Batch.Document(960).Children[0].UserProperty["FScanImage"]);
        w.Close();
        Assert.Equal(new[] { "720x150 720x150@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void ImgWriter_resamples_a_page_without_resolution_from_96_dpi()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        w.ResultDPI = 192;
        // All three pages have resolution 0. Read as 96 dpi and resampled to 192 dpi, each width
        // doubles: 300→600, 400→800, 500→1000.
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 0f, 8), (400, 0f, 1), (500, 0f, 8)));
        w.Close();
        Assert.Equal(new[] { 600, 800, 1000 }, Batch.Widths(file));
    }

    [Fact]
    public void Xps_writer_disposes_a_helper_connection_whose_semaphore_is_already_released()
    {
        // the domain-unload handler releases the helper's semaphore but keeps the connection
        var w = new XExportExtension.XXpsWriter();
        // The private XCommon field and its xexControl field are reached by reflection to plant a
        // plain object as the connection.
        object common = typeof(XExportExtension.XXpsWriter).GetField("XCommon", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).GetValue(w);
        System.Reflection.FieldInfo control = common.GetType().GetField("xexControl");
        control.SetValue(common, new object());
        // After Dispose the connection field must be null even though nothing was ever acquired
        // for it.
        w.Dispose();
        Assert.Null(control.GetValue(common));
    }
}
