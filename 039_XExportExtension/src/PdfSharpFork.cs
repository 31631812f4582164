using System.Drawing.Imaging;
using System.IO;
using System.Runtime.CompilerServices;
using PdfSharp.Drawing;
using PdfSharp.Pdf;

/// <summary>
/// Members of the PDF library's fork that the served library lacks. The options are kept per
/// document; the library writes neither JPEG 2000, JBIG2 nor tagged structure, so those options
/// and the paragraph marks change nothing in the file.
/// </summary>
internal static class PdfSharpFork
{
    private class Options { public bool UseJpeg2000, UseJBIG2, TaggedDocument; public int JPEGQuality = 75, JPEG2000Quality = 128; }
    private static readonly ConditionalWeakTable<PdfDocumentOptions, Options> options = new ConditionalWeakTable<PdfDocumentOptions, Options>();

    extension(PdfDocumentOptions o)
    {
        public bool UseJpeg2000 { get => options.GetOrCreateValue(o).UseJpeg2000; set => options.GetOrCreateValue(o).UseJpeg2000 = value; }
        public bool UseJBIG2 { get => options.GetOrCreateValue(o).UseJBIG2; set => options.GetOrCreateValue(o).UseJBIG2 = value; }
        public bool TaggedDocument { get => options.GetOrCreateValue(o).TaggedDocument; set => options.GetOrCreateValue(o).TaggedDocument = value; }
        public int JPEGQuality { get => options.GetOrCreateValue(o).JPEGQuality; set => options.GetOrCreateValue(o).JPEGQuality = value; }
        public int JPEG2000Quality { get => options.GetOrCreateValue(o).JPEG2000Quality; set => options.GetOrCreateValue(o).JPEG2000Quality = value; }
    }

    extension(XGraphics g)
    {
        public void StartNewParagraph() { }
        public void CloseParagraph() { }
    }

    extension(XImage)
    {
        /// <summary>The image as PNG (lossless for bilevel, gray and colour pages), read by the library. The
        /// encoder writes no resolution, so a pHYs chunk (pixels per metre) goes after the header: the
        /// library then draws the image at its size in points.</summary>
        public static XImage FromGdiPlusImage(System.Drawing.Image image)
        {
            var ms = new MemoryStream();
            image.Save(ms, ImageFormat.Png);
            byte[] png = ms.ToArray(), chunk = new byte[21];
            chunk[3] = 9;
            System.Text.Encoding.ASCII.GetBytes("pHYs").CopyTo(chunk, 4);
            Put(chunk, 8, (uint)System.Math.Round(image.HorizontalResolution / 0.0254));
            Put(chunk, 12, (uint)System.Math.Round(image.VerticalResolution / 0.0254));
            chunk[16] = 1;
            uint crc = 0xFFFFFFFF;
            for (int i = 4; i < 17; i++)
            {
                crc ^= chunk[i];
                for (int k = 0; k < 8; k++) crc = (crc >> 1) ^ (0xEDB88320 & (uint)-(int)(crc & 1));
            }
            Put(chunk, 17, ~crc);
            ms = new MemoryStream();
            ms.Write(png, 0, 33); ms.Write(chunk, 0, 21); ms.Write(png, 33, png.Length - 33);
            ms.Position = 0;
            return XImage.FromStream(ms);
        }
    }

    private static void Put(byte[] b, int at, uint v) { for (int i = 0; i < 4; i++) b[at + i] = (byte)(v >> (24 - 8 * i)); }
}
