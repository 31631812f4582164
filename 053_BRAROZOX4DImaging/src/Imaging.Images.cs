/*
 * Wraps native binary and greyscale images in managed classes that move pixels through a Raster.
 * Pixels reads the raster of the held native image, and Set turns a raster into a new native image
 * and assigns it. File and buffer loads go through Set and replace the held image, while crops and
 * rotations build new objects from a raster. Image holds both a binary and a grey handle and picks
 * one by ImageType and by raster bit depth. CharBuffer copies managed bytes into native memory,
 * and the binarisation helpers turn a grey raster into a new binary image.
 */
using System;
using System.Windows;
using BRAROZO.X4D.Imaging.Internal;
using ImagingEngine;

namespace BRAROZO.X4D.Imaging
{
    public unsafe partial class ImageBin
    {
        /// <summary>
        /// Starts with an empty handle; ObtainNative allocates a native image the first time Pixels
        /// is read.
        /// </summary>
        public ImageBin() { m_ImageBin = new NativeBinHandle(); }

        internal ImageBin(CIImage* image) : this() { Assign(image); }

        /// <summary>
        /// The other image's raster is cloned, so the two objects do not share pixels; a null or
        /// empty source leaves this one empty.
        /// </summary>
        public ImageBin(ImageBin other) : this() { if (!IsNullOrEmpty(other)) Set(ImagingHelpers.RasterOf(other.GetNative()).Clone()); }

        /// <summary>
        /// On an empty handle ObtainNative first allocates an empty native image, so RasterOf never
        /// receives a null pointer from here.
        /// </summary>
        private Raster Pixels { get { return ImagingHelpers.RasterOf(m_ImageBin.ObtainNative()); } }

        private void Set(Raster r)
        {
            // Only 1-bit rasters are accepted, so a grey file or buffer read into an ImageBin
            // throws here before the current image is replaced.
            if (r.Bits != 1) Error.Throw("Binary image expected");
            Assign(NativeHelpers.NewBin(r));
        }

        /// <summary>
        /// The new raster takes this image's current resolution, so Create(100, 50) on a 300 dpi
        /// image gives a 100 by 50 raster at 300 dpi. Unlike the grey and generic Create, the
        /// pixels are not filled here.
        /// </summary>
        public override void Create(int width, int height) { Set(new Raster(width, height, 1) { XRes = XResolution, YRes = YResolution }); }

        /// <summary>
        /// Wraps the pointer from ObtainMSBitmapV4Info in an IntPtr for callers that expect a
        /// handle value.
        /// </summary>
        public override IntPtr MSBitmapV4Info { get { return new IntPtr(ObtainMSBitmapV4Info()); } }

        public override void SetPixelBuffer(PixelArrayFormat format, CharBuffer pixelArray, int width, int height, double resolutionX, double resolutionY)
        {
            Set(PixelBufferIO.BufferToRaster(format, pixelArray, width, height, resolutionX, resolutionY));
        }

        public override byte[] GetPixelArray(PixelArrayFormat format) { return PixelBufferIO.ToArray(Pixels, format); }

        public override void ReadFromFile(string filePath, FileFormat fileFormat) { Set(ImagingHelpers.ReadFile(filePath, fileFormat)); }

        /// <summary>
        /// Plain writes go out as TIFF with null parameters, so compression comes from whatever
        /// ImagingHelpers.Compression returns for null.
        /// </summary>
        public override void WriteToFile(string filePath) { WriteToTiffFile(filePath, null); }

        public override void WriteToTiffFile(string filePath, TiffParams tiffPar) { ImagingHelpers.WriteFile(Pixels, filePath, tiffPar); }

        /// <summary>
        /// Crops into a new raster and wraps it in a new native image, leaving this image
        /// untouched.
        /// </summary>
        public override ImageBase CopyRect(Int32Rect rect) { return new ImageBin(NativeHelpers.NewBin(ImagingHelpers.Crop(Pixels, rect))); }

        public override void ReadFromBuffer(CharBuffer buffer) { Set(ImagingHelpers.ReadBuffer(buffer)); }

        public override CharBuffer WriteToTiffBuffer(TiffParams tiffPar)
        {
            // The requested compression is mapped for a binary image before Store.WriteTiff
            // encodes the raster, and the encoded bytes are copied into a new CharBuffer.
            return new CharBuffer(Store.WriteTiff(Pixels, Module1.ToTiffCompression(ImagingHelpers.Compression(tiffPar), ImageType.ImageBin)));
        }

        /// <summary>
        /// Fill takes false for white and true for black, here over the whole rectangle returned by
        /// All.
        /// </summary>
        public override void FillWhite() { ImagingHelpers.Fill(Pixels, ImagingHelpers.All(Pixels), false); }

        public override void FillBlack() { ImagingHelpers.Fill(Pixels, ImagingHelpers.All(Pixels), true); }

        public override void FillRectWhite(Int32Rect rect) { ImagingHelpers.Fill(Pixels, rect, false); }

        public override void FillRectBlack(Int32Rect rect) { ImagingHelpers.Fill(Pixels, rect, true); }
    }

    public unsafe partial class ImageGrey
    {
        public ImageGrey() { m_ImageGrey = new NativeGreyHandle(); }

        internal ImageGrey(CIImageGrey* image) : this() { Assign(image); }

        public ImageGrey(ImageGrey other) : this() { if (!IsNullOrEmpty(other)) Set(ImagingHelpers.RasterOf(other.GetNative()).Clone()); }

        private Raster Pixels { get { return ImagingHelpers.RasterOf(m_ImageGrey.ObtainNative()); } }

        private void Set(Raster r)
        {
            // Rejects any raster that is not 8 bits deep before the held image is replaced.
            if (r.Bits != 8) Error.Throw("Greyscale image expected");
            Assign(NativeHelpers.NewGrey(r));
        }

        /// <summary>
        /// Unlike the binary Create, the new grey raster is filled white before it is assigned.
        /// </summary>
        public override void Create(int width, int height) { var r = new Raster(width, height, 8) { XRes = XResolution, YRes = YResolution }; ImagingHelpers.Fill(r, ImagingHelpers.All(r), false); Set(r); }

        public override IntPtr MSBitmapV4Info { get { return new IntPtr(ObtainMSBitmapV4Info()); } }

        public override void SetPixelBuffer(PixelArrayFormat format, CharBuffer pixelArray, int width, int height, double resolutionX, double resolutionY)
        {
            Set(PixelBufferIO.BufferToRaster(format, pixelArray, width, height, resolutionX, resolutionY));
        }

        public override byte[] GetPixelArray(PixelArrayFormat format) { return PixelBufferIO.ToArray(Pixels, format); }

        public override void ReadFromFile(string filePath, FileFormat fileFormat) { Set(ImagingHelpers.ReadFile(filePath, fileFormat)); }

        public override void WriteToFile(string filePath) { WriteToTiffFile(filePath, null); }

        public override void WriteToTiffFile(string filePath, TiffParams tiffPar) { ImagingHelpers.WriteFile(Pixels, filePath, tiffPar); }

        public override ImageBase CopyRect(Int32Rect rect) { return new ImageGrey(NativeHelpers.NewGrey(ImagingHelpers.Crop(Pixels, rect))); }

        public override void ReadFromBuffer(CharBuffer buffer) { Set(ImagingHelpers.ReadBuffer(buffer)); }

        public override CharBuffer WriteToTiffBuffer(TiffParams tiffPar)
        {
            return new CharBuffer(Store.WriteTiff(Pixels, Module1.ToTiffCompression(ImagingHelpers.Compression(tiffPar), ImageType.ImageGrey)));
        }

        public override void FillWhite() { ImagingHelpers.Fill(Pixels, ImagingHelpers.All(Pixels), false); }

        public override void FillBlack() { ImagingHelpers.Fill(Pixels, ImagingHelpers.All(Pixels), true); }

        public override void FillRectWhite(Int32Rect rect) { ImagingHelpers.Fill(Pixels, rect, false); }

        public override void FillRectBlack(Int32Rect rect) { ImagingHelpers.Fill(Pixels, rect, true); }
    }

    public unsafe partial class Image
    {
        /// <summary>
        /// Both handles start empty and the type is ImageEmpty; Set later fills one handle
        /// according to the raster bit depth.
        /// </summary>
        public Image() { m_ImageBin = new NativeBinHandle(); m_ImageGrey = new NativeGreyHandle(); m_ImageType = ImageType.ImageEmpty; }

        public Image(Image other) : this()
        {
            // Clones the other image's current raster so this image owns separate pixels.
            if (!IsNullOrEmpty(other)) Set(other.Pixels.Clone());
        }

        private Raster Pixels
        {
            get
            {
                // The handle that is read depends on ImageType; any other type, ImageEmpty
                // included, reaches ThrowInvalidInternalFormat.
                switch (ImageType)
                {
                    case ImageType.ImageBin: return ImagingHelpers.RasterOf(m_ImageBin.ObtainNative());
                    case ImageType.ImageGrey: return ImagingHelpers.RasterOf(m_ImageGrey.ObtainNative());
                    // The return after the throw call only gives the getter a value on every path.
                    default: ThrowInvalidInternalFormat(); return null;
                }
            }
        }

        private void Set(Raster r)
        {
            // A 1-bit raster becomes a binary native image; every other depth is assigned as
            // greyscale.
            if (r.Bits == 1) Assign(NativeHelpers.NewBin(r)); else Assign(NativeHelpers.NewGrey(r));
        }

        /// <summary>Creates a white image of the given type.</summary>
        public void Create(int width, int height, ImageType imageType)
        {
            // Only binary and grey types are accepted; ImageColor, Unkown and Any throw with the
            // type name.
            if (imageType != ImageType.ImageBin && imageType != ImageType.ImageGrey) Error.Throw("Invalid image type", imageType.ToString());
            // Depth is 1 bit for binary and 8 for grey; resolution is copied from this image,
            // which is 0 while it is still empty.
            var r = new Raster(width, height, imageType == ImageType.ImageBin ? 1 : 8) { XRes = XResolution, YRes = YResolution };
            // Both depths are filled white before assignment.
            ImagingHelpers.Fill(r, ImagingHelpers.All(r), false);
            Set(r);
        }

        private void SetNativeImage(IntPtr value, ImageType imageType)
        {
            // The IntPtr is reinterpreted as the native type matching imageType; any other type
            // throws.
            if (imageType == ImageType.ImageBin) Assign((CIImage*)value.ToPointer());
            else if (imageType == ImageType.ImageGrey) Assign((CIImageGrey*)value.ToPointer());
            else ThrowInvalidInternalFormat();
        }

        private void DebugCheckCoherence()
        {
            // Holding a binary and a grey native image at the same time breaks the rule that an
            // Image has one active representation, so it throws.
            if (HasNativeBin && HasNativeGrey) Error.Throw("coherence check failed");
        }

        /// <summary>A binary copy: the image itself when binary, else its Otsu binarisation.</summary>
        public ImageBin CreateImageBinCopy()
        {
            // A binary image is cloned so the copy does not share pixels; any other type is
            // binarised with Otsu's method.
            if (ImageType == ImageType.ImageBin) return new ImageBin(NativeHelpers.NewBin(Pixels.Clone()));
            return Binarisation.BinarisationOtsu(this);
        }

        public override double XResolution
        {
            // An empty image reports 0 rather than allocating through Pixels.
            get { return IsEmpty ? 0 : Pixels.XRes; }
            // The setter reads Pixels directly, so it needs ImageType to be binary or grey.
            set { Pixels.XRes = value; }
        }

        public override double YResolution
        {
            get { return IsEmpty ? 0 : Pixels.YRes; }
            set { Pixels.YRes = value; }
        }

        public override void OverwriteImageResolution(double xResolution, double yResolution) { Pixels.XRes = xResolution; Pixels.YRes = yResolution; }

        public override IntPtr MSBitmapV4Info { get { return new IntPtr(ObtainMSBitmapV4Info()); } }

        public override void SetPixelBuffer(PixelArrayFormat format, CharBuffer pixelArray, int width, int height, double resolutionX, double resolutionY)
        {
            Set(PixelBufferIO.BufferToRaster(format, pixelArray, width, height, resolutionX, resolutionY));
        }

        public override byte[] GetPixelArray(PixelArrayFormat format) { return PixelBufferIO.ToArray(Pixels, format); }

        /// <summary>
        /// Builds the byte array first; the CharBuffer constructor then copies it into native
        /// memory.
        /// </summary>
        public override CharBuffer GetPixelBuffer(PixelArrayFormat format) { return new CharBuffer(GetPixelArray(format)); }

        public override void ReadFromFile(string filePath, FileFormat fileFormat) { Set(ImagingHelpers.ReadFile(filePath, fileFormat)); }

        public override void WriteToFile(string filePath) { WriteToTiffFile(filePath, null); }

        public override void WriteToTiffFile(string filePath, TiffParams tiffPar) { ImagingHelpers.WriteFile(Pixels, filePath, tiffPar); }

        public override ImageBase CopyRect(Int32Rect rect)
        {
            var copy = new Image();
            // Set picks binary or grey for the copy from the cropped raster's bit depth.
            copy.Set(ImagingHelpers.Crop(Pixels, rect));
            return copy;
        }

        public override void ReadFromBuffer(CharBuffer buffer) { Set(ImagingHelpers.ReadBuffer(buffer)); }

        public override CharBuffer WriteToTiffBuffer(TiffParams tiffPar)
        {
            // Compression is mapped for whichever type this image currently holds.
            return new CharBuffer(Store.WriteTiff(Pixels, Module1.ToTiffCompression(ImagingHelpers.Compression(tiffPar), ImageType)));
        }

        public override ImageBase GetRotatedImage(double degreesCCW, ImageRotationParams @params)
        {
            var rotated = new Image();
            // The rotated raster goes into a new Image, whose type follows its bit depth through
            // Set.
            rotated.Set(Store.Rotate(Pixels, degreesCCW));
            return rotated;
        }

        public override void FillWhite() { ImagingHelpers.Fill(Pixels, ImagingHelpers.All(Pixels), false); }

        public override void FillBlack() { ImagingHelpers.Fill(Pixels, ImagingHelpers.All(Pixels), true); }

        public override void FillRectWhite(Int32Rect rect) { ImagingHelpers.Fill(Pixels, rect, false); }

        public override void FillRectBlack(Int32Rect rect) { ImagingHelpers.Fill(Pixels, rect, true); }
    }

    public partial class CharBuffer
    {
        public CharBuffer() { m_CharBuffer = new CharBufferHandle(); }

        public unsafe CharBuffer(byte[] data) : this()
        {
            // A null array allocates a zero-length buffer.
            Alloc(data == null ? 0 : data.Length);
            // Bytes are copied only when there are any, straight into the native block at Buffer.
            if (data != null && data.Length > 0) System.Runtime.InteropServices.Marshal.Copy(data, 0, Buffer, data.Length);
        }

    }

    internal static unsafe partial class ImageRotation
    {
        internal static ImageBase Rotate(ImageBin image, double degreesCCW, ImageRotationParams @params)
        {
            // The rotated raster is wrapped in a new native image of the same kind, and the source
            // image is not changed.
            return new ImageBin(NativeHelpers.NewBin(Store.Rotate(ImagingHelpers.RasterOf(image.GetNative()), degreesCCW)));
        }

        internal static ImageBase Rotate(ImageGrey image, double degreesCCW, ImageRotationParams @params)
        {
            return new ImageGrey(NativeHelpers.NewGrey(Store.Rotate(ImagingHelpers.RasterOf(image.GetNative()), degreesCCW)));
        }
    }

    public static unsafe partial class Binarisation
    {
        private static ImageBin BinarisationOtsu(CIImageGrey* image) { return new ImageBin(NativeHelpers.NewBin(Store.Otsu(ImagingHelpers.RasterOf(image)))); }

        private static ImageBin BinarisationThreshold(CIImageGrey* image, int thresholdLow, int thresholdHigh)
        {
            // thresholdLow and thresholdHigh are passed to Store.Threshold as given.
            return new ImageBin(NativeHelpers.NewBin(Store.Threshold(ImagingHelpers.RasterOf(image), thresholdLow, thresholdHigh)));
        }

        private static ImageBin BinarisationDynamic(CIImageGrey* image, BinarisationParams @params)
        {
            // Null parameters fall back to a default BinarisationParams, whose WindowWidth and
            // RelThreshold set the dynamic threshold.
            var p = @params ?? new BinarisationParams();
            return new ImageBin(NativeHelpers.NewBin(Store.Dynamic(ImagingHelpers.RasterOf(image), p.WindowWidth, p.RelThreshold)));
        }
    }
}
