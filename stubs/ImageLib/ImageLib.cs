// Stand-in for ImageLib, the libtiff/libjpeg wrapper that the PdfSharp fork's TiffClass (020) calls.
// Handles are IntPtr keys onto BitMiracle.LibTiff.NET Tiff objects; errors are raised as TiffErrorEvent.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using BitMiracle.LibTiff.Classic;

namespace ImageLib
{
    public delegate void TiffEventHandler(object sender, TIFFEventArgs args);

    public class TIFFEventArgs : EventArgs
    {
        public TIFFEventArgs(string module, string message) { Module = module; Message = message; }
        public string Module { get; private set; }
        public string Message { get; private set; }
    }

    public class ImageLib
    {
        private static readonly Dictionary<long, Tiff> handles = new Dictionary<long, Tiff>();
        private static long nextHandle = 1;

        public event TiffEventHandler TiffErrorEvent;

        private class Handler : TiffErrorHandler
        {
            public override void ErrorHandler(Tiff tif, string method, string format, params object[] args) { }
            public override void WarningHandler(Tiff tif, string method, string format, params object[] args) { }
        }

        static ImageLib() { Tiff.SetErrorHandler(new Handler()); }

        private static Tiff Get(IntPtr h)
        {
            lock (handles) { Tiff t; return handles.TryGetValue(h.ToInt64(), out t) ? t : null; }
        }

        public IntPtr TiffOpen(string fileName, string mode)
        {
            Tiff t = Tiff.Open(fileName, mode);
            if (t == null) return IntPtr.Zero;
            lock (handles) { long h = nextHandle++; handles[h] = t; return new IntPtr(h); }
        }

        public void TiffClose(IntPtr h)
        {
            Tiff t;
            lock (handles) { if (!handles.TryGetValue(h.ToInt64(), out t)) return; handles.Remove(h.ToInt64()); }
            t.Close();
        }

        public void TiffError(string module, string message)
        {
            if (TiffErrorEvent != null) TiffErrorEvent(this, new TIFFEventArgs(module, message));
        }

        public string TiffFileName(IntPtr h) { return Get(h).FileName(); }
        public string TiffGetVersion() { return Tiff.GetVersion(); }
        public int TiffScanlineSize(IntPtr h) { return Get(h).ScanlineSize(); }
        public int TiffStripSize(IntPtr h) { return Get(h).StripSize(); }
        public uint TiffNumberOfStrips(IntPtr h) { return (uint)Get(h).NumberOfStrips(); }
        public uint TiffDefaultStripSize(IntPtr h, uint request) { return (uint)Get(h).DefaultStripSize((int)request); }
        public int TiffWriteDirectory(IntPtr h) { return Get(h).WriteDirectory() ? 1 : 0; }
        public int TiffReadDirectory(IntPtr h) { return Get(h).ReadDirectory() ? 1 : 0; }

        public int TiffReadEncodedStrip(IntPtr h, int strip, byte[] buf, int offset, int size)
        {
            return Get(h).ReadEncodedStrip(strip, buf, offset, size);
        }

        public int TiffReadEncodedStrip(IntPtr h, uint strip, byte[] buf, int offset, int size)
        {
            return TiffReadEncodedStrip(h, (int)strip, buf, offset, size);
        }

        public int TiffWriteEncodedStrip(IntPtr h, int strip, byte[] buf, int offset, int size)
        {
            return Get(h).WriteEncodedStrip(strip, buf, offset, size);
        }

        public int TiffWriteEncodedStrip(IntPtr h, uint strip, byte[] buf, int offset, int size)
        {
            return TiffWriteEncodedStrip(h, (int)strip, buf, offset, size);
        }

        /// <summary>Reads the page as RGBA bytes (R, G, B, A per pixel).</summary>
        public int TiffReadRGBAImageOriented(IntPtr h, uint width, uint height, byte[] buf, int orientation, int stopOnError)
        {
            int[] raster = new int[width * height];
            if (!Get(h).ReadRGBAImageOriented((int)width, (int)height, raster, (Orientation)orientation, stopOnError != 0))
                return 0;
            Buffer.BlockCopy(raster, 0, buf, 0, raster.Length * 4);
            return 1;
        }

        private FieldValue[] Field(IntPtr h, uint tag) { return Get(h).GetField((TiffTag)tag); }

        /// <summary>
        /// Each overload hands back only the tag's first FieldValue, whereas libtiff's TIFFGetField
        /// fills one out-argument per value of a multi-valued tag (three for a colour map).
        /// </summary>
        public int TiffGetField(IntPtr h, uint tag, ref int v) { var f = Field(h, tag); if (f == null) return 0; v = f[0].ToInt(); return 1; }
        public int TiffGetField(IntPtr h, uint tag, ref uint v) { var f = Field(h, tag); if (f == null) return 0; v = f[0].ToUInt(); return 1; }
        public int TiffGetField(IntPtr h, uint tag, ref ushort v) { var f = Field(h, tag); if (f == null) return 0; v = f[0].ToUShort(); return 1; }
        public int TiffGetField(IntPtr h, uint tag, ref float v) { var f = Field(h, tag); if (f == null) return 0; v = f[0].ToFloat(); return 1; }
        public int TiffGetField(IntPtr h, uint tag, ref string v) { var f = Field(h, tag); if (f == null) return 0; v = f[0].ToString(); return 1; }

        public int TiffSetField(IntPtr h, uint tag, params object[] values) { return Get(h).SetField((TiffTag)tag, values) ? 1 : 0; }

        public bool jpeg_SaveToMem(Bitmap bitmap, Stream stream, int quality)
        {
            ImageCodecInfo codec = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
            EncoderParameters ep = new EncoderParameters(1);
            ep.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)quality);
            bitmap.Save(stream, codec, ep);
            return true;
        }
    }
}
