using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Threading;
using BRAROZO.X4D.Import.Configuration;
using BRAROZO.X4D.Import.Configuration.Configurations;
using Microsoft.Win32;
using Xunit;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import.Tests
{
    /// <summary>Starts the worker on the shipped FS profile over a fresh store holding a document model and one channel.</summary>
    public class WorkerTests
    {
        static readonly string Bin = Path.GetDirectoryName(new Uri(typeof(WorkerTests).Assembly.CodeBase).LocalPath);

        static string Store(Func<BasicConfiguration> channel)
        {
            string root = Path.Combine(Path.GetTempPath(), "impworker" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "Config"));
            string props = string.Concat("BatchId ClientId Subset FScanImage FScanPath FExtImage FExtPath FJpegImage FDocText ImportLocale".Split(' ').Select(p => "<Property Name=\"" + p + "\"/>"));
            File.WriteAllText(Path.Combine(root, "Config", "Config.xml"), "<Config><DocLevels Count=\"4\">"
                + string.Concat(Enumerable.Range(0, 4).Select(i => "<Level Index=\"" + i + "\">" + props + "</Level>")) + "</DocLevels></Config>");
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Import\Profile_FS"))
            {
                k.SetValue("Connector", "ConnectorFS.Connector");
                using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) cp.SetValue("Root", root);
            }
            Controller c = new ControllerClass();
            c.Attach(@"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\Profile_FS");
            c.Connect(-1);
            BasicConfiguration conf = channel();
            conf.SetPropertyValue(conf.Enabled, true);
            conf.SetPropertyValue(conf.MapId, new MapIdClass(c.Config.InstanceId));
            conf.Commit();
            new ConfigurationHandling(c.Connector.ConnectionHandle, c).AddImportConfiguration(conf);
            c.Disconnect();
            return root;
        }

        static string[] RunWorker(string root, int jobs)
        {
            string cpf = Path.Combine(root, "CommonFiles");
            string converter = Path.Combine(cpf, "Zendelor", "XDocFormat", "converter");
            Directory.CreateDirectory(converter);
            File.Copy(Path.Combine(Bin, "gsdll64.dll"), Path.Combine(converter, "gsdll64.dll"));
            string registry = Bin;
            while (!Directory.Exists(Path.Combine(registry, "stubs", "registry"))) registry = Path.GetDirectoryName(registry);
            ProcessStartInfo psi = new ProcessStartInfo("mono", "\"" + Path.Combine(Bin, "BRAROZO.X4D.Import.exe") + "\" /profile=Profile_FS /NOGUI") { UseShellExecute = false };
            psi.EnvironmentVariables["MONO_REGISTRY_PATH"] = Path.Combine(registry, "stubs", "registry");
            psi.EnvironmentVariables["ZENDELOR_DCORE_ROOT"] = root;
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            psi.EnvironmentVariables["CommonProgramFiles(x86)"] = cpf;
            string qwfc = Path.Combine(root, "Queues", "QWFC");
            using (Process worker = Process.Start(psi))
            {
                for (int i = 0; i < 120 && (!Directory.Exists(qwfc) || Directory.GetFiles(qwfc, "*.xml").Length < jobs); i++) Thread.Sleep(500);
                File.WriteAllText(Path.Combine(root, "disconnect.all"), "");
                if (!worker.WaitForExit(30000)) worker.Kill();
            }
            return Directory.Exists(qwfc) ? Directory.GetFiles(qwfc, "*.xml") : new string[0];
        }

        static void Page(string file, int width, int height)
        {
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
            string doc = Path.Combine(input, "Data", "B1", "U00000001", "D00000001");
            Directory.CreateDirectory(doc);
            Directory.CreateDirectory(Path.Combine(input, "Signal"));
            Page(Path.Combine(doc, "P00000001FX.tif"), 60, 40);
            File.WriteAllText(Path.Combine(input, "Data", "B1", "para.dat"), "<BatchId>B1</BatchId>\r\n");
            File.WriteAllText(Path.Combine(input, "Signal", "B1.scanned"), "");
            string root = Store(() => { var s = new StandardImportConfig("std"); s.SetPropertyValue(s.ImportPath, new DirectoryInfo(input)); return s; });

            Assert.Single(RunWorker(root, 1));
            Assert.True(File.Exists(Path.Combine(input, "Signal", "B1.imported")));
            string batch = File.ReadAllText(Directory.GetFiles(Path.Combine(root, "Documents"))[0]);
            Assert.Contains("FScanImage", batch);
            Assert.Contains("B1", batch);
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
            string pdf = "%PDF-1.4\n"; string xref = "";
            for (int i = 0; i < objs.Length; i++) { xref += pdf.Length.ToString("D10") + " 00000 n \n"; pdf += (i + 1) + " 0 obj\n" + objs[i] + "\nendobj\n"; }
            pdf += "xref\n0 5\n0000000000 65535 f \n" + xref + "trailer\n<< /Size 5 /Root 1 0 R >>\nstartxref\n" + pdf.Length + "\n%%EOF\n";
            File.WriteAllText(Path.Combine(input, "doc1.pdf"), pdf);
            string root = Store(() => { var p = new PlainFolderConfig("plain"); p.SetPropertyValue(p.ImportPath, new DirectoryInfo(input)); p.SetPropertyValue(p.SignalCreationWaitTime, 0); return p; });

            Assert.Equal(2, RunWorker(root, 2).Length);
            Assert.True(File.Exists(Path.Combine(input, "scan1.imported")));
            Assert.True(File.Exists(Path.Combine(input, "doc1.imported")));
        }
    }
}
