// Stand-in for the export step's script-library interop (Zendelor.Export.Interop): the image control of export scripts
// (load, convert, rotate, resize, save as TIFF / Group 4 TIFF / JPEG-in-TIFF / JPEG / PDF, print). Pixels are System.Drawing's,
// TIFF files are written with BitMiracle.LibTiff.NET and PDF files with PdfPig. Functions return 0 on success, -1 on failure.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using BitMiracle.LibTiff.Classic;

namespace Zendelor.Export.Interop
{
    public interface _Image
    {
        InfoFunctions Info { get; }
        PrinterFunctions Printer { get; }
        PDFProperties PDF { get; }
        BitmapFunctions Bitmap { get; }
        FileFunctions File { get; }
    }
    public interface Image : _Image { }

    public interface _FileFunctions
    {
        short LoadFromArray(object vBuffer, short iBitsPerPixel = 0, int lPage = 0, int lPages = -1, bool bLoadAppend = false);
        short LoadFromFile(string sFileName, short iBitsPerPixel = 0, int lPage = 0, int lPages = -1, bool bLoadAppend = false);
        short SaveAsPDFFile(string sFileName, bool bLowMemUsage = false, bool bUseDPI = false);
        object SaveAsPDFArray(bool bLowMemUsage = false, bool bUseDPI = false);
        short SaveAsGroup4TiffFile(string sFileName);
        object SaveAsGroup4TiffArray();
        short SaveAsJPEGTiffFile(string sFileName);
        object SaveAsJPEGTiffArray();
        short SaveAsJPEGFile(string sFileName);
        object SaveAsJPEGArray();
        short SaveAsTIFFFile(string sFileName);
        object SaveAsTIFFArray();
    }
    public interface FileFunctions : _FileFunctions { }

    public interface _BitmapFunctions
    {
        int Size { get; set; }
        short XResolution { get; set; }
        short YResolution { get; set; }
        float Width { get; set; }
        float Height { get; set; }
        short Rotate(int iDegree);
    }
    public interface BitmapFunctions : _BitmapFunctions { }

    public interface _InfoFunctions
    {
        short InfoBits { get; set; }
        short InfoFormat { get; set; }
    }
    public interface InfoFunctions : _InfoFunctions { }

    public interface _PDFProperties
    {
        int XResolution { get; set; }
        int YResolution { get; set; }
    }
    public interface PDFProperties : _PDFProperties { }

    public interface _PrinterFunctions
    {
        void PrintImage(float fLeft, float fTop, float fWidth, float fHeight);
        short Render(int hDC, float fLeft, float fTop, float fWidth, float fHeight);
        int PrintStart();
        void PrintEnd(int hDC);
    }
    public interface PrinterFunctions : _PrinterFunctions { }

    /// <summary>The loaded pages; Info, Bitmap, File, PDF and Printer work on them. Bitmap values refer to the first page.</summary>
    public class ImageClass : Image
    {
        internal readonly List<System.Drawing.Bitmap> pages = new List<System.Drawing.Bitmap>();
        internal readonly List<System.Drawing.Bitmap> loaded = new List<System.Drawing.Bitmap>();
        internal short format;
        internal int scale = 100;
        private readonly FileFunctionsClass file; private readonly BitmapFunctionsClass bitmap; private readonly InfoFunctionsClass info;
        private readonly PDFPropertiesClass pdf = new PDFPropertiesClass(); private readonly PrinterFunctionsClass printer;

        public ImageClass()
        {
            file = new FileFunctionsClass(this); bitmap = new BitmapFunctionsClass(this); info = new InfoFunctionsClass(this); printer = new PrinterFunctionsClass(this);
        }
        public InfoFunctions Info { get { return info; } }
        public PrinterFunctions Printer { get { return printer; } }
        public PDFProperties PDF { get { return pdf; } }
        public BitmapFunctions Bitmap { get { return bitmap; } }
        public FileFunctions File { get { return file; } }
        internal PDFPropertiesClass PdfProps { get { return pdf; } }

        internal System.Drawing.Bitmap First
        {
            get { if (pages.Count == 0) throw new InvalidOperationException("No image loaded"); return pages[0]; }
        }

        internal static int Depth(System.Drawing.Bitmap bmp) { return System.Drawing.Image.GetPixelFormatSize(bmp.PixelFormat); }
        internal static bool IsTiff(byte[] b) { return b.Length > 4 && ((b[0] == 'I' && b[1] == 'I' && b[2] == 42) || (b[0] == 'M' && b[1] == 'M' && b[3] == 42)); }

        /// <summary>The pages of an image file's bytes with their depth in bits; TIFF pages are read with LibTiff, others with System.Drawing.</summary>
        internal static List<KeyValuePair<System.Drawing.Bitmap, int>> Pages(byte[] bytes, int first = 0, int count = -1)
        {
            var result = new List<KeyValuePair<System.Drawing.Bitmap, int>>();
            if (IsTiff(bytes))
            {
                using (var tif = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("image", "r", new MemoryStream(bytes), new TiffStream()))
                {
                    if (tif == null) throw new InvalidDataException("Not a TIFF file");
                    int n = tif.NumberOfDirectories();
                    if (first < 0 || first >= n) throw new ArgumentOutOfRangeException("lPage");
                    for (int p = first; p < (count < 0 ? n : Math.Min(n, first + count)); p++)
                    {
                        tif.SetDirectory((short)p);
                        int w = tif.GetField(TiffTag.IMAGEWIDTH)[0].ToInt(), h = tif.GetField(TiffTag.IMAGELENGTH)[0].ToInt();
                        var f = tif.GetField(TiffTag.BITSPERSAMPLE); int bps = f == null ? 1 : f[0].ToInt();
                        f = tif.GetField(TiffTag.SAMPLESPERPIXEL); int spp = f == null ? 1 : f[0].ToInt();
                        var raster = new int[w * h];
                        if (!tif.ReadRGBAImageOriented(w, h, raster, Orientation.TOPLEFT)) throw new InvalidDataException("Unreadable TIFF page " + p);
                        var bmp = new System.Drawing.Bitmap(w, h, PixelFormat.Format32bppArgb);
                        var data = bmp.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb);
                        var px = new int[w * h];
                        for (int i = 0; i < px.Length; i++) { int v = raster[i]; px[i] = (BitMiracle.LibTiff.Classic.Tiff.GetA(v) << 24) | (BitMiracle.LibTiff.Classic.Tiff.GetR(v) << 16) | (BitMiracle.LibTiff.Classic.Tiff.GetG(v) << 8) | BitMiracle.LibTiff.Classic.Tiff.GetB(v); }
                        Marshal.Copy(px, 0, data.Scan0, px.Length);
                        bmp.UnlockBits(data);
                        f = tif.GetField(TiffTag.XRESOLUTION); float xr = f == null ? 0 : f[0].ToFloat();
                        f = tif.GetField(TiffTag.YRESOLUTION); float yr = f == null ? 0 : f[0].ToFloat();
                        if (xr > 0 && yr > 0) bmp.SetResolution(xr, yr);
                        result.Add(new KeyValuePair<System.Drawing.Bitmap, int>(bmp, spp == 1 && (bps == 1 || bps == 8) ? bps : 24));
                    }
                }
                return result;
            }
            using (var img = System.Drawing.Image.FromStream(new MemoryStream(bytes)))
            {
                int n = img.FrameDimensionsList.Contains(FrameDimension.Page.Guid) ? img.GetFrameCount(FrameDimension.Page) : 1;
                if (first < 0 || first >= n) throw new ArgumentOutOfRangeException("lPage");
                for (int p = first; p < (count < 0 ? n : Math.Min(n, first + count)); p++)
                {
                    if (n > 1) img.SelectActiveFrame(FrameDimension.Page, p);
                    var bmp = (System.Drawing.Bitmap)img;
                    int depth = Depth(bmp) == 1 || Depth(bmp) == 8 ? Depth(bmp) : 24;
                    result.Add(new KeyValuePair<System.Drawing.Bitmap, int>(Convert(bmp, depth), depth));
                }
            }
            return result;
        }
        internal static int PageCount(byte[] bytes)
        {
            if (!IsTiff(bytes)) return Pages(bytes).Count;
            using (var tif = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("image", "r", new MemoryStream(bytes), new TiffStream())) return tif.NumberOfDirectories();
        }
        internal static short FormatOf(byte[] b)
        {
            if (IsTiff(b)) return 1;
            using (var img = System.Drawing.Image.FromStream(new MemoryStream(b))) return FormatOf(img);
        }
        /// <summary>Format codes of InfoFormat: 1 TIFF, 2 JPEG, 3 BMP, 4 PNG, 5 GIF, 0 other.</summary>
        internal static short FormatOf(System.Drawing.Image img)
        {
            var f = img.RawFormat.Guid;
            return (short)(f == ImageFormat.Tiff.Guid ? 1 : f == ImageFormat.Jpeg.Guid ? 2 : f == ImageFormat.Bmp.Guid ? 3 : f == ImageFormat.Png.Guid ? 4 : f == ImageFormat.Gif.Guid ? 5 : 0);
        }

        /// <summary>A copy of bmp at the given depth: 1 (black and white), 8 (grey), 24 (colour); 0 keeps the depth.</summary>
        internal static System.Drawing.Bitmap Convert(System.Drawing.Bitmap bmp, int bits)
        {
            var rgb = new System.Drawing.Bitmap(bmp.Width, bmp.Height, PixelFormat.Format24bppRgb);
            rgb.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
            using (var g = Graphics.FromImage(rgb)) { g.Clear(Color.White); g.DrawImage(bmp, 0, 0, bmp.Width, bmp.Height); }
            if (bits == 0 && System.Drawing.Image.GetPixelFormatSize(bmp.PixelFormat) != 1 && System.Drawing.Image.GetPixelFormatSize(bmp.PixelFormat) != 8) return rgb;
            if (bits == 0) bits = System.Drawing.Image.GetPixelFormatSize(bmp.PixelFormat);
            if (bits != 1 && bits != 8) return rgb;
            var dst = new System.Drawing.Bitmap(bmp.Width, bmp.Height, bits == 1 ? PixelFormat.Format1bppIndexed : PixelFormat.Format8bppIndexed);
            dst.SetResolution(bmp.HorizontalResolution, bmp.VerticalResolution);
            if (bits == 8) { var pal = dst.Palette; for (int i = 0; i < 256; i++) pal.Entries[i] = Color.FromArgb(i, i, i); dst.Palette = pal; }
            var sd = rgb.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
            var dd = dst.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, dst.PixelFormat);
            var src = new byte[sd.Stride * bmp.Height]; var outb = new byte[dd.Stride * bmp.Height];
            Marshal.Copy(sd.Scan0, src, 0, src.Length);
            for (int y = 0; y < bmp.Height; y++)
                for (int x = 0; x < bmp.Width; x++)
                {
                    int o = y * sd.Stride + x * 3;
                    int grey = (src[o] * 114 + src[o + 1] * 587 + src[o + 2] * 299) / 1000;
                    if (bits == 8) outb[y * dd.Stride + x] = (byte)grey;
                    else if (grey >= 128) outb[y * dd.Stride + x / 8] |= (byte)(0x80 >> (x % 8));
                }
            Marshal.Copy(outb, 0, dd.Scan0, outb.Length);
            rgb.UnlockBits(sd); dst.UnlockBits(dd); rgb.Dispose();
            return dst;
        }

        /// <summary>Loads count pages (-1: all) from page on, at the given depth (0: the file's), replacing or adding to the present ones.</summary>
        internal short Load(byte[] bytes, short bits, int page, int count, bool append)
        {
            try
            {
                var read = Pages(bytes, page, count);
                if (!append) { pages.Clear(); loaded.Clear(); scale = 100; format = FormatOf(bytes); }
                foreach (var p in read)
                {
                    var bmp = Convert(p.Key, bits == 0 ? p.Value : bits);
                    p.Key.Dispose();
                    pages.Add(bmp); loaded.Add(Convert(bmp, Depth(bmp)));
                }
                return 0;
            }
            catch (Exception) { return -1; }
        }

        internal short Save(string fileName, Func<byte[]> encode)
        {
            try { System.IO.File.WriteAllBytes(fileName, encode()); return 0; }
            catch (Exception) { return -1; }
        }

        /// <summary>All pages as one TIFF; compression as LibTiff names it (1-bit pages are made for CCITT Group 4).</summary>
        internal byte[] Tiff(Compression compression)
        {
            if (pages.Count == 0) throw new InvalidOperationException("No image loaded");
            var ms = new MemoryStream();
            using (var tif = BitMiracle.LibTiff.Classic.Tiff.ClientOpen("image", "w", ms, new TiffStream()))
            {
                foreach (var page in pages)
                {
                    int bits = compression == Compression.CCITTFAX4 ? 1 : compression == Compression.JPEG ? 24 : System.Drawing.Image.GetPixelFormatSize(page.PixelFormat) == 1 ? 1 : System.Drawing.Image.GetPixelFormatSize(page.PixelFormat) == 8 ? 8 : 24;
                    using (var bmp = Convert(page, bits))
                    {
                        tif.SetField(TiffTag.IMAGEWIDTH, bmp.Width); tif.SetField(TiffTag.IMAGELENGTH, bmp.Height);
                        tif.SetField(TiffTag.BITSPERSAMPLE, bits == 24 ? 8 : bits); tif.SetField(TiffTag.SAMPLESPERPIXEL, bits == 24 ? 3 : 1);
                        tif.SetField(TiffTag.PHOTOMETRIC, bits == 24 ? Photometric.RGB : bits == 1 ? Photometric.MINISWHITE : Photometric.MINISBLACK);
                        tif.SetField(TiffTag.COMPRESSION, compression);
                        tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG); tif.SetField(TiffTag.ROWSPERSTRIP, bmp.Height);
                        tif.SetField(TiffTag.XRESOLUTION, (double)bmp.HorizontalResolution); tif.SetField(TiffTag.YRESOLUTION, (double)bmp.VerticalResolution);
                        tif.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                        if (pages.Count > 1) { tif.SetField(TiffTag.SUBFILETYPE, FileType.PAGE); tif.SetField(TiffTag.PAGENUMBER, pages.IndexOf(page), pages.Count); }
                        var data = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, bmp.PixelFormat);
                        var row = new byte[data.Stride]; int rowBytes = bits == 24 ? bmp.Width * 3 : bits == 8 ? bmp.Width : (bmp.Width + 7) / 8;
                        for (int y = 0; y < bmp.Height; y++)
                        {
                            Marshal.Copy(data.Scan0 + y * data.Stride, row, 0, data.Stride);
                            if (bits == 24) for (int x = 0; x < bmp.Width; x++) { byte b = row[x * 3]; row[x * 3] = row[x * 3 + 2]; row[x * 3 + 2] = b; }
                            if (bits == 1) for (int x = 0; x < rowBytes; x++) row[x] = (byte)~row[x];
                            tif.WriteScanline(row.Take(rowBytes).ToArray(), y);
                        }
                        bmp.UnlockBits(data);
                        tif.WriteDirectory();
                    }
                }
            }
            return ms.ToArray();
        }

        internal byte[] Jpeg()
        {
            var ms = new MemoryStream();
            using (var bmp = Convert(First, 24)) bmp.Save(ms, ImageFormat.Jpeg);
            return ms.ToArray();
        }

        /// <summary>One PDF page per image page, sized by the image's resolution (bUseDPI) or by the PDF properties' resolution.</summary>
        internal byte[] Pdf(bool useDpi)
        {
            if (pages.Count == 0) throw new InvalidOperationException("No image loaded");
            var builder = new UglyToad.PdfPig.Writer.PdfDocumentBuilder();
            foreach (var page in pages)
            {
                double dx = useDpi || pdf.XResolution <= 0 ? page.HorizontalResolution : pdf.XResolution;
                double dy = useDpi || pdf.YResolution <= 0 ? page.VerticalResolution : pdf.YResolution;
                if (dx <= 0) dx = 72; if (dy <= 0) dy = 72;
                double w = page.Width * 72.0 / dx, h = page.Height * 72.0 / dy;
                var ms = new MemoryStream();
                using (var bmp = Convert(page, 24)) bmp.Save(ms, ImageFormat.Jpeg);
                var pb = builder.AddPage(w, h);
                pb.AddJpeg(ms.ToArray(), new UglyToad.PdfPig.Core.PdfRectangle(0, 0, w, h));
            }
            return builder.Build();
        }
    }

    public class FileFunctionsClass : FileFunctions
    {
        private readonly ImageClass image;
        public FileFunctionsClass() : this(new ImageClass()) { }
        internal FileFunctionsClass(ImageClass image) { this.image = image; }
        public short LoadFromArray(object vBuffer, short iBitsPerPixel = 0, int lPage = 0, int lPages = -1, bool bLoadAppend = false)
        {
            var bytes = vBuffer as byte[];
            if (bytes == null) return -1;
            return image.Load(bytes, iBitsPerPixel, lPage, lPages, bLoadAppend);
        }
        public short LoadFromFile(string sFileName, short iBitsPerPixel = 0, int lPage = 0, int lPages = -1, bool bLoadAppend = false)
        {
            byte[] bytes;
            try { bytes = System.IO.File.ReadAllBytes(sFileName); } catch (Exception) { return -1; }
            return image.Load(bytes, iBitsPerPixel, lPage, lPages, bLoadAppend);
        }
        public short SaveAsPDFFile(string sFileName, bool bLowMemUsage = false, bool bUseDPI = false) { return image.Save(sFileName, () => image.Pdf(bUseDPI)); }
        public object SaveAsPDFArray(bool bLowMemUsage = false, bool bUseDPI = false) { return image.Pdf(bUseDPI); }
        public short SaveAsGroup4TiffFile(string sFileName) { return image.Save(sFileName, () => image.Tiff(Compression.CCITTFAX4)); }
        public object SaveAsGroup4TiffArray() { return image.Tiff(Compression.CCITTFAX4); }
        public short SaveAsJPEGTiffFile(string sFileName) { return image.Save(sFileName, () => image.Tiff(Compression.JPEG)); }
        public object SaveAsJPEGTiffArray() { return image.Tiff(Compression.JPEG); }
        public short SaveAsJPEGFile(string sFileName) { return image.Save(sFileName, image.Jpeg); }
        public object SaveAsJPEGArray() { return image.Jpeg(); }
        public short SaveAsTIFFFile(string sFileName) { return image.Save(sFileName, () => image.Tiff(Compression.LZW)); }
        public object SaveAsTIFFArray() { return image.Tiff(Compression.LZW); }
    }

    /// <summary>Size is the scale in percent of the loaded image; Width and Height are pixels; setting them resizes the pages.</summary>
    public class BitmapFunctionsClass : BitmapFunctions
    {
        private readonly ImageClass image;
        public BitmapFunctionsClass() : this(new ImageClass()) { }
        internal BitmapFunctionsClass(ImageClass image) { this.image = image; }

        private void Resize(Func<int, System.Drawing.Bitmap, System.Drawing.Bitmap> source, Func<System.Drawing.Bitmap, Size> size)
        {
            for (int i = 0; i < image.pages.Count; i++)
            {
                var src = source(i, image.pages[i]); var s = size(src);
                var dst = new System.Drawing.Bitmap(Math.Max(1, s.Width), Math.Max(1, s.Height), PixelFormat.Format24bppRgb);
                dst.SetResolution(image.pages[i].HorizontalResolution, image.pages[i].VerticalResolution);
                using (var g = Graphics.FromImage(dst)) { g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic; g.DrawImage(src, 0, 0, dst.Width, dst.Height); }
                int bits = System.Drawing.Image.GetPixelFormatSize(image.pages[i].PixelFormat);
                image.pages[i] = bits == 1 || bits == 8 ? ImageClass.Convert(dst, bits) : dst;
            }
        }
        public int Size
        {
            get { return image.scale; }
            set
            {
                if (value <= 0) throw new ArgumentOutOfRangeException("Size");
                image.scale = value;
                Resize((i, p) => image.loaded[i], src => new Size(src.Width * value / 100, src.Height * value / 100));
            }
        }
        public short XResolution { get { return (short)Math.Round(image.First.HorizontalResolution); } set { foreach (var p in image.pages) p.SetResolution(value, p.VerticalResolution); } }
        public short YResolution { get { return (short)Math.Round(image.First.VerticalResolution); } set { foreach (var p in image.pages) p.SetResolution(p.HorizontalResolution, value); } }
        public float Width { get { return image.First.Width; } set { Resize((i, p) => p, src => new Size((int)value, src.Height)); } }
        public float Height { get { return image.First.Height; } set { Resize((i, p) => p, src => new Size(src.Width, (int)value)); } }
        /// <summary>Turns every page clockwise by 90, 180 or 270 degrees.</summary>
        public short Rotate(int iDegree)
        {
            int d = ((iDegree % 360) + 360) % 360;
            if (d % 90 != 0 || image.pages.Count == 0) return -1;
            for (int i = 0; i < image.pages.Count; i++) { image.pages[i] = Turn(image.pages[i], d); image.loaded[i] = Turn(image.loaded[i], d); }
            return 0;
        }
        /// <summary>The page turned clockwise by d degrees, pixel by pixel, at its depth.</summary>
        private static System.Drawing.Bitmap Turn(System.Drawing.Bitmap page, int d)
        {
            if (d == 0) return page;
            using (var src = ImageClass.Convert(page, 24))
            {
                int w = src.Width, h = src.Height, dw = d == 180 ? w : h, dh = d == 180 ? h : w;
                var dst = new System.Drawing.Bitmap(dw, dh, PixelFormat.Format24bppRgb);
                dst.SetResolution(d == 180 ? page.HorizontalResolution : page.VerticalResolution, d == 180 ? page.VerticalResolution : page.HorizontalResolution);
                var sd = src.LockBits(new Rectangle(0, 0, w, h), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb);
                var dd = dst.LockBits(new Rectangle(0, 0, dw, dh), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
                var a = new byte[sd.Stride * h]; var b = new byte[dd.Stride * dh];
                Marshal.Copy(sd.Scan0, a, 0, a.Length);
                for (int y = 0; y < h; y++)
                    for (int x = 0; x < w; x++)
                    {
                        int nx = d == 90 ? h - 1 - y : d == 180 ? w - 1 - x : y, ny = d == 90 ? x : d == 180 ? h - 1 - y : w - 1 - x;
                        Buffer.BlockCopy(a, y * sd.Stride + x * 3, b, ny * dd.Stride + nx * 3, 3);
                    }
                Marshal.Copy(b, 0, dd.Scan0, b.Length);
                src.UnlockBits(sd); dst.UnlockBits(dd);
                int depth = ImageClass.Depth(page);
                page.Dispose();
                if (depth != 1 && depth != 8) return dst;
                using (dst) return ImageClass.Convert(dst, depth);
            }
        }
    }

    /// <summary>InfoBits is the depth of the pages (setting it converts them); InfoFormat the code of the loaded file's format.</summary>
    public class InfoFunctionsClass : InfoFunctions
    {
        private readonly ImageClass image;
        public InfoFunctionsClass() : this(new ImageClass()) { }
        internal InfoFunctionsClass(ImageClass image) { this.image = image; }
        public short InfoBits
        {
            get { return (short)System.Drawing.Image.GetPixelFormatSize(image.First.PixelFormat); }
            set { for (int i = 0; i < image.pages.Count; i++) image.pages[i] = ImageClass.Convert(image.pages[i], value); }
        }
        public short InfoFormat { get { return image.format; } set { image.format = value; } }
    }

    /// <summary>The resolution (dpi) that PDF pages are sized by when the image's own is not used; 0 means the image's.</summary>
    public class PDFPropertiesClass : PDFProperties
    {
        public int XResolution { get; set; }
        public int YResolution { get; set; }
    }

    /// <summary>Prints the first page to the default printer. PrintStart opens a print job and returns its handle, Render places
    /// the image on it (inches), PrintEnd prints it.</summary>
    public class PrinterFunctionsClass : PrinterFunctions
    {
        private readonly ImageClass image;
        private static readonly Dictionary<int, List<RectangleF>> jobs = new Dictionary<int, List<RectangleF>>();
        private static int nextJob;
        public PrinterFunctionsClass() : this(new ImageClass()) { }
        internal PrinterFunctionsClass(ImageClass image) { this.image = image; }

        public void PrintImage(float fLeft, float fTop, float fWidth, float fHeight)
        {
            int job = PrintStart();
            if (Render(job, fLeft, fTop, fWidth, fHeight) != 0) { jobs.Remove(job); throw new InvalidOperationException("No image loaded"); }
            PrintEnd(job);
        }
        public short Render(int hDC, float fLeft, float fTop, float fWidth, float fHeight)
        {
            if (!jobs.ContainsKey(hDC) || image.pages.Count == 0) return -1;
            jobs[hDC].Add(new RectangleF(fLeft, fTop, fWidth, fHeight));
            return 0;
        }
        public int PrintStart() { int job = ++nextJob; jobs[job] = new List<RectangleF>(); return job; }
        public void PrintEnd(int hDC)
        {
            List<RectangleF> places;
            if (!jobs.TryGetValue(hDC, out places)) throw new ArgumentException("No print job " + hDC);
            jobs.Remove(hDC);
            using (var doc = new PrintDocument())
            {
                doc.PrintPage += (s, e) =>
                {
                    e.Graphics.PageUnit = GraphicsUnit.Inch;
                    foreach (var r in places) e.Graphics.DrawImage(image.First, r);
                };
                doc.Print();
            }
        }
    }
}
