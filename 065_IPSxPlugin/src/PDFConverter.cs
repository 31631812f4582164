// The plug-in assembly's PDF page splitter, which 065's import uses (and the file input's settings name): each page of a PDF
// rendered to a JPEG file by Docnet.Core (pdfium) on white.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using Docnet.Core;
using Docnet.Core.Models;

namespace IPSxPlugin
{
    public class PDFConverter
    {
        public string Filename { get; set; }
        /// <summary>Dots per inch of the page images.</summary>
        public int Resolution { get; set; } = 300;

        /// <summary>The pages of the file; 0 when it is no PDF that can be read.</summary>
        public int GetPageCount()
        {
            try
            {
                using (var reader = DocLib.Instance.GetDocReader(Filename, new PageDimensions(1.0))) return reader.GetPageCount();
            }
            catch (Exception) { return 0; }
        }

        /// <summary>Writes pages 1 to count as JPEG files named by the pattern, "%d" standing for the page number.</summary>
        public void ConvertPDF(int count, string pattern)
        {
            using (var reader = DocLib.Instance.GetDocReader(Filename, new PageDimensions(Resolution / 72.0)))
            {
                for (int page = 1; page <= count; page++)
                {
                    using (var pr = reader.GetPageReader(page - 1))
                    {
                        int w = pr.GetPageWidth(), h = pr.GetPageHeight();
                        byte[] bgra = pr.GetImage();
                        var rgb = new byte[w * h * 3];
                        for (int i = 0, j = 0; i < bgra.Length; i += 4, j += 3)
                            for (int c = 0; c < 3; c++) rgb[j + c] = (byte)(bgra[i + c] * bgra[i + 3] / 255 + 255 - bgra[i + 3]);   // over white
                        using (var bitmap = new Bitmap(w, h, PixelFormat.Format24bppRgb))
                        {
                            BitmapData data = bitmap.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
                            for (int y = 0; y < h; y++) Marshal.Copy(rgb, y * w * 3, data.Scan0 + y * data.Stride, w * 3);
                            bitmap.UnlockBits(data);
                            bitmap.SetResolution(Resolution, Resolution);
                            bitmap.Save(pattern.Replace("%d", page.ToString()), ImageFormat.Jpeg);
                        }
                    }
                }
            }
        }
    }
}
