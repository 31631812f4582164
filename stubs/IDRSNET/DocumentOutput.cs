// Stands in for the OCR/imaging SDK's .NET wrapper IDRSNET: the page recogniser's OCR languages and the document output, which
// writes the pages' images as a multi-page TIFF (BitMiracle.LibTiff.NET) or as an image PDF with the bookmarks of its bookmark
// file (PDFsharp). No text is recognised.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using BitMiracle.LibTiff.Classic;
using PdfSharp.Drawing;
using PdfSharp.Pdf;

namespace IDRSNET
{
    public partial class CPageRecognition : IDisposable
    {
        public CPageRecognition(CIDRS idrs) { }
        /// <summary>The recognition languages of the last OCR parameters made.</summary>
        public int[] Languages { get; private set; } = new int[0];
        public COcrParameters CreateOCRParameters(IEnumerable<int> languages) { Languages = languages.ToArray(); return new COcrParameters(Languages); }
        public void ResetOCRParameters() { Languages = new int[0]; }
        public void Dispose() { }
    }

    public class COcrParameters : IDisposable
    {
        public COcrParameters(int[] languages) { Languages = languages; }
        public int[] Languages { get; private set; }
        public void Dispose() { }
    }

    public partial class CPdfOutputParameters
    {
        public eBookmarksMode BookmarksMode { get; set; }
        /// <summary>The bookmark file: &lt;Bookmarks&gt;&lt;Bookmark page="1"&gt;title&lt;/Bookmark&gt;...&lt;/Bookmarks&gt;.</summary>
        public string BookHeadFootFilePath { get; set; }
    }

    public class CTiffOutputParameters : CDocumentOutputParameters { }

    public class CDocumentOutput : IDisposable
    {
        public CDocumentOutput(CIDRS idrs) { }
        public uint WorkerThreadCount { get; set; }
        public ulong DocumentMaxMemoryConsumption { get; set; }
        public uint WorkerThreadMemoryUsage { get; set; }
        public uint WorkerThreadMemoryUsageImageLoading { get; set; }

        /// <summary>Writes the pages' images to path: a PDF for PDF parameters, else a multi-page TIFF.</summary>
        public void Save(string path, CDocumentOutputParameters parameters, IPageSet pages)
        {
            if (pages == null || pages.Count == 0) throw new InvalidOperationException("The document has no page");
            if (parameters is CPdfOutputParameters) SavePdf(path, (CPdfOutputParameters)parameters, pages);
            else SaveTiff(path, pages);
        }

        private static void SavePdf(string path, CPdfOutputParameters parameters, IPageSet pages)
        {
            var streams = new List<MemoryStream>();
            try
            {
                using (var pdf = new PdfDocument())
                {
                    foreach (CPage page in pages)
                    {
                        Bitmap bitmap = page.Image.Bitmap;
                        var png = new MemoryStream();
                        streams.Add(png);
                        bitmap.Save(png, ImageFormat.Png);
                        png.Position = 0;
                        XImage image = XImage.FromStream(png);
                        PdfPage pdfPage = pdf.AddPage();
                        pdfPage.Width = XUnit.FromPoint(bitmap.Width * 72.0 / Dpi(bitmap.HorizontalResolution));
                        pdfPage.Height = XUnit.FromPoint(bitmap.Height * 72.0 / Dpi(bitmap.VerticalResolution));
                        using (XGraphics g = XGraphics.FromPdfPage(pdfPage))
                            g.DrawImage(image, 0, 0, pdfPage.Width.Point, pdfPage.Height.Point);
                    }
                    if (parameters.BookmarksMode == eBookmarksMode.eBookmarksMapping && File.Exists(parameters.BookHeadFootFilePath))
                    {
                        foreach (XElement mark in XDocument.Load(parameters.BookHeadFootFilePath).Root.Elements("Bookmark"))
                        {
                            int number = (int?)mark.Attribute("page") ?? 1;
                            if (number >= 1 && number <= pdf.PageCount) pdf.Outlines.Add(mark.Value, pdf.Pages[number - 1]);
                        }
                    }
                    pdf.Save(path);
                }
            }
            finally
            {
                foreach (var s in streams) s.Dispose();
            }
        }

        private static double Dpi(float resolution) { return resolution > 1 ? resolution : 96; }

        private static void SaveTiff(string path, IPageSet pages)
        {
            using (Tiff tiff = Tiff.Open(path, "w"))
            {
                if (tiff == null) throw new IOException("Cannot write '" + path + "'");
                for (int index = 0; index < pages.Count; index++)
                {
                    Bitmap source = pages[index].Image.Bitmap;
                    using (var rgb = new Bitmap(source.Width, source.Height, PixelFormat.Format24bppRgb))
                    {
                        using (Graphics g = Graphics.FromImage(rgb)) g.DrawImage(source, 0, 0, source.Width, source.Height);
                        tiff.SetField(TiffTag.IMAGEWIDTH, rgb.Width);
                        tiff.SetField(TiffTag.IMAGELENGTH, rgb.Height);
                        tiff.SetField(TiffTag.SAMPLESPERPIXEL, 3);
                        tiff.SetField(TiffTag.BITSPERSAMPLE, 8);
                        tiff.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
                        tiff.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                        tiff.SetField(TiffTag.COMPRESSION, Compression.LZW);
                        tiff.SetField(TiffTag.ROWSPERSTRIP, rgb.Height);
                        tiff.SetField(TiffTag.XRESOLUTION, Dpi(source.HorizontalResolution));
                        tiff.SetField(TiffTag.YRESOLUTION, Dpi(source.VerticalResolution));
                        tiff.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                        tiff.SetField(TiffTag.SUBFILETYPE, FileType.PAGE);
                        tiff.SetField(TiffTag.PAGENUMBER, index, pages.Count);
                        BitmapData data = rgb.LockBits(new Rectangle(0, 0, rgb.Width, rgb.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                        var row = new byte[rgb.Width * 3];
                        for (int y = 0; y < rgb.Height; y++)
                        {
                            System.Runtime.InteropServices.Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, row.Length);
                            for (int x = 0; x < row.Length; x += 3) { byte b = row[x]; row[x] = row[x + 2]; row[x + 2] = b; }   // BGR to RGB
                            tiff.WriteScanline(row, y);
                        }
                        rgb.UnlockBits(data);
                        tiff.WriteDirectory();
                    }
                }
            }
        }

        public void Dispose() { }
    }
}
