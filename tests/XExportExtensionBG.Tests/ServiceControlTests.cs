/*
 * Drives the image and PDF writers, created by COM name, in out-of-process mode: each test
 * connects a controller under its own temporary folder, adds pages or a TIFF file, closes and
 * disposes the writer, then reads the result back with Batch's TIFF and PDF helpers. One test
 * starts the background server directly and checks that it exits once the process it was told to
 * watch has ended. xUnit makes a new instance per test, so each gets a fresh folder, removed in
 * Dispose.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using BitMiracle.LibTiff.Classic;
using Microsoft.VisualBasic;
using XExportExtension;
using Xunit;

public class ServiceControlTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), "xexportbg-tests-" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        try { Directory.Delete(dir, true); } catch { }
    }

    [Fact]
    public void ImgWriter_out_of_process_writes_the_pages_through_the_server()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XImgWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        w.AddPages(file, Batch.Document(300, 400));
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { 300, 400 }, Batch.Widths(file));
    }

    [Fact]
    public void ImgWriter_out_of_process_adds_every_page_of_a_multipage_image()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XImgWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        // No ResultDPI is set, so both pages, an RGB one at 100 dpi and a bilevel one at 200 dpi,
        // keep their pixel widths.
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 100f, 8), (400, 200f, 1)));
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { 300, 400 }, Batch.Widths(file));
    }

    [Fact]
    public void ImgWriter_out_of_process_resamples_a_fax_page_to_the_result_resolution_by_each_of_its_resolutions()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XImgWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        // At 200 dpi the 1728-pixel width at 204 dpi becomes 1728 × 200 / 204 ≈ 1694.1, and the
        // 1100 lines at 98 dpi become 1100 × 200 / 98 ≈ 2244.9; the expected values are 1694 and
        // 2244.
        w.ResultDPI = 200;
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1728, 1100, 204f, 98f, 1)));
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { 1694 }, Batch.Widths(file));
        Assert.Equal(new[] { 2244 }, Batch.Tag(file, TiffTag.IMAGELENGTH));
    }

    [Fact]
    public void Pdf_writer_out_of_process_draws_each_image_over_its_whole_page()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XPdfWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1200, 150f, 8), (2400, 300f, 1)));
        w.Close();
        ((IDisposable)w).Dispose();
        // Points are 1/72 inch: 1200 px at 150 dpi is 8 in, 576 pt, by 200 / 150 × 72 = 96 pt;
        // 2400 px at 300 dpi is also 576 pt wide, by 48 pt, and each image fills its page from the
        // origin.
        Assert.Equal(new[] { "576x96 576x96@0,0", "576x48 576x48@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void Pdf_writer_out_of_process_sizes_a_fax_page_by_each_of_its_resolutions()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XPdfWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1728, 1100, 204f, 98f, 1)));
        w.Close();
        ((IDisposable)w).Dispose();
        // Without resampling the page is 1728 / 204 × 72 ≈ 609.9 pt wide and 1100 / 98 × 72 ≈
        // 808.2 pt high; the expected box is one point taller than the image, which sits one point
        // up.
        Assert.Equal(new[] { "610x809 610x808@0,1" }, Batch.PdfPages(file));
    }

    [Fact]
    public void Pdf_writer_out_of_process_resamples_a_fax_page_to_the_result_resolution_by_each_of_its_resolutions()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XPdfWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        w.ResultDPI = 200;
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (1728, 1100, 204f, 98f, 1)));
        w.Close();
        ((IDisposable)w).Dispose();
        // Resampled to 1694 × 2244 px at 200 dpi, the page is 1694 / 200 × 72 ≈ 609.8 by 2244 /
        // 200 × 72 ≈ 807.8 pt, so page and image are both 610 × 808.
        Assert.Equal(new[] { "610x808 610x808@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void A_second_writer_of_the_host_starts_with_its_own_settings()
    {
        // One controller serves both writers; only the first asks for ZIP, and the second must
        // still write the default LZW, so no setting carries over between writers.
        var ctr = Batch.Connect(Path.Combine(dir, "store"));
        foreach (string name in new[] { "zip", "default" })
        {
            dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XImgWriter");
            w.InitializeOutOfProcess(ctr);
            if (name == "zip") w.Compression = ECompressionType.ZIP;
            w.AddPages(Path.Combine(dir, name + ".tif"), Batch.Document(300));
            w.Close();
            ((IDisposable)w).Dispose();
        }
        Assert.Equal(new[] { (int)Compression.DEFLATE }, Batch.Tag(Path.Combine(dir, "zip.tif"), TiffTag.COMPRESSION));
        Assert.Equal(new[] { (int)Compression.LZW }, Batch.Tag(Path.Combine(dir, "default.tif"), TiffTag.COMPRESSION));
    }

    [Fact]
    public void Server_ends_when_its_host_process_is_gone()
    {
        string iid = "T" + Guid.NewGuid().ToString("N").Substring(0, 8);
        Process server = Process.Start(new ProcessStartInfo(Path.Combine(AppContext.BaseDirectory, "anyCPU", "XExportExtensionBG.exe"), iid + " XExportTest") { UseShellExecute = false });
        // The host is a short sleep process, so it ends on its own about a second later.
        Process host = Process.Start(new ProcessStartInfo("sleep", "1") { UseShellExecute = false });
        try
        {
            // The client channel is registered once per test process, because registering the same
            // channel name twice throws.
            if (ChannelServices.GetChannel("XExportTestClient") == null)
                ChannelServices.RegisterChannel(new IpcChannel(new Hashtable { ["portName"] = "XExportTestClient" + iid, ["name"] = "XExportTestClient" }, null, null), false);
            var control = (IXExportInterface)Activator.GetObject(typeof(IXExportInterface), "ipc://XExportTestChannel" + iid + "/XExportTestControl" + iid);
            // The server may not be listening yet: calls 0 to 19 are retried after 500 ms each,
            // and a failure on call 20 propagates, giving it about 10 s.
            for (int i = 0; ; i++)
            {
                try { control.SetServerPID(host.Id); break; }
                catch when (i < 20) { System.Threading.Thread.Sleep(500); }
            }
            host.WaitForExit();
            Assert.True(server.WaitForExit(30000));
        }
        finally
        {
            // A server still running after a failed assertion is killed so it does not outlive the
            // test.
            if (!server.HasExited) server.Kill();
        }
    }

    [Fact]
    public void Pdf_writer_out_of_process_sizes_a_page_without_resolution_at_96_dpi()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XPdfWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        // The page is the first child's raw TIFF bytes from Batch.Document; the expected 720 × 150
        // pt is 960 × 200 px taken at 96 dpi.
        w.AddTiffPage(file, (byte[])Batch.Document(960).Children[0].UserProperty["FScanImage"]);
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { "720x150 720x150@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void ImgWriter_out_of_process_resamples_a_page_without_resolution_from_96_dpi()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Interaction.CreateObject("Zendelor.XExportExtension.XImgWriter");
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        // Pages written with 0 dpi carry no resolution tags, so going from 96 dpi to 192 doubles
        // every width: 300, 400 and 500 become 600, 800 and 1000.
        w.ResultDPI = 192;
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 0f, 8), (400, 0f, 1), (500, 0f, 8)));
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { 600, 800, 1000 }, Batch.Widths(file));
    }
}
