// Stand-in for Ghostscript (gsdll32/64.dll driven through CGS651Wrapper) as ConvToPdf calls it: it counts pages and
// renders them with Docnet.Core (pdfium) and writes the TIFF files with BitMiracle.LibTiff.NET.
using System;
using System.IO;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using BitMiracle.LibTiff.Classic;
using Docnet.Core;
using Docnet.Core.Models;

[assembly: InternalsVisibleTo("BRAROZO.X4D.PdfLib")]

namespace BRAROZO.X4D.PdfLib
{
    internal class CGS651Parser
    {
        private const double A4Width = 595.28, A4Height = 841.89;
        private readonly string srcFile;
        private readonly string converterFile;

        /// <summary>Pages counted by the last GetPageCount.</summary>
        internal int PageCount { get; private set; }

        /// <summary>True renders every page at its own size; false fits each page into A4 (turned with the page).</summary>
        internal bool VariableFormat { get; set; }

        internal CGS651Parser(string srcfile, string converterPath, string converterFile)
        {
            this.srcFile = srcfile;
            this.converterFile = converterFile;
        }

        /// <summary>0 once the converter and the source file are at hand, else -1.</summary>
        internal int Load()
        {
            if (!File.Exists(converterFile) || !File.Exists(srcFile)) return -1;
            try { return DocLib.Instance != null ? 0 : -1; }
            catch (DllNotFoundException) { return -1; }
        }

        /// <summary>Counts the pages into PageCount; 0 on success, -1 when the file cannot be read.</summary>
        internal int GetPageCount(string destfolder)
        {
            try
            {
                using (var reader = DocLib.Instance.GetDocReader(srcFile, new PageDimensions(1.0)))
                    PageCount = reader.GetPageCount();
                return PageCount > 0 ? 0 : -1;
            }
            catch (Exception) { return -1; }
        }

        /// <summary>
        /// Renders page pageno (1-based; -1 means every page) to destPattern, whose printf-style %d / %04d takes the page
        /// number, on device "tiff24nc" (24-bit RGB TIFF, uncompressed) at rx x ry dpi.
        /// </summary>
        internal bool OpenPage(int pageno, string destPattern, string device, int rx, int ry, string password)
        {
            if (!string.Equals(device, "tiff24nc", StringComparison.OrdinalIgnoreCase) || rx <= 0 || ry <= 0) return false;
            try
            {
                int count;
                using (var reader = DocLib.Instance.GetDocReader(srcFile, password ?? "", new PageDimensions(1.0)))
                    count = reader.GetPageCount();
                if (pageno == 0 || pageno > count || count == 0) return false;
                int first = pageno < 0 ? 1 : pageno, last = pageno < 0 ? count : pageno;
                for (int p = first; p <= last; p++)
                    RenderPage(p, FileName(destPattern, p), rx, ry, password ?? "");
                return true;
            }
            catch (Exception e)
            {
                System.Diagnostics.Trace.WriteLine(e.Message);
                return false;
            }
        }

        private static string FileName(string pattern, int page)
        {
            return Regex.Replace(pattern, @"%(0?)(\d*)d", m => page.ToString(m.Groups[2].Value.Length > 0 ? "D" + m.Groups[2].Value : "D"));
        }

        private void RenderPage(int page, string fileName, int rx, int ry, string password)
        {
            double pageW, pageH;
            using (var reader = DocLib.Instance.GetDocReader(srcFile, password, new PageDimensions(1.0)))
            using (var pr = reader.GetPageReader(page - 1))
            {
                pageW = pr.GetPageWidth(); pageH = pr.GetPageHeight();
            }
            // Canvas size in points: the page itself, or A4 turned like the page.
            double canvasW = pageW, canvasH = pageH, fit = 1.0;
            if (!VariableFormat)
            {
                canvasW = pageW > pageH ? A4Height : A4Width;
                canvasH = pageW > pageH ? A4Width : A4Height;
                fit = Math.Min(canvasW / pageW, canvasH / pageH);
            }
            double scale = rx / 72.0 * fit;
            byte[] bgra; int w, h;
            using (var reader = DocLib.Instance.GetDocReader(srcFile, password, new PageDimensions(scale)))
            using (var pr = reader.GetPageReader(page - 1))
            {
                w = pr.GetPageWidth(); h = pr.GetPageHeight();
                bgra = pr.GetImage();
            }
            int outW = (int)Math.Round(canvasW * rx / 72.0), outH = (int)Math.Round(canvasH * ry / 72.0);
            // Rendered rows are stretched to the vertical resolution; the page sits in the middle of a white canvas.
            int renderedH = (int)Math.Round(h * (double)ry / rx);
            int offX = Math.Max(0, (outW - w) / 2), offY = Math.Max(0, (outH - renderedH) / 2);
            using (Tiff tif = Tiff.Open(fileName, "w"))
            {
                if (tif == null) throw new IOException("cannot write " + fileName);
                tif.SetField(TiffTag.IMAGEWIDTH, outW);
                tif.SetField(TiffTag.IMAGELENGTH, outH);
                tif.SetField(TiffTag.SAMPLESPERPIXEL, 3);
                tif.SetField(TiffTag.BITSPERSAMPLE, 8);
                tif.SetField(TiffTag.PHOTOMETRIC, Photometric.RGB);
                tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                tif.SetField(TiffTag.COMPRESSION, Compression.NONE);
                tif.SetField(TiffTag.ROWSPERSTRIP, 1);
                tif.SetField(TiffTag.XRESOLUTION, (double)rx);
                tif.SetField(TiffTag.YRESOLUTION, (double)ry);
                tif.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                tif.SetField(TiffTag.SOFTWARE, "gsdll64 stand-in (pdfium)");
                byte[] row = new byte[outW * 3];
                for (int y = 0; y < outH; y++)
                {
                    for (int i = 0; i < row.Length; i++) row[i] = 255;
                    int sy = (int)((long)(y - offY) * rx / ry);
                    if (y >= offY && sy >= 0 && sy < h)
                    {
                        for (int x = 0; x < w && x + offX < outW; x++)
                        {
                            int s = (sy * w + x) * 4, d = (x + offX) * 3;
                            int a = bgra[s + 3];
                            // Transparent parts of the rendering are paper, i.e. white.
                            row[d] = (byte)(bgra[s + 2] * a / 255 + 255 - a);
                            row[d + 1] = (byte)(bgra[s + 1] * a / 255 + 255 - a);
                            row[d + 2] = (byte)(bgra[s] * a / 255 + 255 - a);
                        }
                    }
                    tif.WriteScanline(row, y);
                }
            }
        }
    }
}
