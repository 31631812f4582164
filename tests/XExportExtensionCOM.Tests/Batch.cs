using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using BitMiracle.LibTiff.Classic;
using Microsoft.Win32;
using Zendelor.DCore.Interop;

/// <summary>An unlicensed controller and a document SuperDoc of scanned TIFF pages, made by the tests.</summary>
internal static class Batch
{
    public static Controller Connect(string root)
    {
        Directory.CreateDirectory(Path.Combine(root, "Config"));
        File.WriteAllText(Path.Combine(root, "Config", "Config.xml"), "<Config><Features><Feature Name=\"cfConfigurationAccess\"/></Features></Config>");
        string name = "X" + Guid.NewGuid().ToString("N");
        using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Export\" + name))
        {
            k.SetValue("Connector", "ConnectorFS.Connector");
            using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) { cp.SetValue("Root", root); cp.SetValue("Queue", "QExport"); }
        }
        Controller c = new ControllerClass();
        c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Export\" + name);
        c.Connect(1);
        return c;
    }

    /// <summary>Pages of the given widths; a page's kind and state as given.</summary>
    public static SuperDoc Document(params int[] widths)
    {
        SuperDoc doc = new SuperDocClass { Id = "D" + Guid.NewGuid().ToString("N"), Level = 1 };
        foreach (int w in widths)
        {
            SuperDoc page = doc.CreateChild();
            using (var bmp = new Bitmap(w, 200, PixelFormat.Format24bppRgb))
            using (var ms = new MemoryStream())
            {
                bmp.SetResolution(100, 100);
                using (Graphics g = Graphics.FromImage(bmp)) g.Clear(Color.White);
                bmp.Save(ms, ImageFormat.Tiff);
                page.UserProperty["FScanImage"] = ms.ToArray();
            }
        }
        return doc;
    }

    /// <summary>A TIFF file of pages of the given widths (200 high), each at its resolution and bits per sample (1 or 8 for RGB).</summary>
    public static string TiffFile(string file, params (int width, float dpi, int bits)[] pages) =>
        TiffFile(file, pages.Select(p => (p.width, 200, p.dpi, p.dpi, p.bits)).ToArray());

    /// <summary>A TIFF file of pages of the given sizes, each at its horizontal and vertical resolution (none written for 0).</summary>
    public static string TiffFile(string file, params (int width, int height, float xdpi, float ydpi, int bits)[] pages)
    {
        Directory.CreateDirectory(Path.GetDirectoryName(file));
        using (Tiff t = Tiff.Open(file, "w"))
            foreach (var p in pages)
            {
                t.SetField(TiffTag.IMAGEWIDTH, p.width); t.SetField(TiffTag.IMAGELENGTH, p.height);
                t.SetField(TiffTag.BITSPERSAMPLE, p.bits); t.SetField(TiffTag.SAMPLESPERPIXEL, p.bits == 1 ? 1 : 3);
                t.SetField(TiffTag.PHOTOMETRIC, p.bits == 1 ? Photometric.MINISWHITE : Photometric.RGB);
                t.SetField(TiffTag.COMPRESSION, p.bits == 1 ? Compression.CCITTFAX4 : Compression.LZW);
                if (p.xdpi > 0) { t.SetField(TiffTag.XRESOLUTION, p.xdpi); t.SetField(TiffTag.YRESOLUTION, p.ydpi); t.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH); }
                t.SetField(TiffTag.ROWSPERSTRIP, p.height); t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG); t.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
                byte[] buf = new byte[(p.bits == 1 ? (p.width + 7) / 8 : p.width * 3) * p.height];
                t.WriteEncodedStrip(0, buf, buf.Length);
                t.WriteDirectory();
            }
        return file;
    }

    /// <summary>Each PDF page's box and the box and place of each image on it, in whole points: "WxH WxH@x,y".</summary>
    public static string[] PdfPages(string file)
    {
        using (var pdf = UglyToad.PdfPig.PdfDocument.Open(file))
            return pdf.GetPages().Select(p => $"{R(p.Width)}x{R(p.Height)}" + string.Concat(p.GetImages().Select(i =>
                $" {R(i.Bounds.Width)}x{R(i.Bounds.Height)}@{R(i.Bounds.Left)},{R(i.Bounds.Bottom)}"))).ToArray();
    }

    private static int R(double v) => (int)Math.Round(v);

    /// <summary>A tag's value on each page of a TIFF file.</summary>
    public static int[] Tag(string file, TiffTag tag)
    {
        using (Tiff t = Tiff.Open(file, "r"))
        {
            var v = new int[t.NumberOfDirectories()];
            for (short i = 0; i < v.Length; i++) { t.SetDirectory(i); v[i] = t.GetField(tag)[0].ToInt(); }
            return v;
        }
    }

    /// <summary>The page widths of a TIFF file.</summary>
    public static int[] Widths(string file)
    {
        using (Tiff t = Tiff.Open(file, "r"))
        {
            var w = new int[t.NumberOfDirectories()];
            for (short i = 0; i < w.Length; i++) { t.SetDirectory(i); w[i] = t.GetField(TiffTag.IMAGEWIDTH)[0].ToInt(); }
            return w;
        }
    }
}
