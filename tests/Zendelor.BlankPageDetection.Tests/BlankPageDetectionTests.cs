/*
 * Drives blank page detection end to end. Definitions with a mask image are serialized into a
 * configuration blob and loaded into the detector, and a synthetic page image is then checked
 * against them. Pages and masks come from one bitmap builder, so a test varies only the size and
 * the share of the page covered in black. Further tests cover reindexing definitions with their
 * images, parameter serialization, the legacy engine and the configuration control.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using Xunit;
using Zendelor.BlankPageDetection;

namespace Zendelor.BlankPageDetection.Tests
{
    public class BlankPageDetectionTests
    {
        // A scanned page: 24 bpp, 200 dpi, white with a black block covering `darkPercent` of its height.
        static Bitmap Page(int w, int h, int darkPercent)
        {
            var bmp = new Bitmap(w, h, PixelFormat.Format24bppRgb);
            bmp.SetResolution(200, 200);
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                // The block height uses integer division: 300 rows at 2 % give 6 black rows, and
                // at 30 % give 90 rows.
                g.FillRectangle(Brushes.Black, 0, 0, w, h * darkPercent / 100);
            }
            return bmp;
        }

        static byte[] Png(Bitmap bmp)
        {
            using (var ms = new MemoryStream()) { bmp.Save(ms, ImageFormat.Png); return ms.ToArray(); }
        }

        // PNG keeps a resolution under libgdiplus (its TIFF reader gives 0 dpi). The mask is white where pixels count and black where they are ignored.
        static BlankPagePar Par(DetectionMethod method, Bitmap mask)
        {
            // Every definition uses the same id, name and threshold of 5.00; only the method and
            // the mask differ between tests.
            return new BlankPagePar { id = 1, name = "Page 1", method = method, threshold = 5.00M, maskTiffG4 = Png(mask) };
        }

        /// <summary>
        /// Follows the detector's call order: configuration first, then the image, then the
        /// decision. The single definition is serialized the same way stored settings would be.
        /// </summary>
        static bool Detect(BlankPagePar par, Bitmap page)
        {
            var pars = new BlankPagesPar();
            pars.blankPageParList.Add(par);
            var config = new MemoryStream();
            pars.Serialize(config);
            IBlankPageDetection detection = new BlankPageDetection();
            detection.SetConfiguration(config.ToArray());
            detection.SetImage(Png(page));
            return detection.IsBlankPage();
        }

        [Fact]
        public void DecidesBlankAgainstWrittenPage()
        {
            // An all-white mask counts every pixel. With the threshold of 5.00, a 2 % black block
            // still counts as blank, while 30 % does not.
            var mask = Page(200, 300, 0);
            Assert.True(Detect(Par(DetectionMethod.CountAllPixel, mask), Page(200, 300, 2)));
            Assert.False(Detect(Par(DetectionMethod.CountAllPixel, mask), Page(200, 300, 30)));
        }

        [Fact]
        public void MaskedAreaIsIgnored()
        {
            var mask = Page(200, 300, 30);
            Assert.False(Detect(Par(DetectionMethod.CountAllPixel, mask), Page(200, 300, 30)));
            // The page's black block lies exactly under the mask's black, ignored area. Only the
            // method that skips masked pixels therefore sees a blank page.
            Assert.True(Detect(Par(DetectionMethod.IgnoreMaskedPixel, mask), Page(200, 300, 30)));
        }

        [Fact]
        public void OtherGeometryIsNoBlankPage()
        {
            var par = Par(DetectionMethod.CountAllPixel, Page(200, 300, 0));
            // The white page is 300×200 against a 200×300 definition. It matches only once the
            // geometry allows scaling to fit.
            Assert.False(Detect(par, Page(300, 200, 0)));
            par.detectionGeometry = DetectionGeometry.ScaleToFit;
            Assert.True(Detect(par, Page(300, 200, 0)));
        }

        [Fact]
        public void DisabledDefinitionsMeanNoBlankPagesDefined()
        {
            var pars = new BlankPagesPar();
            pars.blankPageParList.Add(new BlankPagePar { enabled = false });
            var config = new MemoryStream();
            pars.Serialize(config);
            IBlankPageDetection detection = new BlankPageDetection();
            detection.SetConfiguration(config.ToArray());
            // A disabled definition counts as no definition, and SetImage then rejects empty image
            // bytes with an ArgumentException.
            Assert.True(detection.NoBlankPagesDefined());
            Assert.Throws<ArgumentException>(() => detection.SetImage(new byte[0]));
        }

        [Fact]
        public void ReindexKeepsEachImageWithItsDefinition()
        {
            var images = new BlankPageImages();
            images.blankImageList.Add(new BlankPageImage { id = 2, fileName = "b.tif" });
            images.blankImageList.Add(new BlankPageImage { id = 1, fileName = "a.tif" });
            var pars = new BlankPagesPar();
            pars.blankPageParList.Add(new BlankPagePar { id = 2, name = "B" });
            pars.blankPageParList.Add(new BlankPagePar { id = 1, name = "A" });
            // Images and definitions are added in mismatched order. After reindexing, each
            // definition's id must still lead to the image with the matching letter.
            BlankPageUtils.ReindexBlankPages(pars, images);
            Assert.Equal("b.tif", images.blankImageList[images.IndexOf(pars.blankPageParList[0].id)].fileName);
            Assert.Equal("a.tif", images.blankImageList[images.IndexOf(pars.blankPageParList[1].id)].fileName);
        }

        [Fact]
        public void StoredParametersKeepTheirGeometry()
        {
            var stream = new MemoryStream();
            new DetectionParameter { detectionGeometry = DetectionGeometry.ApplyOnlyOnSameGeometry }.Serialize(stream);
            // The stream is rewound before reading back; otherwise the constructor would start
            // reading at its end.
            stream.Position = 0;
            Assert.Equal(DetectionGeometry.ApplyOnlyOnSameGeometry, new DetectionParameter(stream).detectionGeometry);
        }

        [Fact]
        public void LegacyEngineDetectsReverseSide()
        {
            var parameter = new DetectionParameter { Document = Page(200, 300, 0), Threshold = 5.00M, Method = DetectionMethod.CountAllPixel };
            using (var engine = new Engine(parameter))
            {
                var blank = Page(200, 300, 1);
                var written = Page(200, 300, 40);
                // The legacy engine takes pages by ref. A 1 % block is a blank reverse side, and a
                // 40 % block is not.
                Assert.True(engine.DetectReverseSide(ref blank).ReverseSideDetected);
                Assert.False(engine.DetectReverseSide(ref written).ReverseSideDetected);
            }
        }

        [Fact]
        public void ConfigControlShowsChosenPage()
        {
            string root = Path.Combine(Path.GetTempPath(), "bpd" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(root);
            var images = new BlankPageImages { rootFolder = root };
            // Creates the default image for id 1 in the temp folder so the view has a picture to
            // load.
            images.CreateDefaultImage(1);
            var pars = new BlankPagesPar();
            pars.blankPageParList.Add(new BlankPagePar { id = 1, name = "Page 1" });

            using (var form = new Form())
            {
                var control = new BlankPageConfig();
                IBlankPageConfig config = control;
                form.Controls.Add(control);
                form.Show();
                config.SetBlankPageImages(images);
                config.SetBlankPagesPar(pars);
                // Showing view 1 loads the parameter from that image without marking the
                // configuration modified.
                config.ShowView(1);
                Assert.False(config.IsModified());
                Assert.NotNull(control._parameter);
                Assert.Equal(2480, control._parameter.Document.Width);
            }
        }
    }
}
