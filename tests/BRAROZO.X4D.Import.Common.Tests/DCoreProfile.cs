/*
 * Sets up the environment the import tests run in. Create makes a temporary root holding a
 * Config.xml with three document levels that share the same nine page properties. It then
 * registers an import profile under HKLM that points a file-system connector at that root, and
 * returns the profile's registry path. Connect attaches a DCore controller to such a new profile
 * and connects it. WritePdf and WritePage make input files: a hand-built minimal PDF with one
 * labelled page per size, and a 200x120 bitmap with dark bars.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Microsoft.Win32;
using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.Import.Common.Tests
{
    /// <summary>A file-system DCore profile in a temporary root, with a document model holding the page image properties.</summary>
    internal static class DCoreProfile
    {
        public static string Create(out string root)
        {
            root = Path.Combine(Path.GetTempPath(), "imptest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "Config"));
            string props = "";
            foreach (string p in new[] { "FScanImage", "FScanPath", "FExtImage", "FExtPath", "FDocText", "RScanImage", "RExtImage", "RExtPath", "RDocText" })
                props += "<Property Name=\"" + p + "\"/>";
            File.WriteAllText(Path.Combine(root, "Config", "Config.xml"),
                "<Config><DocLevels Count=\"3\"><Level Index=\"0\">" + props + "</Level><Level Index=\"1\">" + props + "</Level><Level Index=\"2\">" + props + "</Level></DocLevels></Config>");
            // A new GUID-based name means each call registers its own profile and never reuses one
            // from an earlier run.
            string name = "T" + Guid.NewGuid().ToString("N");
            using (RegistryKey k = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Import\" + name))
            {
                k.SetValue("Connector", "ConnectorFS.Connector");
                using (RegistryKey cp = k.CreateSubKey("ConnectorProfile")) cp.SetValue("Root", root);
            }
            // The returned path has a leading backslash and the full hive name, which is the form
            // passed to Attach in Connect.
            return @"\HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\Import\" + name;
        }

        public static Controller Connect(out string root)
        {
            Controller c = new ControllerClass();
            // Create runs before Attach because Attach needs the profile path it returns, and
            // Connect is called only after Attach.
            c.Attach(Create(out root));
            c.Connect(System.Diagnostics.Process.GetCurrentProcess().Id);   // the instance names the page work folder (XFileImporter), which is the machine's: not shared with a test run beside this one
            return c;
        }

        /// <summary>A PDF with one page per size (width, height in points); page n shows the word "Pagen".</summary>
        public static string WritePdf(string file, params int[] sizes)
        {
            // Objects are numbered from 1 by list position: 1 is the catalog, 2 is the page tree,
            // and 3 is the font. Slot 2 stays empty until the kid list is known, and each page
            // then adds a content stream followed by a page object.
            var objs = new System.Collections.Generic.List<string> { "<< /Type /Catalog /Pages 2 0 R >>", "", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>" };
            string kids = "";
            // The sizes come in width, height pairs, and a trailing odd value is ignored. For
            // example, 10 values give 5 pages.
            for (int i = 0; i < sizes.Length / 2; i++)
            {
                // The label sits 20 points from the left edge and 60 points below the top. A page
                // 400 high puts it at y = 340.
                string content = "BT /F1 24 Tf 20 " + (sizes[2 * i + 1] - 60) + " Td (Page" + (i + 1) + ") Tj ET";
                objs.Add("<< /Length " + content.Length + " >>\nstream\n" + content + "\nendstream");
                // Right after the content stream is added, objs.Count equals that stream's object
                // number. After the page is added, objs.Count at the next line is the page's own
                // number, which goes into the kid list.
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " + sizes[2 * i] + " " + sizes[2 * i + 1] + "] /Resources << /Font << /F1 3 0 R >> >> /Contents " + objs.Count + " 0 R >>");
                kids += objs.Count + " 0 R ";
            }
            objs[1] = "<< /Type /Pages /Kids [" + kids + "] /Count " + sizes.Length / 2 + " >>";
            string pdf = "%PDF-1.4\n", xref = "";
            // Each xref entry is the length of the text before the object is appended, written as
            // ten digits. The 9-character header puts object 1 at offset 0000000009.
            for (int i = 0; i < objs.Count; i++) { xref += pdf.Length.ToString("D10") + " 00000 n \n"; pdf += (i + 1) + " 0 obj\n" + objs[i] + "\nendobj\n"; }
            // startxref is the final length of the objects, which is where the "xref" keyword
            // begins. Size counts the free entry 0 as well as the objects.
            File.WriteAllText(file, pdf + "xref\n0 " + (objs.Count + 1) + "\n0000000000 65535 f \n" + xref + "trailer\n<< /Size " + (objs.Count + 1) + " /Root 1 0 R >>\nstartxref\n" + pdf.Length + "\n%%EOF\n");
            return file;
        }

        /// <summary>A grey page with dark text-like bars, saved in the given format.</summary>
        public static string WritePage(string folder, string name, ImageFormat format)
        {
            string file = Path.Combine(folder, name);
            using (Bitmap b = new Bitmap(200, 120, PixelFormat.Format24bppRgb))
            {
                b.SetResolution(200, 200);
                using (Graphics g = Graphics.FromImage(b))
                {
                    g.Clear(Color.FromArgb(230, 230, 220));
                    // Draws five bars, each 150 by 6 pixels, at y = 10, 30, 50, 70 and 90 on an
                    // off-white background.
                    for (int y = 10; y < 110; y += 20) g.FillRectangle(Brushes.Black, 10, y, 150, 6);
                }
                b.Save(file, format);
            }
            return file;
        }
    }
}
