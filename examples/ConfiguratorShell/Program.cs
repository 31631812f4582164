// Does the configurator shell's part for the common views (040): makes a document (a two-page TIFF with its
// free text) and the classifier's match result for it, registers the shell's services in a CAB root work
// item, and lets a child work item's controller show the document image view and the match-result view.
// Usage: ConfiguratorShell.exe <work folder> [--close]   (--close: save shell.png there and exit)
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.WinForms;
using Microsoft.Reporting.WinForms;
using Zendelor.DRecoResult.Interop;
using Zendelor.XClassify.CLIX.Config;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using MR = Zendelor.XClassify.CLIX.Config.MatchResult;

namespace ConfiguratorShell
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 1) { Console.Error.WriteLine("usage: ConfiguratorShell.exe <work folder> [--close]"); return 2; }
            string folder = Path.GetFullPath(args[0]);
            bool close = args.Contains("--close");
            var universe = MakeUniverse(folder);
            string tif = MakeDocument(folder, new[] { new[] { "INVOICE", "No. 4711", "Total 99.50 EUR" }, new[] { "Payment", "due in 30 days" } });
            MakeMatchResult(universe, tif);

            var root = CreateRootWorkItem(universe);
            var form = new ShellForm();
            var wi = root.WorkItems.AddNew<ControlledWorkItem<ShellController>>();
            wi.Workspaces.Add(form.DocumentWorkspace, "document");
            wi.Workspaces.Add(form.ResultWorkspace, "result");
            wi.Run();
            wi.Controller.Run();
            form.Shown += (s, e) => wi.Controller.ShowDocument(new ViewableDocument(tif), universe);
            if (close)
                form.Shown += (s, e) =>
                {
                    var t = new Timer { Interval = 1500 };
                    t.Tick += (s2, e2) => { t.Stop(); Report(wi, form, Path.Combine(folder, "shell.png")); form.Close(); };
                    t.Start();
                };
            Application.Run(form);
            return 0;
        }

        /// <summary>The shell's root work item with the services every view and presenter depends on.</summary>
        public static WorkItem CreateRootWorkItem(Universe universe)
        {
            var root = new WorkItem();
            root.Services.Add<ITraceService>(new ShellTraceService());
            root.Services.Add<IMessageBoxService>(new ShellMessageBoxService());
            root.Services.Add<IStatusReportService>(new ShellStatusReportService());
            root.Services.Add<IConfigService>(new ConfigServiceSimple(new EnvEnvironmentOptions(), new EnvConfigurationOptions()));
            root.Services.Add<IImageInfoService>(new ShellImageInfoService());
            root.Services.Add<IDocumentInfoService>(new ShellDocumentInfoService());
            root.Services.Add<IDocVizContextCatalog>(new DocVizContextCatalog());
            root.Services.Add(universe);
            root.Run();
            return root;
        }

        public static Universe MakeUniverse(string folder)
        {
            var u = new Universe(folder);
            u.CLIX.Classes.Add(1, "Invoice"); u.CLIX.Classes.Add(2, "Letter"); u.CLIX.Classes.Add(3, "Order");
            u.CLIX.Classifiers.Add(1, new ClassifierInfo("Text", "SteelBlue"));
            u.CLIX.Classifiers.Add(2, new ClassifierInfo("Fingerprint", "Orange"));
            return u;
        }

        /// <summary>A multi-page TIFF with the given lines of text, and its free text (.dft): one word per drawn string, with its box.</summary>
        public static string MakeDocument(string folder, string[][] pageLines)
        {
            Directory.CreateDirectory(folder);
            string tif = Path.Combine(folder, "letter.tif");
            var ft = new PagesClass();
            var bitmaps = pageLines.Select((lines, p) =>
            {
                var bmp = new Bitmap(850, 1100);
                bmp.SetResolution(100, 100);
                int page = ft.AddPage(bmp.Width, bmp.Height, 100, 100);
                int reco = ft.AddReco(page, "OCR");
                using (var g = Graphics.FromImage(bmp))
                using (var font = new Font(FontFamily.GenericSansSerif, 28f, GraphicsUnit.Pixel))
                {
                    g.Clear(Color.White);
                    for (int l = 0; l < lines.Length; l++)
                    {
                        int x = 80;
                        foreach (var word in lines[l].Split(' '))
                        {
                            var size = g.MeasureString(word, font).ToSize();
                            int y = 100 + l * 60;
                            g.DrawString(word, font, Brushes.Black, x, y);
                            ft.AddWord(page, reco, word, l, x, y, x + size.Width, y + size.Height);
                            x += size.Width + 15;
                        }
                    }
                }
                return bmp;
            }).ToList();
            WriteGrayTiff(tif, bitmaps);
            File.WriteAllBytes(Path.ChangeExtension(tif, ".dft"), ft.WriteBinaryBuffer());
            return tif;
        }

        /// <summary>Multi-page 8-bit grey TIFF (libgdiplus can't add frames), through LibTiff.NET.</summary>
        static void WriteGrayTiff(string path, System.Collections.Generic.List<Bitmap> pages)
        {
            using (var t = BitMiracle.LibTiff.Classic.Tiff.Open(path, "w"))
            {
                for (int p = 0; p < pages.Count; p++)
                {
                    var b = pages[p];
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.IMAGEWIDTH, b.Width);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.IMAGELENGTH, b.Height);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.BITSPERSAMPLE, 8);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.SAMPLESPERPIXEL, 1);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.PHOTOMETRIC, BitMiracle.LibTiff.Classic.Photometric.MINISBLACK);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.XRESOLUTION, 100.0);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.YRESOLUTION, 100.0);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.RESOLUTIONUNIT, BitMiracle.LibTiff.Classic.ResUnit.INCH);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.SUBFILETYPE, BitMiracle.LibTiff.Classic.FileType.PAGE);
                    t.SetField(BitMiracle.LibTiff.Classic.TiffTag.PAGENUMBER, p, pages.Count);
                    var row = new byte[b.Width];
                    for (int y = 0; y < b.Height; y++)
                    {
                        for (int x = 0; x < b.Width; x++) row[x] = (byte)(b.GetPixel(x, y).GetBrightness() * 255);
                        t.WriteScanline(row, y);
                    }
                    t.WriteDirectory();
                }
            }
        }

        /// <summary>The classifier's result for the document: two classifiers rating three classes, stored where the project keeps it.</summary>
        public static MR.MatchResult MakeMatchResult(Universe universe, string tif)
        {
            var mr = ConfigFactory.CreateMatchResult();
            void Add(int classifier, params (int cls, double conf)[] items)
            {
                var c = new MR.Classifier { Id = classifier, Name = universe.CLIX.Classifiers[classifier].Name };
                foreach (var (cls, conf) in items) c.MatchItemCollection.Add(new MR.MatchItem { ClassId = cls, Conf = conf });
                mr.ClassifierCollection.Add(c);
            }
            Add(1, (1, 0.82), (2, 0.31), (3, 0.12));
            Add(2, (1, 0.64), (2, 0.40));
            string path = universe.GetMatchResultPath(tif);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            ConfigFactory.MatchResultToXmlFile(mr, path);
            return mr;
        }

        static void Report(ControlledWorkItem<ShellController> wi, Form form, string png)
        {
            var dtx = Find<DTXViewer>(form);
            Console.WriteLine("document view: " + (dtx == null ? "none" : dtx.PageCount + " pages"));
            var rv = Find<ReportViewer>(form);
            Console.WriteLine("match-result view: " + (rv == null ? "none" : rv.Bars.Count + " bars"));
            if (rv != null) foreach (var b in rv.Bars) Console.WriteLine("  " + b.Item1 + " / " + b.Item2 + ": " + b.Item3.ToString("0.00", System.Globalization.CultureInfo.InvariantCulture));
            using (var bmp = new Bitmap(form.ClientSize.Width, form.ClientSize.Height))
            {
                using (var g = Graphics.FromImage(bmp)) g.CopyFromScreen(form.PointToScreen(Point.Empty), Point.Empty, form.ClientSize);
                bmp.Save(png, ImageFormat.Png);
            }
            Console.WriteLine("screenshot: " + png);
        }

        public static T Find<T>(Control c) where T : Control
        {
            if (c is T t) return t;
            foreach (Control child in c.Controls) { var r = Find<T>(child); if (r != null) return r; }
            return null;
        }
    }

    /// <summary>The shell window: the document workspace on the left, the result workspace on the right.</summary>
    public class ShellForm : Form
    {
        public readonly DeckWorkspace DocumentWorkspace = new DeckWorkspace { Dock = DockStyle.Fill };
        public readonly DeckWorkspace ResultWorkspace = new DeckWorkspace { Dock = DockStyle.Fill };
        public ShellForm()
        {
            Text = "Configurator shell";
            ClientSize = new Size(1100, 700);
            var split = new SplitContainer { Dock = DockStyle.Fill, SplitterDistance = 700 };
            split.Panel1.Controls.Add(DocumentWorkspace);
            split.Panel2.Controls.Add(ResultWorkspace);
            Controls.Add(split);
        }
    }

    /// <summary>The work item's controller: creates the two views through the module's factory and shows them in the shell's workspaces.</summary>
    public class ShellController : WorkItemController
    {
        public IDocumentImageView DocumentView { get; private set; }
        public IMatchResultView MatchResultView { get; private set; }

        public override void Run()
        {
            DocumentView = ViewerFactory.CreateDocumentImageView(WorkItem, "document");
            MatchResultView = WorkItem.SmartParts.AddNew<MatchResultView>();
            WorkItem.Workspaces.Get("document").Show(DocumentView);
            WorkItem.Workspaces.Get("result").Show(MatchResultView);
        }

        public void ShowDocument(ViewableDocument document, Universe universe)
        {
            DocumentView.ShowDocument(document, 0);
            MatchResultView.SetDocument(universe, document.AbsoluteImagePath);
        }
    }
}
