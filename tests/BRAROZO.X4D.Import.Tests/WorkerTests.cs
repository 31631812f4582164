/*
 * Runs the import worker as a separate mono process against a throwaway store, then checks what it
 * left behind. Store builds the store: a four-level document model, a registry profile pointing at
 * the root and one committed channel. RunWorker starts the worker on that root, waits until the
 * QWFC queue holds the expected number of job files and stops it through disconnect.all. Each test
 * first lays out its input (standard batch folders, plain files, mail folders or an add-in's
 * orders). It then asserts on queue jobs, on signal files and on the stored documents, which Pages
 * and Documents read back.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Xml.Linq;
using BitMiracle.LibTiff.Classic;
using BRAROZO.X4D.DOCTEXT;
using BRAROZO.X4D.Import.Common.Tests;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration;
using BRAROZO.X4D.Import.Configuration.Configurations;
using Microsoft.Win32;
using Xunit;
using Zendelor.DCore.Interop;
using Zendelor.WOM.Interop;

namespace BRAROZO.X4D.Import.Tests
{
    /// <summary>Starts the worker on the shipped FS profile over a fresh store holding a document model and one channel.</summary>
    public class WorkerTests
    {
        /// <summary>
        /// Folder of the test assembly; the worker executable and gsdll64.dll are taken from here.
        /// </summary>
        static readonly string Bin = Path.GetDirectoryName(new Uri(typeof(WorkerTests).Assembly.CodeBase).LocalPath);
        // The workers' instance (map id): its page work folder (XFileImporter) is the machine's, so a test run beside this one must not share it.
        static readonly int Instance = Process.GetCurrentProcess().Id;

        /// <summary>A store holding one channel for the given profile; signal, if given, is the import signal a stopped run left ({0} = the channel's id).</summary>
        static string Store(Func<BasicConfiguration> channel, string profile = "Profile_FS", string signal = null, Action<Controller, string> setup = null)
        {
            string root = Path.Combine(Path.GetTempPath(), "impworker" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "Config"));
            // All four levels get the same twelve properties, so a channel may write any of them
            // at any level.
            string props = string.Concat("BatchId ClientId Subset FScanImage FScanPath FExtImage FExtPath FJpegImage FDocText ImportLocale Subject OriginalMessage".Split(' ').Select(p => "<Property Name=\"" + p + "\"/>"));
            File.WriteAllText(Path.Combine(root, "Config", "Config.xml"), "<Config><DocLevels Count=\"4\">"
                + string.Concat(Enumerable.Range(0, 4).Select(i => "<Level Index=\"" + i + "\">" + props + "</Level>")) + "</DocLevels></Config>");
            // Only the name Profile_WOM selects the WOM connector; every other profile name gets
            // the FS connector, and both point at root.
            bool wom = profile == "Profile_WOM";
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Import\" + profile))
            {
                k.SetValue("Connector", wom ? "ConnectorWOM.Connector" : "ConnectorFS.Connector");
                k.SetValue("ConnectorType", wom ? "WOM" : "FS");
                using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) cp.SetValue("Root", root);
            }
            Controller c = new ControllerClass();
            c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\" + profile);
            // The channel below is bound to the instance id this connection reports, and the
            // worker is later started with the same /mapid.
            c.Connect(Instance);
            // The channel is built only now, after the controller is connected, which is why
            // callers pass a factory rather than a ready configuration.
            BasicConfiguration conf = channel();
            conf.SetPropertyValue(conf.Enabled, true);
            conf.SetPropertyValue(conf.MapId, new MapIdClass(c.Config.InstanceId));
            conf.Commit();
            new ConfigurationHandling(c.Connector.ConnectionHandle, c).AddImportConfiguration(conf);
            // The {0} in signal becomes the channel's id, and the text is stored as global
            // parameter ImportSignal plus the instance id, as a run stopped in mid-import would
            // leave it.
            if (signal != null) c.Config.SetGlobalParameter("ImportSignal" + c.Config.InstanceId, string.Format(signal, conf.Id));
            // setup runs while the controller is still connected, so it can change the
            // configuration through c and place files under root.
            if (setup != null) setup(c, root);
            // Disconnects before returning; the worker opens the store on its own connection.
            c.Disconnect();
            return root;
        }

        static string[] RunWorker(string root, int jobs, string profile = "Profile_FS", Action whileRunning = null)
        {
            // The worker is given CommonFiles below root as its common program files folder, so it
            // finds this copy of the Ghostscript DLL under Zendelor/XDocFormat/converter.
            // File.Copy throws if the file is already there, so RunWorker runs once per root.
            string cpf = Path.Combine(root, "CommonFiles");
            string converter = Path.Combine(cpf, "Zendelor", "XDocFormat", "converter");
            Directory.CreateDirectory(converter);
            File.Copy(Path.Combine(Bin, "gsdll64.dll"), Path.Combine(converter, "gsdll64.dll"));
            // Climbs from the bin folder to the first ancestor holding stubs/registry, which mono
            // then uses as its file-based registry.
            string registry = Bin;
            while (!Directory.Exists(Path.Combine(registry, "stubs", "registry"))) registry = Path.GetDirectoryName(registry);
            // The /mapid value is the same process id Store connected with, so the worker serves
            // the channel Store committed.
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "BRAROZO.X4D.Import.exe") + "\" /profile=" + profile + " /NOGUI /mapid=" + Instance) { UseShellExecute = false };
            psi.EnvironmentVariables["MONO_REGISTRY_PATH"] = Path.Combine(registry, "stubs", "registry");
            psi.EnvironmentVariables["ZENDELOR_DCORE_ROOT"] = root;
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            psi.EnvironmentVariables["CommonProgramFiles(x86)"] = cpf;
            string qwfc = Path.Combine(root, "Queues", "QWFC");
            using (Process worker = Process.Start(psi))
            {
                // When a callback is given, disconnect.all is written in finally, so the worker is
                // told to stop even when the callback's assertions throw; the queue wait below
                // then only counts what was already produced.
                try { if (whileRunning != null) whileRunning(); }
                finally { if (whileRunning != null) File.WriteAllText(Path.Combine(root, "disconnect.all"), ""); }
                // Waits at most 120 × 500 ms = 60 s for at least jobs job files; if too few arrive
                // the wait just ends, and the caller's assertion fails.
                for (int i = 0; i < 120 && (!Directory.Exists(qwfc) || Directory.GetFiles(qwfc, "*.xml").Length < jobs); i++) Thread.Sleep(500);
                File.WriteAllText(Path.Combine(root, "disconnect.all"), "");
                // The worker gets 30 s to exit after the stop file, and is killed if it has not.
                if (!worker.WaitForExit(30000)) worker.Kill();
            }
            // A worker that queued nothing yields an empty array rather than an exception.
            return Directory.Exists(qwfc) ? Directory.GetFiles(qwfc, "*.xml") : new string[0];
        }

        static void Page(string file, int width, int height)
        {
            // A white page with a black bar 4 pixels high and half the page wide at (5,5), for
            // example 30 × 4 on a 60 × 40 page, saved as TIFF.
            using (Bitmap b = new Bitmap(width, height, PixelFormat.Format24bppRgb))
            {
                using (Graphics g = Graphics.FromImage(b)) { g.Clear(Color.White); g.FillRectangle(Brushes.Black, 5, 5, width / 2, 4); }
                b.Save(file, ImageFormat.Tiff);
            }
        }

        [Fact]
        public void Worker_ImportsStandardBatchFolderIntoQWFC()
        {
            string input = Path.Combine(Path.GetTempPath(), "stdin" + Guid.NewGuid().ToString("N"));
            // Standard layout: Data/<batch>/U…/D…/P…FX.tif for one page, para.dat with the batch's
            // tags, and Signal/<batch>.scanned to mark the batch ready.
            string doc = Path.Combine(input, "Data", "B1", "U00000001", "D00000001");
            Directory.CreateDirectory(doc);
            Directory.CreateDirectory(Path.Combine(input, "Signal"));
            Page(Path.Combine(doc, "P00000001FX.tif"), 60, 40);
            File.WriteAllText(Path.Combine(input, "Data", "B1", "para.dat"), "<BatchId>B1</BatchId>\r\n");
            File.WriteAllText(Path.Combine(input, "Signal", "B1.scanned"), "");
            string root = Store(() => { var s = new StandardImportConfig("std"); s.SetPropertyValue(s.ImportPath, new DirectoryInfo(input)); return s; });

            Assert.Single(RunWorker(root, 1));
            // After import the scanned signal is answered with B1.imported in Signal.
            Assert.True(File.Exists(Path.Combine(input, "Signal", "B1.imported")));
            string batch = File.ReadAllText(Directory.GetFiles(Path.Combine(root, "Documents"))[0]);
            Assert.Contains("FScanImage", batch);
            Assert.Contains("B1", batch);
        }

        [Fact]
        public void Worker_ImportsStandardBatchFolderHoldingItsOwnSignal()
        {
            string input = StdBatch(Path.Combine(Path.GetTempPath(), "sigin" + Guid.NewGuid().ToString("N")), "B1", "scanned");
            // The signal moves into the batch folder and ImportPath points at Data itself, so the
            // imported signal is then expected in Data/B1 as well.
            File.Move(Path.Combine(input, "Signal", "B1.scanned"), Path.Combine(input, "Data", "B1", "B1.scanned"));
            string root = Store(() => { var s = StdChannel(Path.Combine(input, "Data")); s.SetPropertyValue(s.SignalInBatchFolder, true); return s; });

            Assert.Single(RunWorker(root, 1));
            Assert.True(File.Exists(Path.Combine(input, "Data", "B1", "B1.imported")));
        }

        [Fact]
        public void Worker_ImportsPlainFolderOfTiffAndPdfIntoQWFC()
        {
            string input = Path.Combine(Path.GetTempPath(), "plainin" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(input);
            Page(Path.Combine(input, "scan1.tif"), 60, 40);
            string content = "0 0 0 rg 2 2 10 5 re f";
            string[] objs = { "<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 20 15] /Contents 4 0 R >>", "<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream" };
            // Builds a one-page PDF by hand. Each xref entry is its object's byte offset, taken as
            // pdf.Length before the object is appended, which holds because every character is
            // ASCII. startxref is the offset of the xref keyword, and the page is 20 × 15 points
            // with one filled rectangle.
            string pdf = "%PDF-1.4\n"; string xref = "";
            for (int i = 0; i < objs.Length; i++) { xref += pdf.Length.ToString("D10") + " 00000 n \n"; pdf += (i + 1) + " 0 obj\n" + objs[i] + "\nendobj\n"; }
            pdf += "xref\n0 5\n0000000000 65535 f \n" + xref + "trailer\n<< /Size 5 /Root 1 0 R >>\nstartxref\n" + pdf.Length + "\n%%EOF\n";
            File.WriteAllText(Path.Combine(input, "doc1.pdf"), pdf);
            string root = Store(() => { var p = new PlainFolderConfig("plain"); p.SetPropertyValue(p.ImportPath, new DirectoryInfo(input)); p.SetPropertyValue(p.SignalCreationWaitTime, 0); return p; });

            // Each file becomes a batch of its own, giving two jobs, and each file gets a
            // <name>.imported file beside it.
            Assert.Equal(2, RunWorker(root, 2).Length);
            Assert.True(File.Exists(Path.Combine(input, "scan1.imported")));
            Assert.True(File.Exists(Path.Combine(input, "doc1.imported")));
        }

        /// <summary>The pages of the batches in QWFC, in document order.</summary>
        static List<SuperDoc> Pages(string root)
        {
            // Reads through the Profile_FS registry key, which the latest Store call pointed at
            // this test's root.
            Controller c = new ControllerClass();
            c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\Profile_FS");
            c.Connect(-1);
            List<SuperDoc> pages = new List<SuperDoc>();
            Action<SuperDoc> collect = null;
            // The recursion descends to level 0 and adds those documents in child order, so within
            // each job the pages come in document order.
            collect = d => { if (d.Level == 0) pages.Add(d); else for (int i = 0; i < d.Children.Count; i++) collect(d.Children[i]); };
            foreach (string job in Directory.GetFiles(Path.Combine(root, "Queues", "QWFC"), "*.xml"))
                collect(c.GetSuperDoc(3, (string)XElement.Load(job).Attribute("DocId")));
            return pages;
        }

        [Fact]
        public void Worker_ImportsPdfPagesInOrderWithTextAndDeletesTheFileAfterImport()
        {
            string input = Path.Combine(Path.GetTempPath(), "pdfin" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(input);
            // The written file is expected to yield five pages whose text layers read Page1 to
            // Page5.
            string pdf = DCoreProfile.WritePdf(Path.Combine(input, "five.pdf"), 300, 400, 500, 300, 200, 200, 612, 792, 400, 250);
            string root = Store(() =>
            {
                var p = new PlainFolderConfig("plain") { ClientId = 1 };   // the runtime's client, as the configurator stores it
                p.SetPropertyValue(p.ImportPath, new DirectoryInfo(input));
                p.SetPropertyValue(p.SignalCreationWaitTime, 0);
                // With AfterImport the PDF is removed once imported, which the final assertion
                // checks as an empty input folder.
                p.SetPropertyValue(p.DeleteMode, DeleteMode.AfterImport);
                return p;
            });

            Assert.Single(RunWorker(root, 1));
            List<SuperDoc> pages = Pages(root);
            Assert.Equal(5, pages.Count);
            for (int i = 0; i < 5; i++)
            {
                DOCText text = new DOCText();
                // FDocText holds each page's text as a buffer that DOCText parses; each page must
                // carry exactly one word.
                text.LoadFromBuffer((byte[])pages[i].get_UserProperty("FDocText"));
                Assert.Equal("Page" + (i + 1), text.Pages.Single().Lines.SelectMany(l => l.Words).Single().Value);
            }
            Assert.Empty(Directory.GetFiles(input));
        }

        [Fact]
        public void Worker_ReformatsAMultiFrameScanIntoReadableLzwPages()
        {
            string input = StdBatch(Path.Combine(Path.GetTempPath(), "refin" + Guid.NewGuid().ToString("N")), "B1", "scanned");
            // Overwrites the page StdBatch wrote with three uncompressed RGB frames; frame f is
            // (40 + 10f) × 30 with every byte 80f, giving widths 40, 50, 60 and grey levels 0, 80,
            // 160.
            using (Tiff t = Tiff.Open(Path.Combine(input, "Data", "B1", "U00000001", "D00000001", "P00000001FX.tif"), "w"))
                for (int f = 0; f < 3; f++)
                {
                    t.SetField(TiffTag.IMAGEWIDTH, 40 + 10 * f);
                    t.SetField(TiffTag.IMAGELENGTH, 30);
                    t.SetField(TiffTag.SAMPLESPERPIXEL, 3);
                    t.SetField(TiffTag.BITSPERSAMPLE, 8);
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
                    t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                    // One strip holds all 30 rows of a frame.
                    t.SetField(TiffTag.ROWSPERSTRIP, 30);
                    t.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
                    for (int y = 0; y < 30; y++) t.WriteScanline(Enumerable.Repeat((byte)(80 * f), 3 * (40 + 10 * f)).ToArray(), y);
                    t.WriteDirectory();
                }
            // With ReformatImages on, the three frames are expected back as three pages, each
            // re-encoded as LZW and keeping its own width and grey level.
            string root = Store(() => { var s = StdChannel(input); s.SetPropertyValue(s.ReformatImages, true); return s; });

            Assert.Single(RunWorker(root, 1));
            List<SuperDoc> pages = Pages(root);
            Assert.Equal(3, pages.Count);
            for (int f = 0; f < 3; f++)
            {
                byte[] scan = (byte[])pages[f].get_UserProperty("FScanImage");
                // LibTiff reads the stored bytes from memory to get the compression tag of the
                // first directory.
                using (Tiff t = Tiff.ClientOpen("scan", "r", new MemoryStream(scan), new TiffStream()))
                    Assert.Equal(Compression.LZW, (Compression)t.GetField(TiffTag.COMPRESSION)[0].ToInt());
                using (Bitmap b = new Bitmap(new MemoryStream(scan)))
                {
                    Assert.Equal(40 + 10 * f, b.Width);
                    Assert.Equal(80 * f, b.GetPixel(5, 5).R);
                }
            }
        }

        /// <summary>A standard batch folder Data/&lt;name&gt; of one page with its signal file; returns the input root.</summary>
        static string StdBatch(string input, string name, string signal)
        {
            string doc = Path.Combine(input, "Data", name, "U00000001", "D00000001");
            Directory.CreateDirectory(doc);
            Directory.CreateDirectory(Path.Combine(input, "Signal"));
            Page(Path.Combine(doc, "P00000001FX.tif"), 60, 40);
            File.WriteAllText(Path.Combine(input, "Data", name, "para.dat"), "<BatchId>" + name + "</BatchId>\r\n");
            File.WriteAllText(Path.Combine(input, "Signal", name + "." + signal), "");
            // Returning the input root lets calls nest, so several batches share one input, as in
            // the delete and trash tests.
            return input;
        }

        static StandardImportConfig StdChannel(string input)
        {
            var s = new StandardImportConfig("std");
            s.SetPropertyValue(s.ImportPath, new DirectoryInfo(input));
            return s;
        }

        static string Documents(string root)
        {
            // Concatenates every file under Documents, so text can be searched however the store
            // splits its documents into files.
            return string.Concat(Directory.GetFiles(Path.Combine(root, "Documents"), "*", SearchOption.AllDirectories).Select(File.ReadAllText));
        }

        [Fact]
        public void Worker_ImportAddInBuildsABatchOfPagesThroughItsComponent()
        {
            // The channel names the add-in Orders; setup deploys it and registers it before the
            // worker starts.
            string root = Store(() => { var v = new VSTAAddInConfig("orders"); v.SetPropertyValue(v.addin, "Orders"); return v; }, setup: (c, r) =>
            {
                // this test assembly deployed as the import add-in "Orders" (OrdersAddIn.cs) for the worker's role
                string deployed = Path.Combine(r, "AddIns", "Import", "Orders", "X4DOrdersAddIn.dll");
                Directory.CreateDirectory(Path.GetDirectoryName(deployed));
                // The running test assembly itself is copied, so OrdersImportApp is the code the
                // worker loads.
                File.Copy(typeof(OrdersImportApp).Assembly.Location, deployed);
                Directory.CreateDirectory(Path.Combine(r, "Config", "UserTables"));
                File.WriteAllText(Path.Combine(r, "Config", "UserTables", "VSTADebugging.xml"), "<Table />");   // the debug hosts' table
                var repository = new Zendelor.LibDGraph2.Interop.DGraphClass();
                // The entry is registered for the controller's component role and saved under an
                // AddIns node of a fresh graph.
                var orders = new Zendelor.AddIn.AddInManager.AddInEntry(Zendelor.AddIn.AddInManager.EAddInType.Import, "Orders");
                orders.AddRole(c.ComponentRole);
                orders.SaveToCustomNode(repository.Root.CreateChild("AddIns"));
                var cid = c.Config.CID;
                // The graph becomes the VSTA custom node of the base configuration, and the CID is
                // assigned back through the config's setter.
                cid.BaseConfiguration.set_CustomNode("VSTA", repository);
                c.Config.CID = cid;
            });
            string order = Path.Combine(root, "Orders", "O1");
            Directory.CreateDirectory(order);
            Page(Path.Combine(order, "1.tif"), 60, 40);
            Page(Path.Combine(order, "2.tif"), 80, 40);
            // The bytes are read before the run because the add-in moves O1 to ImportedO1 under
            // root after building its batch.
            byte[][] images = { File.ReadAllBytes(Path.Combine(order, "1.tif")), File.ReadAllBytes(Path.Combine(order, "2.tif")) };

            Assert.Single(RunWorker(root, 1));
            Controller store = new ControllerClass();
            store.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\Profile_FS");
            store.Connect(-1);
            // Exactly one document file is expected; it is loaded at level 3 as the batch.
            SuperDoc batch = store.GetSuperDoc(3, Directory.GetFiles(Path.Combine(root, "Documents"), "*.xml").Single());
            Assert.Equal("O1", batch.get_UserProperty("BatchId"));
            // Batch, first child, first child mirrors the add-in's CreateChild().CreateChild();
            // the pages below come in its sorted file order, 1.tif then 2.tif.
            SuperDoc[] pages = batch.Children[0].Children[0].Children.Cast<SuperDoc>().ToArray();
            Assert.Equal(images, pages.Select(p => (byte[])p.get_UserProperty("FScanImage")));
            // FScanPath keeps the file's path under O1 as it was when assigned, before the folder
            // moved.
            Assert.EndsWith(Path.Combine("O1", "2.tif"), (string)pages[1].get_UserProperty("FScanPath"));
            store.Disconnect();
            // The add-in's SendLogMessage text must appear in the single log file under root.
            Assert.Contains("Order O1: 2 pages", File.ReadAllText(Directory.GetFiles(Path.Combine(root, "Log"), "*.log").Single()));
        }

        [Fact]
        public void Worker_ImportsMailBatchIntoQWFC()
        {
            string input = Path.Combine(Path.GetTempPath(), "mailin" + Guid.NewGuid().ToString("N"));
            string mail = Path.Combine(input, "Data", "M1");
            Directory.CreateDirectory(Path.Combine(mail, "original"));
            Directory.CreateDirectory(Path.Combine(input, "Signal"));
            // Mail.ind carries the header lines and Mail.msg the original message, and the
            // .converted signal marks the folder ready.
            File.WriteAllText(Path.Combine(mail, "Mail.ind"), "From: Alice <alice@example.org>\r\nTo: import@example.org\r\nCc:\r\nSubject: Invoice 42\r\n");
            File.WriteAllText(Path.Combine(mail, "Mail.msg"), "the original message");
            Page(Path.Combine(mail, "invoice.tif"), 60, 40);
            File.WriteAllText(Path.Combine(input, "Signal", "M1.converted"), "");
            string root = Store(() => { var m = new XMailFetcherConfig("mail"); m.SetPropertyValue(m.ImportPath, new DirectoryInfo(input)); return m; });

            Assert.Single(RunWorker(root, 1));
            Assert.True(File.Exists(Path.Combine(input, "Signal", "M1.imported")));
            string docs = Documents(root);
            Assert.Contains("Invoice 42", docs);
            // The original message must appear in the documents Base64-encoded.
            Assert.Contains(Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes("the original message")), docs);
            Assert.Contains("FScanImage", docs);
        }

        [Fact]
        public void Worker_ImportsMailWhoseIndexHasMoreThanTheSixHeaderLines()
        {
            string input = Path.Combine(Path.GetTempPath(), "mail7in" + Guid.NewGuid().ToString("N"));
            string mail = Path.Combine(input, "Data", "M1");
            Directory.CreateDirectory(mail);
            Directory.CreateDirectory(Path.Combine(input, "Signal"));
            // Seven header lines, with no original folder and no Mail.msg; the subject must still
            // come through.
            File.WriteAllText(Path.Combine(mail, "Mail.ind"), "From: alice@example.org\r\nTo: import@example.org\r\nCc:\r\nSubject: Invoice 43\r\nReceived: today\r\nDate: today\r\nX-Mailer: mua\r\n");
            Page(Path.Combine(mail, "invoice.tif"), 60, 40);
            File.WriteAllText(Path.Combine(input, "Signal", "M1.converted"), "");
            string root = Store(() => { var m = new XMailFetcherConfig("mail"); m.SetPropertyValue(m.ImportPath, new DirectoryInfo(input)); return m; });

            Assert.Single(RunWorker(root, 1));
            Assert.Contains("Invoice 43", Documents(root));
        }

        [Fact]
        public void Worker_DeletesBatchesMarkedForDeletion()
        {
            // Nested StdBatch calls place B0 with a delete signal and B1 with a scanned one in the
            // same input; only B1 produces a job.
            string input = StdBatch(StdBatch(Path.Combine(Path.GetTempPath(), "delin" + Guid.NewGuid().ToString("N")), "B0", "delete"), "B1", "scanned");
            string root = Store(() => StdChannel(input));

            Assert.Single(RunWorker(root, 1));
            // B0's folder and signal are removed, while B1's data folder stays after its import.
            Assert.False(Directory.Exists(Path.Combine(input, "Data", "B0")));
            Assert.False(File.Exists(Path.Combine(input, "Signal", "B0.delete")));
            Assert.True(Directory.Exists(Path.Combine(input, "Data", "B1")));
        }

        [Fact]
        public void Worker_RollsBackBatchLeftInImportAndImportsIt()
        {
            string input = StdBatch(Path.Combine(Path.GetTempPath(), "rbin" + Guid.NewGuid().ToString("N")), "B1", "importing");
            // The store holds a leftover import signal for B1 with {0} set to this channel's id,
            // and B1's signal file still reads importing.
            string root = Store(() => StdChannel(input), signal: "B1\t2\t{0}\t\t-1\t-1");

            Assert.Single(RunWorker(root, 1));
            Assert.True(File.Exists(Path.Combine(input, "Signal", "B1.imported")));
            // importing is replaced by imported, not left next to it.
            Assert.False(File.Exists(Path.Combine(input, "Signal", "B1.importing")));
        }

        [Fact]
        public void Worker_DropsASignalLeftInImportByADeletedChannelAndImports()
        {
            string input = StdBatch(Path.Combine(Path.GetTempPath(), "gonein" + Guid.NewGuid().ToString("N")), "B1", "scanned");
            // The leftover signal names B0 with 999 where the channel id would go; the scanned B1
            // must still be imported.
            string root = Store(() => StdChannel(input), signal: "B0\t2\t999\t\t-1\t-1");

            Assert.Single(RunWorker(root, 1));
            Assert.True(File.Exists(Path.Combine(input, "Signal", "B1.imported")));
        }

        [Fact]
        public void Worker_SendsNoImportedBatchToTrashWhenTheNextOneFails()
        {
            string input = StdBatch(StdBatch(Path.Combine(Path.GetTempPath(), "trin" + Guid.NewGuid().ToString("N")), "B1", "scanned"), "B2", "scanned");
            // B2's para.dat holds no tag line, so B2 fails while B1 is imported as usual.
            File.WriteAllText(Path.Combine(input, "Data", "B2", "para.dat"), "not a tag line\r\n");
            string root = Store(() => StdChannel(input));

            Assert.Single(RunWorker(root, 1));
            // import_error may appear only after B1's job, so it is polled for up to 40 × 250 ms =
            // 10 s.
            for (int i = 0; i < 40 && !File.Exists(Path.Combine(input, "Signal", "B2.import_error")); i++) Thread.Sleep(250);
            Assert.True(File.Exists(Path.Combine(input, "Signal", "B2.import_error")));
            string trash = Path.Combine(root, "Queues", "QTrash");
            // Passes when QTrash is missing or holds no job: B2's failure must not send the
            // already imported B1 there.
            Assert.False(Directory.Exists(trash) && Directory.GetFiles(trash, "*.xml").Length > 0);
        }

        [Fact]
        public void Worker_ServesRemoteControlOverItsQueuesWithTheWomProfile()
        {
            string input = StdBatch(Path.Combine(Path.GetTempPath(), "rcin" + Guid.NewGuid().ToString("N")), "B1", "scanned");
            File.AppendAllText(Path.Combine(input, "Data", "B1", "para.dat"), "<ClientId>1</ClientId>\r\n");   // outside FS mode a batch names its client
            // With AutoRun off the batch waits until the remote client asks for it; Profile_WOM
            // gives the store the WOM connector.
            string root = Store(() => { var s = StdChannel(input); s.SetPropertyValue(s.AutoRun, false); return s; }, "Profile_WOM");
            // The test process gets the same root for the interop calls below as the worker has in
            // its environment.
            Environment.SetEnvironmentVariable("ZENDELOR_DCORE_ROOT", root);
            var finished = new List<Control.Controller.BatchImportSuccessState>();
            string[] jobs = RunWorker(root, 1, "Profile_WOM", () =>
            {
                TCONNECTIONINFO info = new TCONNECTIONINFO();
                // Opens a connection as ImportConsole; info.lId identifies it in the repository
                // and controller calls that follow.
                new Access().OpenConnection(Environment.MachineName, "ImportConsole", "1", 0, 0, ref info);
                string listening = null;
                for (int i = 0; i < 120 && listening == null; i++)
                {
                    TQUEUEINFO[] queues = null;
                    new ConfigurationRepositoryClass().GetQueueList(info.lId, ref queues);
                    // The worker's listening queue is found by its WomComm|Import| prefix and
                    // polled for up to 60 s; the rest of its name is what Register takes.
                    listening = queues.Select(q => q.sName).FirstOrDefault(n => n.StartsWith("WomComm|Import|"));
                    if (listening == null) Thread.Sleep(500);
                }
                Control.ClientInstanceController client = new Control.Controller(info.lId).Register(listening.Substring("WomComm|Import|".Length));
                ManualResetEvent attached = new ManualResetEvent(false);
                client.Attached += (s, e) => attached.Set();
                // Progress can arrive on another thread than the polling below, so finished is
                // filled under a lock.
                client.Progress += (s, e) => { if (e.IsFinished) lock (finished) finished.Add(e.SuccessState); };
                client.Attach();
                Assert.True(attached.WaitOne(60000));
                // The call runs on a task with a 60 s wait, so a stalled worker fails the test
                // instead of blocking it.
                Task<BatchList> list = Task.Run(() => client.GetListOfBatches());
                Assert.True(list.Wait(60000));
                Assert.Equal(1, list.Result.Count);
                // The listed id ends in |B1 after the channel part, matching the batch folder
                // name.
                Assert.EndsWith("|B1", list.Result[0].Id);
                client.ImportBatch(list.Result[0].Id);
                string qwfc = Path.Combine(root, "Queues", "QWFC");
                for (int i = 0; i < 120 && (!Directory.Exists(qwfc) || Directory.GetFiles(qwfc, "*.xml").Length == 0); i++) Thread.Sleep(500);
                for (int i = 0; i < 40 && finished.Count < 2; i++) Thread.Sleep(500);   // the worker reports IMPORTED, then NONE
            });

            Assert.Single(jobs);
            Assert.True(File.Exists(Path.Combine(input, "Signal", "B1.imported")));
            Assert.Equal(Control.Controller.BatchImportSuccessState.Success, finished.Last());   // a console keeping the last state sees the success
        }
    }
}
