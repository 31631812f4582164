/*
 * Integration tests for the import components, each running against its own profile in a fresh
 * temporary root from DCoreProfile. XFileImporter is checked turning TIFF files, byte buffers and
 * PDFs into page children whose image, path and text live in user properties. Other tests cover
 * the script objects, which commit a batch into a queue folder, and Signal state, which outlives
 * its instances. The rest cover License, the image filters applied to a paletted bitmap, and enum
 * spellings that share a value. Script objects find the controller through the static
 * Globals.mController, so those tests set it first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BRAROZO.X4D.DOCTEXT;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using BRAROZO.X4D.Import.XImportExtension;
using Xunit;
using Zendelor.DCore.Interop;
using Zendelor.Import.Interop;

namespace BRAROZO.X4D.Import.Common.Tests
{
    public class ImportCommonTests
    {
        /// <summary>
        /// Collects log messages in memory so Import can be constructed without any real logging
        /// target.
        /// </summary>
        class Talk : ITalk
        {
            public List<string> Lines = new List<string>();
            public void SendLogMessage(string Msg) { Lines.Add(Msg); }
        }

        /// <summary>
        /// Decodes an image from the byte array stored in the named user property of a page.
        /// </summary>
        static Bitmap Page(SuperDoc d, string property) { return new Bitmap(new MemoryStream((byte[])d.get_UserProperty(property))); }

        [Fact]
        public void XFileImporter_ImportsTiffFileAsBinaryPageWithColourTwin()
        {
            string root;
            Controller c = DCoreProfile.Connect(out root);
            string tif = DCoreProfile.WritePage(root, "page.tif", ImageFormat.Tiff);
            SuperDoc doc = c.CreateSuperDoc().CreateChild();
            using (XFileImporter importer = new XFileImporter())
            {
                importer.Initialize(c);
                // Asks for both a TIFF scan and an external JPEG. The result must be a single page
                // whose FScanImage is CCITT G4, whose FExtImage keeps the 200-pixel width, and
                // whose FScanPath holds the source path.
                importer.ImportPages(tif, XFileTypes.FrontTIFF | XFileTypes.FrontEXTJPEG, doc, true);
            }
            Assert.Equal(1, doc.Children.Count);
            SuperDoc page = doc.Children[0];
            // Opens the stored bytes as an in-memory TIFF only to read the compression tag.
            using (var scan = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("scan", "r", new MemoryStream((byte[])page.get_UserProperty("FScanImage")), new BitMiracle.LibTiff.Classic.TiffStream()))
                Assert.Equal(BitMiracle.LibTiff.Classic.Compression.CCITTFAX4, (BitMiracle.LibTiff.Classic.Compression)scan.GetField(BitMiracle.LibTiff.Classic.TiffTag.COMPRESSION)[0].ToInt());
            using (Bitmap colour = Page(page, "FExtImage")) Assert.Equal(200, colour.Width);
            Assert.Equal(tif, page.get_UserProperty("FScanPath"));
        }

        [Fact]
        public void XFileImporter_OverlaysBufferOnTheExistingPageWhenNotAppending()
        {
            string root;
            Controller c = DCoreProfile.Connect(out root);
            string tif = DCoreProfile.WritePage(root, "page.tif", ImageFormat.Tiff);
            SuperDoc doc = c.CreateSuperDoc().CreateChild();
            using (XFileImporter importer = new XFileImporter())
            {
                importer.Initialize(c);
                importer.ImportPages(tif, XFileTypes.FrontTIFF, doc, true);
                // The first call appends and creates a page. The second passes the file's bytes
                // with appending off, and the child count staying at 1 shows it wrote onto the
                // existing page.
                importer.ImportPages(File.ReadAllBytes(tif), XFileTypes.FrontTIFF, doc, false);
            }
            Assert.Equal(1, doc.Children.Count);
        }

        [Fact]
        public void XFileImporter_ImportsPdfPagesInOrderWithTheirTextLayer()
        {
            string root;
            Controller c = DCoreProfile.Connect(out root);
            // Builds a converter folder under root/cf that holds the gsdll64.dll found beside the
            // importer assembly. The next line points CommonProgramFiles(x86) at root/cf, so any
            // lookup through that variable lands in the temporary tree.
            string converter = Path.Combine(root, "cf", "Zendelor", "XDocFormat", "converter");
            Directory.CreateDirectory(converter);
            File.Copy(Path.Combine(Path.GetDirectoryName(typeof(XFileImporter).Assembly.Location), "gsdll64.dll"), Path.Combine(converter, "gsdll64.dll"));
            Environment.SetEnvironmentVariable("CommonProgramFiles(x86)", Path.Combine(root, "cf"));
            // Five pages of 300x400, 500x300, 200x200, 612x792 and 400x250 points mix portrait,
            // landscape and square shapes.
            string pdf = DCoreProfile.WritePdf(Path.Combine(root, "five.pdf"), 300, 400, 500, 300, 200, 200, 612, 792, 400, 250);
            SuperDoc doc = c.CreateSuperDoc().CreateChild();
            using (XFileImporter importer = new XFileImporter())
            {
                importer.Initialize(c);
                importer.ExtractText = true;
                importer.ImportPages(pdf, XFileTypes.FrontTIFF, doc, true);
            }
            Assert.Equal(5, doc.Children.Count);
            for (int i = 0; i < 5; i++)
            {
                DOCText text = new DOCText();
                text.LoadFromBuffer((byte[])doc.Children[i].get_UserProperty("FDocText"));
                // Each page's FDocText must hold exactly one page with exactly one word, "Page"
                // plus its position, which proves both the order and the text layer.
                Assert.Equal("Page" + (i + 1), text.Pages.Single().Lines.SelectMany(l => l.Words).Single().Value);
            }
        }

        [Fact]
        public void ImportScriptObjects_BuildBatchAndSendItToQWFC()
        {
            string root;
            // Import, Signal and License take no controller, so the static field is set before
            // they are created.
            Globals.mController = DCoreProfile.Connect(out root);
            string jpg = DCoreProfile.WritePage(root, "page.jpg", ImageFormat.Jpeg);
            Talk talk = new Talk();
            Zendelor.Import.Interop.Import import = new Zendelor.Import.Interop.Import(talk);
            SuperDoc batch = import.CreateBatch();
            import.Extensions.Binarization = Extensions.BinarizationModes.Extended;
            import.Extensions.ImportPages(jpg, XFileTypes.FT_TIFF_CCITT4, batch.CreateChild(), true);
            // The first commit succeeds and leaves exactly one XML file in Queues/QWFC under the
            // root. A second commit of the same batch returns false.
            Assert.True(import.CommitBatch());
            Assert.Single(Directory.GetFiles(Path.Combine(root, "Queues", "QWFC"), "*.xml"));
            Assert.False(import.CommitBatch());
        }

        [Fact]
        public void Signal_KeepsBatchAndChannelAcrossInstances()
        {
            string root;
            Globals.mController = DCoreProfile.Connect(out root);
            // A fresh Signal must read back what another instance set. The state is written as
            // eImporting and checked as eImpImporting. After Delete, the batch info reads back as
            // an empty string.
            new Signal().SetValue("Batch1", ESTATE.eImporting, "channel-7");
            Signal later = new Signal();
            Assert.Equal("Batch1", later.GetValue(ESIGNALATTRIBUTE.SG_INFO));
            Assert.Equal("channel-7", later.GetValue(ESIGNALATTRIBUTE.SG_COMPANY));
            Assert.Equal((int)ESTATE.eImpImporting, later.State);
            later.Delete();
            Assert.Equal("", new Signal().GetValue(ESIGNALATTRIBUTE.SG_INFO));
        }

        [Fact]
        public void License_GrantsNothingWithoutLicence()
        {
            string root;
            Globals.mController = DCoreProfile.Connect(out root);
            // A profile with no licence must report the ImportChannels parameter as false.
            Assert.False(new License().GetLicenseParameterAsBool("ImportChannels"));
        }

        [Fact]
        public void XFileImporter_RejectsFileThatIsNoImage()
        {
            string root;
            Controller c = DCoreProfile.Connect(out root);
            string bad = Path.Combine(root, "bad.tif");
            // Plain text under a .tif name; any exception type is accepted.
            File.WriteAllText(bad, "no image");
            using (XFileImporter importer = new XFileImporter())
            {
                importer.Initialize(c);
                Assert.ThrowsAny<System.Exception>(() => importer.ImportPages(bad, XFileTypes.FrontTIFF, c.CreateSuperDoc().CreateChild(), true));
            }
        }

        static byte FirstByte(Bitmap b)
        {
            // Locks the whole bitmap in its own pixel format and reads only the first byte of the
            // first row.
            BitmapData d = b.LockBits(new Rectangle(0, 0, b.Width, b.Height), ImageLockMode.ReadOnly, b.PixelFormat);
            try { return System.Runtime.InteropServices.Marshal.ReadByte(d.Scan0); } finally { b.UnlockBits(d); }
        }

        [Fact]
        public void Filters_ReadAPalettedImageByItsColoursNotItsIndices()
        {
            // a white 8 bpp page whose palette puts white at index 0
            using (Bitmap white = new Bitmap(16, 16, PixelFormat.Format8bppIndexed))
            {
                ColorPalette palette = white.Palette;
                palette.Entries[0] = Color.White;
                white.Palette = palette;
                white.SetResolution(200, 200);
                BitmapData d = white.LockBits(new Rectangle(0, 0, 16, 16), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed);
                // All bytes are zero, so every pixel uses index 0, which the palette maps to
                // white. A filter that read raw indices would see black there.
                System.Runtime.InteropServices.Marshal.Copy(new byte[d.Stride * 16], 0, d.Scan0, d.Stride * 16);
                white.UnlockBits(d);
                foreach (string filter in new[] { "GrayscaleRMY", "Sauvola", "SISThreshold" })
                {
                    // Passing true to CreateInstance allows a non-public constructor. Apply is
                    // then called by reflection on each named filter type.
                    object f = Activator.CreateInstance(typeof(XFileImporter).Assembly.GetType("BRAROZO.X4D.Import.XImportExtension." + filter), true);
                    using (Bitmap result = (Bitmap)f.GetType().GetMethod("Apply").Invoke(f, new object[] { white }))
                        Assert.Equal(255, FirstByte(result));   // grey 255, or eight white 1 bpp pixels
                }
            }
        }

        [Fact]
        public void ScriptResultSpellings_JoinOnTheSameResult()
        {
            // Two spellings of the success result and of the importing state must compare equal,
            // while FAILED and ERROR must stay distinct values.
            Assert.Equal(EIMPORTSCRIPTRESULT.eSuccess, EIMPORTSCRIPTRESULT.IMPORTSCRIPT_OK);
            Assert.NotEqual(EIMPORTSCRIPTRESULT.IMPORTSCRIPT_FAILED, EIMPORTSCRIPTRESULT.IMPORTSCRIPT_ERROR);
            Assert.Equal(ESTATE.eImporting, ESTATE.ES_IMPORTING);
        }
    }
}
