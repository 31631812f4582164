// Stands in for the native C++ imaging engine's object heap, TIFF/JPEG codecs (CITiffIO, CIJPegIO),
// binarisation (CBinarisation) and rotation (CIRotateScale). Pixels are held in managed arrays;
// TIFF goes through BitMiracle.LibTiff.NET, other formats through System.Drawing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using BitMiracle.LibTiff.Classic;

namespace ImagingEngine
{
    /// <summary>One image: one byte per pixel (binary: 1 = black; grey: 0 = black .. 255 = white).</summary>
    public unsafe class Raster
    {
        public int Width, Height, Bits;
        public byte[] Pix;
        public double XRes, YRes;
        public CECPoint* Origin;

        public Raster(int width, int height, int bits)
        {
            Width = width; Height = height; Bits = bits; Pix = new byte[width * height];
        }

        public void SetOrigin(CECPoint* p)
        {
            if (p == null) { if (Origin != null) { Origin->x = 0; Origin->y = 0; } return; }
            if (Origin == null) Origin = (CECPoint*)Marshal.AllocHGlobal(sizeof(CECPoint));
            *Origin = *p;
        }

        public Raster Clone()
        {
            var r = new Raster(Width, Height, Bits) { XRes = XRes, YRes = YRes };
            Array.Copy(Pix, r.Pix, Pix.Length);
            return r;
        }
    }

    /// <summary>A native byte buffer (CECCharBuffer) in unmanaged memory.</summary>
    public class Bytes
    {
        public IntPtr Data = IntPtr.Zero;
        public int Length;

        public void Resize(int size)
        {
            if (Data != IntPtr.Zero) Marshal.FreeHGlobal(Data);
            Length = Math.Max(size, 0);
            Data = Length > 0 ? Marshal.AllocHGlobal(Length) : IntPtr.Zero;
        }

        public byte[] ToArray()
        {
            var a = new byte[Length];
            if (Length > 0) Marshal.Copy(Data, a, 0, Length);
            return a;
        }

        public void From(byte[] a)
        {
            Resize(a.Length);
            if (a.Length > 0) Marshal.Copy(a, 0, Data, a.Length);
        }
    }

    public static unsafe class Store
    {
        private static readonly Dictionary<int, object> s_Objects = new Dictionary<int, object>();
        private static int s_Next;

        public static int Add(object o)
        {
            lock (s_Objects) { s_Objects[++s_Next] = o; return s_Next; }
        }

        public static object Get(int key)
        {
            lock (s_Objects) { object o; s_Objects.TryGetValue(key, out o); return o; }
        }

        public static void Set(int key, object o) { lock (s_Objects) s_Objects[key] = o; }

        public static void Remove(int key) { lock (s_Objects) s_Objects.Remove(key); }

        public static Raster Raster(int key) { return (Raster)Get(key); }

        public static Bytes Bytes(int key) { return (Bytes)Get(key); }

        /// <summary>Places a new native object of the given payload into the block p (16 bytes).</summary>
        public static void Construct(void* p, object payload)
        {
            CECObject* o = (CECObject*)p;
            // Unlike a C++ object, whose first word points to its class's virtual function table,
            // m_Vtbl is left 0 and m_RefCount starts at 0; the object's only state is its key into
            // s_Objects.
            o->m_Vtbl = 0; o->m_RefCount = 0; o->m_Key = Add(payload);
        }

        #region TIFF (CITiffIO)

        public static bool IsTiff(byte[] data)
        {
            return data != null && data.Length >= 4 &&
                ((data[0] == 0x49 && data[1] == 0x49 && data[2] == 42 && data[3] == 0) ||
                 (data[0] == 0x4D && data[1] == 0x4D && data[2] == 0 && data[3] == 42));
        }

        public static bool IsJpeg(byte[] data)
        {
            return data != null && data.Length >= 3 && data[0] == 0xFF && data[1] == 0xD8 && data[2] == 0xFF;
        }

        private static Tiff Open(byte[] data)
        {
            return Tiff.ClientOpen("in", "r", new MemoryStream(data), new TiffStream());
        }

        public static CITiffIO.ETiffType TiffType(byte[] data)
        {
            if (!IsTiff(data)) return CITiffIO.ETiffType.TiffUnknown;
            using (Tiff t = Open(data))
            {
                int spp = t.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)[0].ToInt();
                int bps = t.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)[0].ToInt();
                if (spp >= 3) return CITiffIO.ETiffType.TiffColor;
                return bps == 1 ? CITiffIO.ETiffType.TiffBinary : CITiffIO.ETiffType.TiffGrey;
            }
        }

        public static Raster ReadTiff(byte[] data, short page = 0)
        {
            using (Tiff t = Open(data))
            {
                if (!t.SetDirectory(page)) throw new ArgumentOutOfRangeException(nameof(page));
                int w = t.GetField(TiffTag.IMAGEWIDTH)[0].ToInt();
                int h = t.GetField(TiffTag.IMAGELENGTH)[0].ToInt();
                int bps = t.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)[0].ToInt();
                int spp = t.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)[0].ToInt();
                Raster r;
                if (bps == 1 && spp == 1)
                {
                    Photometric pm = (Photometric)t.GetFieldDefaulted(TiffTag.PHOTOMETRIC)[0].ToInt();
                    r = new Raster(w, h, 1);
                    byte[] line = new byte[t.ScanlineSize()];
                    for (int y = 0; y < h; y++)
                    {
                        t.ReadScanline(line, y);
                        for (int x = 0; x < w; x++)
                        {
                            int bit = (line[x >> 3] >> (7 - (x & 7))) & 1;
                            // Only MINISBLACK inverts the bit. Every other photometric, palette
                            // included, takes a set bit as black, so a 1-bit palette TIFF's colour
                            // map is not consulted as the TIFF standard has it.
                            r.Pix[y * w + x] = (byte)(pm == Photometric.MINISBLACK ? 1 - bit : bit);
                        }
                    }
                }
                else
                {
                    r = new Raster(w, h, 8);
                    int[] rgba = new int[w * h];
                    t.ReadRGBAImageOriented(w, h, rgba, Orientation.TOPLEFT);
                    for (int i = 0; i < rgba.Length; i++)
                        r.Pix[i] = Grey(Tiff.GetR(rgba[i]), Tiff.GetG(rgba[i]), Tiff.GetB(rgba[i]));
                }
                // The resolution is taken as stored, whatever its RESOLUTIONUNIT. A 300 dpi page
                // saved in dots per centimetre gives about 118.11 here, and WriteTiff then labels
                // that value as per inch.
                FieldValue[] xr = t.GetField(TiffTag.XRESOLUTION), yr = t.GetField(TiffTag.YRESOLUTION);
                r.XRes = xr != null ? xr[0].ToDouble() : 0;
                r.YRes = yr != null ? yr[0].ToDouble() : 0;
                return r;
            }
        }

        public static byte[] WriteTiff(Raster r, CITiffIO.ETiffCompression compression)
        {
            var ms = new MemoryStream();
            using (Tiff t = Tiff.ClientOpen("out", "w", ms, new TiffStream()))
            {
                t.SetField(TiffTag.IMAGEWIDTH, r.Width);
                t.SetField(TiffTag.IMAGELENGTH, r.Height);
                t.SetField(TiffTag.SAMPLESPERPIXEL, 1);
                t.SetField(TiffTag.BITSPERSAMPLE, r.Bits);
                t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                t.SetField(TiffTag.ROWSPERSTRIP, r.Height);
                t.SetField(TiffTag.RESOLUTIONUNIT, ResUnit.INCH);
                t.SetField(TiffTag.XRESOLUTION, r.XRes);
                t.SetField(TiffTag.YRESOLUTION, r.YRes);
                if (r.Bits == 1)
                {
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISWHITE);
                    // A 1-bit image that asks for Jpeg, ZLib or any value not named here is
                    // written as CCITT Fax 4, not in the requested scheme.
                    Compression c = compression == CITiffIO.ETiffCompression.CCITTFax3 ? Compression.CCITTFAX3
                        : compression == CITiffIO.ETiffCompression.CCITTRle ? Compression.CCITTRLE
                        : compression == CITiffIO.ETiffCompression.None ? Compression.NONE
                        : compression == CITiffIO.ETiffCompression.LZW ? Compression.LZW
                        : compression == CITiffIO.ETiffCompression.PackBits ? Compression.PACKBITS : Compression.CCITTFAX4;
                    t.SetField(TiffTag.COMPRESSION, c);
                    byte[] line = new byte[(r.Width + 7) / 8];
                    for (int y = 0; y < r.Height; y++)
                    {
                        Array.Clear(line, 0, line.Length);
                        for (int x = 0; x < r.Width; x++)
                            if (r.Pix[y * r.Width + x] != 0) line[x >> 3] |= (byte)(0x80 >> (x & 7));
                        t.WriteScanline(line, y);
                    }
                }
                else
                {
                    t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK);
                    // An 8-bit image that asks for Jpeg or any CCITT value is written with LZW
                    // instead of the requested scheme.
                    Compression c = compression == CITiffIO.ETiffCompression.None ? Compression.NONE
                        : compression == CITiffIO.ETiffCompression.PackBits ? Compression.PACKBITS
                        : compression == CITiffIO.ETiffCompression.ZLib ? Compression.DEFLATE : Compression.LZW;
                    t.SetField(TiffTag.COMPRESSION, c);
                    byte[] line = new byte[r.Width];
                    for (int y = 0; y < r.Height; y++)
                    {
                        Array.Copy(r.Pix, y * r.Width, line, 0, r.Width);
                        t.WriteScanline(line, y);
                    }
                }
                t.WriteDirectory();
                t.Flush();
            }
            return ms.ToArray();
        }

        #endregion

        #region Other formats (CIJPegIO and friends)

        public static CIJPegIO.EJPegType JpegType(byte[] data)
        {
            if (!IsJpeg(data)) return CIJPegIO.EJPegType.JpegUnknown;
            using (var bmp = new Bitmap(new MemoryStream(data)))
                return (bmp.Flags & (int)ImageFlags.ColorSpaceGray) != 0 || bmp.PixelFormat == PixelFormat.Format8bppIndexed
                    ? CIJPegIO.EJPegType.JpegGreyscale : CIJPegIO.EJPegType.JpegColor;
        }

        /// <summary>Reads any image file: TIFF through LibTiff, the rest through System.Drawing as greyscale.</summary>
        public static Raster ReadImage(byte[] data)
        {
            // TIFF input gives its first page only. Every other format is flattened to 8-bit grey
            // with the same weights ReadTiff uses, so colour never survives a read in this stub.
            if (IsTiff(data)) return ReadTiff(data);
            using (var bmp = new Bitmap(new MemoryStream(data)))
            {
                var r = new Raster(bmp.Width, bmp.Height, 8) { XRes = bmp.HorizontalResolution, YRes = bmp.VerticalResolution };
                for (int y = 0; y < bmp.Height; y++)
                    for (int x = 0; x < bmp.Width; x++)
                    {
                        Color c = bmp.GetPixel(x, y);
                        r.Pix[y * r.Width + x] = Grey(c.R, c.G, c.B);
                    }
                return r;
            }
        }

        private static byte Grey(int red, int green, int blue)
        {
            return (byte)((red * 299 + green * 587 + blue * 114) / 1000);
        }

        #endregion

        #region Binarisation (CBinarisation)

        public static Raster Threshold(Raster grey, int low, int high)
        {
            var r = new Raster(grey.Width, grey.Height, 1) { XRes = grey.XRes, YRes = grey.YRes };
            for (int i = 0; i < grey.Pix.Length; i++)
                r.Pix[i] = (byte)(grey.Pix[i] >= low && grey.Pix[i] <= high ? 1 : 0);
            return r;
        }

        public static Raster Otsu(Raster grey)
        {
            int[] hist = new int[256];
            foreach (byte b in grey.Pix) hist[b]++;
            long total = grey.Pix.Length, sum = 0;
            for (int i = 0; i < 256; i++) sum += (long)i * hist[i];
            long sumB = 0, wB = 0; double best = -1; int threshold = 0;
            for (int t = 0; t < 256; t++)
            {
                wB += hist[t];
                if (wB == 0) continue;
                long wF = total - wB;
                if (wF == 0) break;
                sumB += (long)t * hist[t];
                double mB = (double)sumB / wB, mF = (double)(sum - sumB) / wF;
                double between = (double)wB * wF * (mB - mF) * (mB - mF);
                if (between > best) { best = between; threshold = t; }
            }
            return Threshold(grey, 0, threshold);
        }

        /// <summary>Local mean threshold: a pixel is black when darker than relThreshold times the mean of its window.</summary>
        public static Raster Dynamic(Raster grey, int window, double relThreshold)
        {
            int w = grey.Width, h = grey.Height, half = Math.Max(window, 3) / 2;
            double rel = relThreshold > 0 ? relThreshold : 0.85;
            long[] integral = new long[(w + 1) * (h + 1)];
            for (int y = 0; y < h; y++)
            {
                long row = 0;
                for (int x = 0; x < w; x++)
                {
                    row += grey.Pix[y * w + x];
                    integral[(y + 1) * (w + 1) + x + 1] = integral[y * (w + 1) + x + 1] + row;
                }
            }
            var r = new Raster(w, h, 1) { XRes = grey.XRes, YRes = grey.YRes };
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                {
                    int x0 = Math.Max(0, x - half), y0 = Math.Max(0, y - half), x1 = Math.Min(w, x + half + 1), y1 = Math.Min(h, y + half + 1);
                    long s = integral[y1 * (w + 1) + x1] - integral[y0 * (w + 1) + x1] - integral[y1 * (w + 1) + x0] + integral[y0 * (w + 1) + x0];
                    double mean = (double)s / ((x1 - x0) * (y1 - y0));
                    r.Pix[y * w + x] = (byte)(grey.Pix[y * w + x] < mean * rel ? 1 : 0);
                }
            return r;
        }

        #endregion

        #region Rotation (CIRotateScale)

        /// <summary>Rotates counter-clockwise about the centre into a box holding the whole image; new area is white.</summary>
        public static Raster Rotate(Raster src, double degreesCCW)
        {
            double a = degreesCCW * Math.PI / 180, cos = Math.Cos(a), sin = Math.Sin(a);
            int w = (int)Math.Round(Math.Abs(src.Width * cos) + Math.Abs(src.Height * sin));
            int h = (int)Math.Round(Math.Abs(src.Width * sin) + Math.Abs(src.Height * cos));
            var r = new Raster(w, h, src.Bits) { XRes = src.XRes, YRes = src.YRes };
            byte white = (byte)(src.Bits == 1 ? 0 : 255);
            double cx = (src.Width - 1) / 2.0, cy = (src.Height - 1) / 2.0, ox = (w - 1) / 2.0, oy = (h - 1) / 2.0;
            for (int y = 0; y < h; y++)
                for (int x = 0; x < w; x++)
                {
                    double dx = x - ox, dy = y - oy;
                    int sx = (int)Math.Round(cx + dx * cos - dy * sin), sy = (int)Math.Round(cy + dx * sin + dy * cos);
                    r.Pix[y * w + x] = sx >= 0 && sy >= 0 && sx < src.Width && sy < src.Height ? src.Pix[sy * src.Width + sx] : white;
                }
            return r;
        }

        #endregion
    }
}
