using System;
using System.IO;
using Microsoft.VisualBasic;
using Xunit;

/// <summary>Out of process, pages whose image has no resolution (Mono reads 0 dpi) are read at 96 dpi, as GDI+ on Windows does.</summary>
public class NoResolutionTests : IDisposable
{
    private readonly string dir = Path.Combine(Path.GetTempPath(), "xexportbg-tests-" + Guid.NewGuid().ToString("N"));

    public void Dispose()
    {
        try { Directory.Delete(dir, true); } catch { }
    }

    private dynamic Writer(string progId)
    {
        dynamic w = Interaction.CreateObject(progId);
        w.InitializeOutOfProcess(Batch.Connect(Path.Combine(dir, "store")));
        return w;
    }

    [Fact]
    public void Pdf_writer_out_of_process_sizes_a_page_without_resolution_at_96_dpi()
    {
        string file = Path.Combine(dir, "out.pdf");
        dynamic w = Writer("Zendelor.XExportExtension.XPdfWriter");
        w.AddTiffPage(file, (byte[])Batch.Document(960).Children[0].UserProperty["FScanImage"]);
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { "720x150 720x150@0,0" }, Batch.PdfPages(file));
    }

    [Fact]
    public void ImgWriter_out_of_process_resamples_a_page_without_resolution_from_96_dpi()
    {
        string file = Path.Combine(dir, "out.tif");
        dynamic w = Writer("Zendelor.XExportExtension.XImgWriter");
        w.ResultDPI = 192;
        w.AddImage(file, Batch.TiffFile(Path.Combine(dir, "in.tif"), (300, 0f, 8), (400, 0f, 1), (500, 0f, 8)));
        w.Close();
        ((IDisposable)w).Dispose();
        Assert.Equal(new[] { 600, 800, 1000 }, Batch.Widths(file));
    }
}
