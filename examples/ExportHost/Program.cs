using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using BitMiracle.LibTiff.Classic;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using Zendelor.DCore.Interop;

// Does the export component's part for the writers: attaches to the runtime, creates each writer by its ProgId,
// initialises it with the controller (in process, or out of process through XExportExtensionBG.exe), adds the
// pages of a SuperDoc whose TIFF pages it makes, closes it and prints what was written.
static class Program
{
    static int Main(string[] args)
    {
        string outDir = Path.GetFullPath(args.Length > 0 ? args[0] : "export-out");
        int pages = 3;
        if (args.Length > 1 && (!int.TryParse(args[1], out pages) || pages < 1)) { Console.Error.WriteLine("The page count must be a whole number of 1 or more: " + args[1]); return 2; }
        Directory.CreateDirectory(outDir);
        foreach (string f in new[] { "inprocess.tif", "outofprocess.tif", "batch.pdf" }) File.Delete(Path.Combine(outDir, f));   // the writers append to a file that exists
        Controller ctr = Connect(Path.Combine(outDir, "store"));
        Export("Zendelor.XExportExtension.XImgWriter", ctr, false, Path.Combine(outDir, "inprocess.tif"), pages);
        Export("Zendelor.XExportExtension.XImgWriter", ctr, true, Path.Combine(outDir, "outofprocess.tif"), pages);
        Export("Zendelor.XExportExtension.XPdfWriter", ctr, false, Path.Combine(outDir, "batch.pdf"), pages);
        return 0;
    }

    static void Export(string progId, Controller ctr, bool outOfProcess, string file, int pages)
    {
        Console.Write(progId + (outOfProcess ? " (out of process): " : ": "));
        try
        {
            dynamic writer = Interaction.CreateObject(progId);
            if (outOfProcess) writer.InitializeOutOfProcess(ctr); else writer.Initialize(ctr);
            writer.AddPages(file, MakeDocument(pages));
            writer.Close();
            if (outOfProcess) ((IDisposable)writer).Dispose();
            Console.WriteLine(file + ", " + new FileInfo(file).Length + " bytes, " + CountPages(file) + " pages");
        }
        catch (Exception e)
        {
            Console.WriteLine("refused: " + (e.InnerException ?? e).Message);
        }
    }

    /// <summary>A document SuperDoc with one page child per page, each carrying its scan as a TIFF buffer.</summary>
    static SuperDoc MakeDocument(int pages)
    {
        SuperDoc doc = new SuperDocClass { Id = "D" + Environment.TickCount, Level = 1 };
        for (int i = 1; i <= pages; i++)
        {
            SuperDoc page = doc.CreateChild();
            page.Level = 0;
            using (var bmp = new Bitmap(850, 1100, PixelFormat.Format24bppRgb))
            using (var ms = new MemoryStream())
            {
                bmp.SetResolution(100, 100);
                using (Graphics g = Graphics.FromImage(bmp))
                {
                    g.Clear(Color.White);
                    g.DrawString("Page " + i, new Font(FontFamily.GenericSansSerif, 48), Brushes.Black, 100, 100);
                }
                bmp.Save(ms, ImageFormat.Tiff);
                page.UserProperty["FScanImage"] = ms.ToArray();
            }
        }
        return doc;
    }

    static int CountPages(string file)
    {
        if (!file.EndsWith(".tif")) return -1;
        using (Tiff t = Tiff.Open(file, "r")) return t.NumberOfDirectories();
    }

    /// <summary>Attaches to the runtime with a file-system profile whose store is the given folder.</summary>
    static Controller Connect(string root)
    {
        Directory.CreateDirectory(Path.Combine(root, "Config"));
        File.WriteAllText(Path.Combine(root, "Config", "Config.xml"), "<Config><Features><Feature Name=\"cfConfigurationAccess\"/></Features></Config>");
        using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Export\ExportHost"))
        {
            k.SetValue("Connector", "ConnectorFS.Connector");
            using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) cp.SetValue("Root", root);
        }
        Controller c = new ControllerClass();
        c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Export\ExportHost");
        c.Connect(1);
        return c;
    }
}
