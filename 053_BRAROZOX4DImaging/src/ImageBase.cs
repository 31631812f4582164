/*
 * Defines the abstract contract shared by the image classes: creation and reset, size and
 * resolution, pixel arrays and buffers, file and TIFF input and output, copying, filling and
 * rotation, all of it implemented by derived classes. IsBinary, IsGreyscale and IsColor are
 * computed from the ImageType each subclass reports. EmptyOImage routes straight to Reset.
 * Disposal follows the standard pattern: the public Dispose calls the virtual Dispose(true) and
 * then suppresses finalization, so a subclass puts its native cleanup in its override.
 */
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Imaging;
using System.Windows;
using BRAROZO.X4D.Imaging.Internal;


namespace BRAROZO.X4D.Imaging
{
    public abstract unsafe class ImageBase : IDisposable
    {
        /// <summary>
        /// A null reference and an image with no pixels are both treated as empty.
        /// </summary>
        public static bool IsNullOrEmpty(ImageBase obj)
        {
            bool result;
            // The null check comes first, so IsEmpty is never read through a null reference.
            if (obj==null)
            {
                result = true;
            }
            else
            {
                result = obj.IsEmpty;
            }
            

            return result;
        }

        /// <summary>
        /// Empty the Oimage
        /// </summary>
        public void EmptyOImage()
        {
            // Emptying is the same operation as Reset, so a derived class changes this behaviour
            // only by overriding Reset.
            Reset();
        }

        public abstract void Create( int width, int height );
        public abstract void Reset();

        public abstract bool IsEmpty { get; }
        public abstract ImageType ImageType { get; }
        /// <summary>
        /// The three flags are mutually exclusive because each compares the one ImageType value
        /// against a different constant.
        /// </summary>
        public bool IsBinary   { get { return (ImageType == ImageType.ImageBin  ); } }
        public bool IsGreyscale { get { return (ImageType == ImageType.ImageGrey ); } }
        public bool IsColor    { get { return (ImageType == ImageType.ImageColor  ); } }

        public abstract int BitsPerPixel { get; }

        public abstract int Width  { get; }
        public abstract int Height { get; }

        public abstract void OverwriteImageResolution( double xResolution, double yResolution );

        public abstract double XResolution { get; set; }
        public abstract double YResolution { get; set; }

        public abstract IntPtr MSBitmapV4Info { get; }
        public abstract IntPtr HImage { get; set; }

        public abstract void SetPixelArray( PixelArrayFormat format, byte[] pixelArray, int width, int height, double resolutionX, double resolutionY );
        public abstract void SetPixelBuffer( PixelArrayFormat format, CharBuffer pixelArray, int width, int height, double resolutionX, double resolutionY );

        public abstract byte[]     GetPixelArray( PixelArrayFormat format );
        public abstract CharBuffer GetPixelBuffer( PixelArrayFormat format );

        public abstract void ReadFromFile( string filePath, FileFormat fileFormat );
        public abstract void ReadFromFile( string filePath );
        public abstract void WriteToFile( string filePath );
        public abstract void WriteToTiffFile( string filePath, TiffParams tiffPar );
        public abstract void WriteToTiffFile( string filePath );

        public abstract ImageBase Copy();
        public abstract ImageBase CopyRect(Int32Rect rect);

        public abstract void ReadFromBuffer( CharBuffer buffer );
        public abstract CharBuffer WriteToTiffBuffer( TiffParams tiffPar );

        public abstract void FillWhite();
        public abstract void FillBlack();

        public abstract void FillRectWhite( Int32Rect rect );
        public abstract void FillRectBlack( Int32Rect rect );

        public abstract ImageBase GetRotatedImage( double degreesCCW, ImageRotationParams @params );

        #region IDisposable implementation

        /// <summary>
        /// Base class holds no native state; derived classes override this to release their native
        /// images.
        /// </summary>
        protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing )
        {
        }

        /// <summary>
        /// Suppresses finalization after an explicit dispose so native memory is not released a
        /// second time.
        /// </summary>
        public void Dispose()
        {
            // Dispose(true) runs before SuppressFinalize, so if the release throws, finalization
            // is not suppressed and the finalizer can still run the false path later.
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable implementation
    }
}
