/*
 * Provides the engine layer that the imaging classes call into. Small unmanaged blocks are
 * allocated zero-filled, and each native object stores an m_Key that maps it to a managed payload
 * in Store, such as a Raster, a Bytes buffer, a file's bytes or an output path. ImagingHelpers and
 * PixelBufferIO sit on that mapping: they read rasters back from native pointers, crop and fill
 * them, read files and buffers, and convert rasters to and from packed pixel arrays in each
 * PixelArrayFormat layout. ReleaseNative frees reference-counted objects when their count reaches
 * zero. TIFF output goes through a wrapper opened for writing that holds the destination path.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;
using ImagingEngine;

/// <summary>Entry points of the native engine that the managed half calls, handing on to the engine stand-in (stubs/ImagingEngine).</summary>
internal unsafe partial class Module1
{
    /// <summary>
    /// AllocHGlobal does not clear memory, so every byte is zeroed here and each field of a new
    /// native object starts at zero.
    /// </summary>
    internal static void* @new(uint size) { byte* p = (byte*)Marshal.AllocHGlobal((int)size).ToPointer(); for (uint i = 0; i < size; i++) p[i] = 0; return p; }

    internal static void delete(void* p, uint size) { if (p != null) Marshal.FreeHGlobal(new IntPtr(p)); }

    internal static CECCharBuffer* CloneCharBuffer(CECCharBuffer* p) { Store.Construct(p, new Bytes()); return p; }

    /// <summary>
    /// The buffer is rebuilt around a fresh Bytes of the requested size rather than growing the
    /// existing one.
    /// </summary>
    internal static CECCharBuffer* ResizeCharBuffer(CECCharBuffer* p, int size) { var b = new Bytes(); b.Resize(size); Store.Construct(p, b); return p; }

    internal static int GetCharBufferLength(CECCharBuffer* p) { return Store.Bytes(p->m_Key).Length; }

    internal static byte* GetCharBufferData(CECCharBuffer* p) { return (byte*)Store.Bytes(p->m_Key).Data; }

    /// <summary>
    /// A null buffer pointer yields an empty array instead of throwing, and the TIFF and JPEG
    /// probes below pass that on.
    /// </summary>
    internal static byte[] Content(CECCharBuffer* p) { return p == null ? new byte[0] : Store.Bytes(p->m_Key).ToArray(); }

    internal static CITiffIO.ETiffType GetTiffType(CECCharBuffer* p) { return Store.TiffType(Content(p)); }

    /// <summary>
    /// The wrapper must have been opened for reading, because only then does its Store entry hold a
    /// byte array; a write-mode wrapper holds the path string, and this cast throws.
    /// </summary>
    internal static CITiffIO.ETiffType GetTiffType(CITiffWrapper* p) { return Store.TiffType((byte[])Store.Get(p->m_Key)); }

    internal static bool CTiff_CIsTiff(CECCharBuffer* p) { return Store.IsTiff(Content(p)); }

    internal static CIJPegIO.EJPegType CJpeg_Type(CECCharBuffer* p) { return Store.JpegType(Content(p)); }

    /// <summary>Opens a file for reading (mode "r") or a new one for writing; the wrapper holds the file's bytes.</summary>
    internal static CITiffWrapper* OpenTiffFile(string path, bool write)
    {
        CITiffWrapper* t = (CITiffWrapper*)@new(4u);
        // Read mode loads the whole file at once, so a missing file fails here with
        // File.ReadAllBytes' exception; write mode only records the path, and nothing is written
        // until WriteImageToTiff.
        t->m_Key = Store.Add(write ? (object)path : File.ReadAllBytes(path));
        return t;
    }

    internal static void CloseTiffFile(CITiffWrapper* t) { Store.Remove(t->m_Key); }

    internal static CITiffIO.ETiffCompression ToTiffCompression(CompressionFormat format, ImageType type)
    {
        switch (format)
        {
            case CompressionFormat.ComprNone: return CITiffIO.ETiffCompression.None;
            case CompressionFormat.ComprLZW: return CITiffIO.ETiffCompression.LZW;
            case CompressionFormat.ComprPACKBITS: return CITiffIO.ETiffCompression.PackBits;
            case CompressionFormat.ComprZLIB: return CITiffIO.ETiffCompression.ZLib;
            case CompressionFormat.BinCCITTRle: return CITiffIO.ETiffCompression.CCITTRle;
            case CompressionFormat.BinCCITTFax3: return CITiffIO.ETiffCompression.CCITTFax3;
            case CompressionFormat.BinCCITTFax4: return CITiffIO.ETiffCompression.CCITTFax4;
            case CompressionFormat.GreyJpeg: return CITiffIO.ETiffCompression.Jpeg;
            // Any other format, including ones not mapped above, falls back by image type: binary
            // images get CCITT Fax4 and all others LZW.
            default: return type == ImageType.ImageBin ? CITiffIO.ETiffCompression.CCITTFax4 : CITiffIO.ETiffCompression.LZW;
        }
    }

    internal static void WriteImageToTiff(CIImageColour* image, CITiffWrapper* tiff, CITiffIO.ETiffCompression mode, int quality)
    {
        // Colour images always raise ImagingException on this path.
        throw new ImagingException("Colour images are not held by this engine");
    }

    internal static void WriteImageToTiff(CIImageGrey* image, CITiffWrapper* tiff, CITiffIO.ETiffCompression mode, int quality)
    {
        // Casting the entry to string requires a wrapper opened for writing, and the encoded TIFF
        // replaces the whole file.
        File.WriteAllBytes((string)Store.Get(tiff->m_Key), Store.WriteTiff(ImagingHelpers.RasterOf(image), mode));
    }

    internal static void WriteImageToTiff(CIImage* image, CITiffWrapper* tiff, CITiffIO.ETiffCompression mode, int quality)
    {
        File.WriteAllBytes((string)Store.Get(tiff->m_Key), Store.WriteTiff(ImagingHelpers.RasterOf(image), mode));
    }

    internal static int GetGreyWidth(CIImageGrey* p) { return p->GetGreyWidth(); }

    internal static int GetGreyHeight(CIImageGrey* p) { return p->GetGreyHeight(); }

    internal static void SetGreyPoint(CIImageGrey* p, CECPoint* point) { p->SetGreyPoint(point); }

    /// <summary>
    /// The two values are stored as the raster's horizontal and vertical resolution.
    /// </summary>
    internal static void SetGreyOrigin(CIImageGrey* p, float xRes, float yRes) { Raster r = ImagingHelpers.RasterOf(p); r.XRes = xRes; r.YRes = yRes; }

    /// <summary>
    /// An empty handle reports 0 without creating a native image; the two setters below do create
    /// one through ObtainNative.
    /// </summary>
    internal static double cGetImageXRES(NativeGreyHandle h) { return h.IsEmpty ? 0 : ImagingHelpers.RasterOf(h.GetNative()).XRes; }

    internal static double cGetImageYRES(NativeGreyHandle h) { return h.IsEmpty ? 0 : ImagingHelpers.RasterOf(h.GetNative()).YRes; }

    internal static void cSetImageXRES(NativeGreyHandle h, double value) { ImagingHelpers.RasterOf(h.ObtainNative()).XRes = value; }

    internal static void cSetImageYRES(NativeGreyHandle h, double value) { ImagingHelpers.RasterOf(h.ObtainNative()).YRes = value; }

    internal static BITMAPV4HEADER* CImageS_GetMSBitmapV4Info(int bits, int width, int height, double dpiX, double dpiY)
    {
        BITMAPV4HEADER* h = (BITMAPV4HEADER*)@new((uint)sizeof(BITMAPV4HEADER));
        // A negative height marks the bitmap as top-down, matching rasters that store row 0 first.
        h->bV4Size = (uint)sizeof(BITMAPV4HEADER); h->bV4Width = width; h->bV4Height = -height; h->bV4Planes = 1; h->bV4BitCount = (ushort)bits;
        // Dots per inch become pixels per metre by dividing by 0.0254: 300 dpi gives 300 / 0.0254
        // = 11811.02, which rounds to 11811.
        h->bV4XPelsPerMeter = (int)Math.Round(dpiX / 0.0254); h->bV4YPelsPerMeter = (int)Math.Round(dpiY / 0.0254);
        return h;
    }

    internal static void CImageS_ReleaseMSBitmapV4Info(BITMAPV4HEADER* h) { delete(h, 0u); }
}

namespace BRAROZO.X4D.Imaging
{
    public class ImagingException : Exception
    {
        public ImagingException(string message) : base(message) { }
    }
}

namespace BRAROZO.X4D.Imaging.Internal
{
    internal static class Error
    {
        internal static void Throw(string message, params string[] details)
        {
            // This never returns normally; for example Throw("File not found", path) gives "File
            // not found: " followed by the path, and several details are joined with commas.
            throw new ImagingException(details.Length == 0 ? message : message + ": " + string.Join(", ", details));
        }
    }

}

namespace BRAROZO.X4D.Imaging
{
    internal static unsafe class NativeHelpers
    {
        /// <summary>Allocates an empty native image (or buffer) of the given kind.</summary>
        internal static T* AllocNative<T>() where T : unmanaged
        {
            T* p = (T*)Module1.@new(16u);
            // CIImage gets an empty 1-bit raster and every other type an empty 8-bit one, so the
            // type argument alone picks binary or greyscale.
            Store.Construct(p, typeof(T) == typeof(CIImage) ? new Raster(0, 0, 1) : (object)new Raster(0, 0, 8));
            return p;
        }

        /// <summary>
        /// The 16-byte block size used here, in AllocNative and in NewGrey matches the size
        /// ReleaseNative passes to delete.
        /// </summary>
        internal static CIImage* NewBin(Raster r) { CIImage* p = (CIImage*)Module1.@new(16u); Store.Construct(p, r); return p; }

        internal static CIImageGrey* NewGrey(Raster r) { CIImageGrey* p = (CIImageGrey*)Module1.@new(16u); Store.Construct(p, r); return p; }
    }

    internal static unsafe class ImagingHelpers
    {
        /// <summary>
        /// Any native object is read through a CECObject pointer to reach its m_Key, and a null
        /// pointer gives a null Raster.
        /// </summary>
        internal static Raster RasterOf(void* native) { return native == null ? null : Store.Raster(((CECObject*)native)->m_Key); }

        /// <summary>Drops one reference; the last one frees the object.</summary>
        internal static void ReleaseNative(CECObject* obj)
        {
            if (obj == null) return;
            // A count of 2 drops to 1 and returns; only the call that brings the count to 0 or
            // below frees anything.
            obj->m_RefCount--;
            if (obj->m_RefCount > 0) return;
            object payload = Store.Get(obj->m_Key);
            Bytes bytes = payload as Bytes;
            // A byte payload is cut to zero length before its Store entry is removed.
            if (bytes != null) bytes.Resize(0);
            Store.Remove(obj->m_Key);
            Module1.delete(obj, 16u);
        }

        internal static double GetXResolution(NativeBinHandle h) { return h.IsEmpty ? 0 : RasterOf(h.GetNative()).XRes; }

        internal static double GetYResolution(NativeBinHandle h) { return h.IsEmpty ? 0 : RasterOf(h.GetNative()).YRes; }

        internal static void SetXResolution(NativeBinHandle h, double value) { RasterOf(h.ObtainNative()).XRes = value; }

        internal static void SetYResolution(NativeBinHandle h, double value) { RasterOf(h.ObtainNative()).YRes = value; }

        internal static CIImageGrey* GetNativeGrey(Image image)
        {
            // A null image and one of another type both fail here; Error.Throw never returns, so
            // the line below runs only for greyscale images.
            if (image == null || image.ImageType != ImageType.ImageGrey) Error.Throw("Greyscale image expected");
            return image.GetNativeGrey();
        }

        internal static CIImageGrey* GetNativeGrey(ImageGrey image)
        {
            if (image == null || image.IsEmpty) Error.Throw("Greyscale image expected");
            return image.GetNative();
        }

        internal static Raster Crop(Raster r, Int32Rect rect)
        {
            int x0 = Math.Max(0, rect.X), y0 = Math.Max(0, rect.Y);
            // The rectangle is clipped to the image: on an 8×8 image, rect (-5, 0, 10, 10) becomes
            // x 0..5 and y 0..8, giving a 5×8 result.
            int x1 = Math.Min(r.Width, rect.X + rect.Width), y1 = Math.Min(r.Height, rect.Y + rect.Height);
            // A rectangle lying wholly outside, or left with zero width or height after clipping,
            // throws with the rectangle in the message.
            if (x1 <= x0 || y1 <= y0) Error.Throw("Rectangle outside the image", rect.ToString());
            var c = new Raster(x1 - x0, y1 - y0, r.Bits) { XRes = r.XRes, YRes = r.YRes };
            // Each clipped row is copied in one block, since rows are stored one after another
            // with a stride equal to the width.
            for (int y = y0; y < y1; y++) Array.Copy(r.Pix, y * r.Width + x0, c.Pix, (y - y0) * c.Width, c.Width);
            return c;
        }

        /// <summary>Fills a rectangle; black is 1 in a binary image and 0 in a greyscale one.</summary>
        internal static void Fill(Raster r, Int32Rect rect, bool black)
        {
            byte v = (byte)(r.Bits == 1 ? (black ? 1 : 0) : (black ? 0 : 255));
            // Parts of the rectangle outside the image are skipped silently, so unlike Crop an
            // out-of-range rectangle is not an error.
            for (int y = Math.Max(0, rect.Y); y < Math.Min(r.Height, rect.Y + rect.Height); y++)
                for (int x = Math.Max(0, rect.X); x < Math.Min(r.Width, rect.X + rect.Width); x++)
                    r.Pix[y * r.Width + x] = v;
        }

        internal static Int32Rect All(Raster r) { return new Int32Rect(0, 0, r.Width, r.Height); }

        internal static Raster ReadFile(string filePath, FileFormat fileFormat)
        {
            // Checked first, so a missing path raises ImagingException with the path instead of
            // the file API's own exception.
            if (!File.Exists(filePath)) Error.Throw("File not found", filePath);
            Raster r = Store.ReadImage(File.ReadAllBytes(filePath));
            // After decoding, a format for which IsBinary holds needs a 1-bit raster and one for
            // which IsGreyscale holds needs an 8-bit raster; other formats impose no depth check.
            if (fileFormat.IsBinary() && r.Bits != 1) Error.Throw("Binary image expected", filePath);
            if (fileFormat.IsGreyscale() && r.Bits != 8) Error.Throw("Greyscale image expected", filePath);
            return r;
        }

        internal static Raster ReadBuffer(CharBuffer buffer)
        {
            if (CharBuffer.IsNullOrEmpty(buffer)) Error.Throw("Empty buffer");
            return Store.ReadImage(Module1.Content(buffer.GetNative()));
        }

        internal static CompressionFormat Compression(TiffParams tiffPar) { return tiffPar == null ? TiffParams.DefaultCompression : tiffPar.Compression; }

        internal static CharBuffer ToBuffer(byte[] data) { return new CharBuffer(data); }

        internal static void WriteFile(Raster r, string filePath, TiffParams tiffPar)
        {
            // The bit depth picks the image type passed on, which changes the result only when the
            // compression falls through to the default case.
            File.WriteAllBytes(filePath, Store.WriteTiff(r, Module1.ToTiffCompression(Compression(tiffPar), r.Bits == 1 ? ImageType.ImageBin : ImageType.ImageGrey)));
        }
    }

    /// <summary>Conversion between native images and pixel arrays in the layouts of PixelArrayFormat.</summary>
    internal static unsafe class PixelBufferIO
    {
        private static int Align(PixelArrayFormat f)
        {
            switch (f)
            {
                case PixelArrayFormat.B_ALIGN_4_LE_L2R: case PixelArrayFormat.G_ALIGN_4_L2R: case PixelArrayFormat.G_ALIGN_4_LE_L2R: return 4;
                case PixelArrayFormat.B_ALIGN_2_LE_L2R: case PixelArrayFormat.B_ALIGN_2_LE_R2L: case PixelArrayFormat.B_ALIGN_2_BE_L2R:
                case PixelArrayFormat.B_ALIGN_2_BE_R2L: case PixelArrayFormat.G_ALIGN_2_LE_L2R: return 2;
                default: return 1;
            }
        }

        /// <summary>
        /// Every format declared at or before B_ALIGN_4_LE_L2R is treated as a packed binary
        /// layout.
        /// </summary>
        private static bool Binary(PixelArrayFormat f) { return f <= PixelArrayFormat.B_ALIGN_4_LE_L2R; }

        internal static int Stride(PixelArrayFormat f, int width)
        {
            int a = Align(f), bytes = Binary(f) ? (width + 7) / 8 : width;
            // The row's byte count is rounded up to the alignment: a 20-pixel binary row needs 3
            // bytes, padded to 4 at 4-byte alignment; a 10-pixel row needs 2 bytes, already
            // 2-aligned.
            return (bytes + a - 1) / a * a;
        }

        private static int ByteIndex(PixelArrayFormat f, int rowStart, int byteInRow)
        {
            // Big-endian 16-bit units swap the two bytes of each unit.
            bool be = f == PixelArrayFormat.B_ALIGN_2_BE_L2R || f == PixelArrayFormat.B_ALIGN_2_BE_R2L;
            // With byteInRow ^ 1, byte 0 maps to 1, byte 1 to 0, byte 2 to 3, and so on.
            return be ? rowStart + (byteInRow ^ 1) : rowStart + byteInRow;
        }

        private static int Mask(PixelArrayFormat f, int x)
        {
            bool r2l = f == PixelArrayFormat.B_ALIGN_1_LE_R2L || f == PixelArrayFormat.B_ALIGN_2_LE_R2L || f == PixelArrayFormat.B_ALIGN_2_BE_R2L;
            // Right-to-left layouts put pixel 0 in the lowest bit (x = 3 gives 0x08); the others
            // fill from the highest bit (x = 3 gives 0x10).
            return r2l ? 1 << (x & 7) : 0x80 >> (x & 7);
        }

        internal static byte[] ToArray(Raster r, PixelArrayFormat f)
        {
            int stride = Stride(f, r.Width);
            // A new array is all zeros, so padding bytes and white binary pixels need no writing;
            // only black bits are set.
            var a = new byte[stride * r.Height];
            for (int y = 0; y < r.Height; y++)
                for (int x = 0; x < r.Width; x++)
                {
                    byte v = r.Pix[y * r.Width + x];
                    if (Binary(f))
                    {
                        // A 1-bit source pixel is black when non-zero; an 8-bit one counts as
                        // black below 128, so 127 packs as black and 128 as white.
                        bool black = r.Bits == 1 ? v != 0 : v < 128;
                        if (black) a[ByteIndex(f, y * stride, x >> 3)] |= (byte)Mask(f, x);
                    }
                    else a[y * stride + x] = r.Bits == 1 ? (byte)(v != 0 ? 0 : 255) : v;
                }
            return a;
        }

        internal static Raster FromArray(byte[] a, PixelArrayFormat f, int width, int height, double xRes, double yRes)
        {
            int stride = Stride(f, width);
            // The array must cover stride × height bytes; for example, 20-pixel binary rows at
            // 4-byte alignment need 4 × height bytes.
            if (a == null || a.Length < stride * height) Error.Throw("Pixel array too small", f.ToString());
            // The bit depth comes from the layout, not the data: binary layouts give 1-bit pixels
            // stored as 0 or 1.
            var r = new Raster(width, height, Binary(f) ? 1 : 8) { XRes = xRes, YRes = yRes };
            for (int y = 0; y < height; y++)
                for (int x = 0; x < width; x++)
                    r.Pix[y * width + x] = Binary(f)
                        ? (byte)((a[ByteIndex(f, y * stride, x >> 3)] & Mask(f, x)) != 0 ? 1 : 0)
                        : a[y * stride + x];
            return r;
        }

        internal static CharBuffer ImageToBuffer(CIImage* image, PixelArrayFormat format) { return new CharBuffer(ToArray(ImagingHelpers.RasterOf(image), format)); }

        internal static CharBuffer ImageToBuffer(CIImageGrey* image, PixelArrayFormat format) { return new CharBuffer(ToArray(ImagingHelpers.RasterOf(image), format)); }

        internal static Raster BufferToRaster(PixelArrayFormat format, CharBuffer buffer, int width, int height, double xRes, double yRes)
        {
            return FromArray(Module1.Content(buffer.GetNative()), format, width, height, xRes, yRes);
        }
    }
}

namespace BRAROZO.X4D.Imaging
{
    internal unsafe partial class BitmapHeaderWrapper
    {
        /// <summary>
        /// The two headers differ only in bit count, 8 for greyscale and 1 for binary.
        /// </summary>
        private void CreateGreyscale(int width, int height, double dpiX, double dpiY) { m_BMI = Module1.CImageS_GetMSBitmapV4Info(8, width, height, dpiX, dpiY); }

        private void CreateBinary(int width, int height, double dpiX, double dpiY) { m_BMI = Module1.CImageS_GetMSBitmapV4Info(1, width, height, dpiX, dpiY); }
    }

    public unsafe partial class ImageFormatDetector
    {

        public bool IsTiff
        {
            get
            {
                // The first four bytes are read once and the answer is cached, so later calls do
                // not touch the file.
                if (!m_IsTiff.HasValue) m_IsTiff = ImagingEngine.Store.IsTiff(Head());
                return m_IsTiff.Value;
            }
        }

        public FileFormat JpegFormat
        {
            get
            {
                if (!m_JpegFormat.HasValue)
                {
                    // The whole file is read only when its header already looks like JPEG;
                    // otherwise the type counts as unknown and maps to FileFormat.Any.
                    switch (ImagingEngine.Store.IsJpeg(Head()) ? ImagingEngine.Store.JpegType(System.IO.File.ReadAllBytes(m_FilePath)) : CIJPegIO.EJPegType.JpegUnknown)
                    {
                        case CIJPegIO.EJPegType.JpegGreyscale: m_JpegFormat = FileFormat.JpegGrey; break;
                        case CIJPegIO.EJPegType.JpegColor: m_JpegFormat = FileFormat.JpegAny; break;
                        default: m_JpegFormat = FileFormat.Any; break;
                    }
                }
                return m_JpegFormat.Value;
            }
        }

        private byte[] Head()
        {
            // A missing file, or one shorter than four bytes, gives an empty header instead of an
            // error.
            if (!System.IO.File.Exists(m_FilePath)) return new byte[0];
            using (var f = System.IO.File.OpenRead(m_FilePath))
            {
                var head = new byte[4];
                return f.Read(head, 0, 4) == 4 ? head : new byte[0];
            }
        }

        private CITiffWrapper* ObtainTiff()
        {
            // Opened lazily in read mode, so the file's bytes are loaded once on first use and
            // kept in Store.
            if (m_Tiff == null) m_Tiff = Module1.OpenTiffFile(m_FilePath, false);
            return m_Tiff;
        }
    }

    public unsafe partial class ImageGrey
    {
        private void DebugCheckCoherence()
        {
            CIImageGrey* p = m_ImageGrey.GetNative();
            // Unlike the binary check, only the reference count is tested here, not the origin.
            if (p != null && p->m_RefCount <= 0) Error.Throw("coherence check failed");
        }
    }

    static internal unsafe partial class TiffIO
    {
        static internal void ImageToTiffFile(CIImageGrey* image, string filePath, CompressionFormat compression, int quality)
        {
            CITiffWrapper* tiff = Module1.OpenTiffFile(filePath, true);
            // The finally block removes the Store entry and frees the 4-byte wrapper even when
            // writing throws.
            try { AppendImageToTiff(image, tiff, compression, quality); } finally { Module1.CloseTiffFile(tiff); Module1.delete(tiff, 4u); }
        }

        static internal void ImageToTiffFile(CIImage* image, string filePath, CompressionFormat compression, int quality)
        {
            CITiffWrapper* tiff = Module1.OpenTiffFile(filePath, true);
            try { AppendImageToTiff(image, tiff, compression, quality); } finally { Module1.CloseTiffFile(tiff); Module1.delete(tiff, 4u); }
        }

        static internal CharBuffer ImageToTiffBuffer(CIImageGrey* image, CompressionFormat compression, int quality)
        {
            // Passing ImageGrey makes the default compression LZW, where the binary overload below
            // gets CCITT Fax4.
            return new CharBuffer(ImagingEngine.Store.WriteTiff(ImagingHelpers.RasterOf(image), Module1.ToTiffCompression(compression, ImageType.ImageGrey)));
        }

        static internal CharBuffer ImageToTiffBuffer(CIImage* image, CompressionFormat compression, int quality)
        {
            return new CharBuffer(ImagingEngine.Store.WriteTiff(ImagingHelpers.RasterOf(image), Module1.ToTiffCompression(compression, ImageType.ImageBin)));
        }

        static internal CharBuffer ImageVecToTiffBuffer(CIImageGreyVec* images, CompressionFormat compression, int quality)
        {
            // Always throws NotSupportedException, and so does the overload below.
            throw new NotSupportedException("Image vectors are made only by the native engine, which is not here");
        }

        static internal CharBuffer ImageVecToTiffBuffer(CIImageVec* images, CompressionFormat compression, int quality)
        {
            throw new NotSupportedException("Image vectors are made only by the native engine, which is not here");
        }
    }
}
