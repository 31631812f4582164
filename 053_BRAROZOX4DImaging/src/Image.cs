/*
 * Wraps one native image that is either binary or greyscale, held through two ref-counting
 * handles. m_ImageType decides which handle the size, depth and pointer properties read. Assign
 * fills one handle and empties the other. Reset empties both and drops the cached bitmap header.
 * The header is built lazily from the current type, size and resolution, and is discarded whenever
 * the image is reassigned or reset, so it never outlives the pixels it describes.
 */
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
	/// <summary>
	/// This class encapsulates the main application image.
	/// </summary>
	public unsafe partial class Image : ImageBase
	{
	    /// <summary>
	    /// Chooses which handle Width, Height, BitsPerPixel and HImage consult; ImageEmpty makes
	    /// them all report 0.
	    /// </summary>
	    private ImageType m_ImageType;
        private readonly NativeBinHandle m_ImageBin;
        private readonly NativeGreyHandle m_ImageGrey;

        /// <summary>
        /// Lazily built by ObtainMSBitmapV4Info; null until first requested and again after
        /// ResetBitmapV4Info.
        /// </summary>
        private BitmapHeaderWrapper m_BMI ;

        #region IDisposable implementation

        ~Image()
        {
            Dispose(false);
        }

        /// <summary>
        /// When disposing, Reset first releases the native references, then the base is disposed,
        /// then the handle objects. The nested finally blocks let each later step run even if an
        /// earlier one throws. The finalizer path only resets and finalizes the base, and leaves
        /// the handles to their own finalizers.
        /// </summary>
        protected override void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing )
        {
            if (disposing)
            {
                try { Reset(); }
                finally
                {
                    try { base.Dispose(true); }
                    finally
                    {
                        try { m_ImageGrey.Dispose(); }
                        finally
                        {
                            try { m_ImageBin.Dispose(); }
                            finally { }
                        }
                    }
                }
            }
            else
            {
                try { Reset(); }
                finally { base.Dispose(false); }
            }
        }

        #endregion IDisposable implementation


	    #region interface

        public override bool IsEmpty
        {
            get
            {
                // Empty when either dimension is not positive, e.g. 100x0. Any image of type
                // ImageEmpty is also empty, because its Width is 0.
                return !(Width > 0 && Height > 0);
            }
        }

        public override ImageType ImageType { get { return m_ImageType; } }

        public override int BitsPerPixel
        {
            get
            {
                switch (ImageType)
                {
                    case ImageType.ImageBin: return 1;
                    case ImageType.ImageGrey: return 8;
                    default: return 0;
                }
            }
        }

        public override int Width
        {
            get
            {
                switch (ImageType)
                {
                    // A null native pointer gives 0 instead of being dereferenced.
                    case ImageType.ImageBin: { CIImage* pImage = m_ImageBin.GetNative(); return (pImage == (CIImage*)0) ? 0 : pImage->GetImageWidth(); }
                    case ImageType.ImageGrey: { CIImageGrey* pImage = m_ImageGrey.GetNative(); return (pImage == (CIImageGrey*)0) ? 0 : pImage->GetGreyWidth(); }
                    default: return 0;
                }
            }
        }

        public override int Height
        {
            get
            {
                switch (ImageType)
                {
                    case ImageType.ImageBin: { CIImage* pImage = m_ImageBin.GetNative(); return (pImage == (CIImage*)0) ? 0 : pImage->GetImageHeight(); }
                    case ImageType.ImageGrey: { CIImageGrey* pImage = m_ImageGrey.GetNative(); return (pImage == (CIImageGrey*)0) ? 0 : pImage->GetGreyHeight(); }
                    default: return 0;
                }
            }
        }

        public override IntPtr HImage
        {
            get
            {
                switch (ImageType)
                {
                    // Returns the raw pointer without changing its reference count, so this Image
                    // keeps ownership.
                    case ImageType.ImageBin: { NativeBinHandle wrapper = m_ImageBin; return new IntPtr( wrapper.GetNative() ); }
                    case ImageType.ImageGrey: { NativeGreyHandle wrapper = m_ImageGrey; return new IntPtr( wrapper.GetNative() ); }
                    default: return (IntPtr)0;
                }
            }
            set
            {
                SetNativeImage(value, ImageType);
            }
        }

        /// <summary>
        /// Create Oimage of specified width and height
        /// </summary>
        /// <param name="width">Image width</param>
        /// <param name="height">Image height</param>
        public override void Create( int width, int height )
        {
            // Passes the current m_ImageType, so the new image keeps the present binary or
            // greyscale kind.
            Create( width, height, m_ImageType );
        }

        /// <summary>
        /// ObtainNative allocates a native image if the handle is empty, so the shared ImageBin
        /// never wraps a null pointer. Returns null when this image is not binary.
        /// </summary>
        public ImageBin CreateSharedImageBin()
        {
            if (ImageType == ImageType.ImageBin)
            {
                return new ImageBin(m_ImageBin.ObtainNative());
            }
            else
            {
                return null;
            }
        }

        public ImageGrey CreateSharedImageGrey()
        {
            if (ImageType == ImageType.ImageGrey)
            {
                return new ImageGrey(m_ImageGrey.ObtainNative());
            }
            else
            {
                return null;
            }
        }

        public override void Reset()
        {
            // The cached header describes the image being dropped, so it is cleared first.
            ResetBitmapV4Info();
            m_ImageType = ImageType.ImageEmpty;
            // Passing null releases each handle's current reference.
            m_ImageBin.Reset((CIImage*)0);
            m_ImageGrey.Reset((CIImageGrey*)0);
        }

        public override void SetPixelArray( PixelArrayFormat format, byte[] pixelArray, int width, int height, double resolutionX, double resolutionY )
        {
            // The buffer is disposed in finally, whether SetPixelBuffer succeeds or throws.
            CharBuffer buffer = null;
            try
            {
                buffer = new CharBuffer(pixelArray);
                SetPixelBuffer( format, buffer, width, height, resolutionX, resolutionY );
            }
            finally
            {
               if (buffer!=null)
               {
                  buffer.Dispose();
               }
            }
        }

        public override void ReadFromFile( string filePath )
        {
            ReadFromFile( filePath, FileFormat.Any );
        }

        public override void WriteToTiffFile( string filePath )
        {
            WriteToTiffFile( filePath, null );
        }

        public override ImageBase Copy()
        {
            return new Image(this);
        }

        public CharBuffer GetMSBitmapArray()
        {
            // The binary layout also serves as the fallback for ImageEmpty. Greyscale switches to
            // 4-byte-aligned rows.
            PixelArrayFormat format = PixelArrayFormat.B_ALIGN_2_LE_L2R;
            switch (ImageType)
            {
                case ImageType.ImageBin:   format = PixelArrayFormat.B_ALIGN_2_LE_L2R; break;
                case ImageType.ImageGrey:  format = PixelArrayFormat.G_ALIGN_4_LE_L2R; break;
            }

            return GetPixelBuffer(format);
        }

        public FileFormat DetectFileFormat( string filePath )
        {
            // The detector is disposed as soon as its FileFormat has been read.
            using (var detector = new ImageFormatDetector(filePath))
            {
                return detector.FileFormat;
            }
        }

        #endregion interface

        #region C interface
        internal CIImage* GetNativeBin()
        {
            return m_ImageBin.GetNative();
        }

        internal CIImageGrey* GetNativeGrey()
        {
            return m_ImageGrey.GetNative();
        }
        #endregion C interface

        #region private part

        void TearDown()
        {
            Reset();
        }

        private void Assign( CIImageGrey* image )
        {
            if (image != (CIImageGrey*)0)
            {
                // Clears the image's point reference before it is adopted.
                image->SetGreyPoint((CECPoint*)0);
            }
            // Type and size may change, so the stale header must be rebuilt on the next request.
            ResetBitmapV4Info();

            m_ImageType = ImageType.ImageGrey;
            m_ImageBin.Reset((CIImage*)0);
            // Setting the type and emptying the binary handle keeps only the greyscale handle
            // populated.
            m_ImageGrey.Reset(image);

            DebugCheckCoherence();
        }

        private void Assign( CIImage* image )
        {
            if (image != (CIImage*)0)
            {
                image->SetImagePoint((CECPoint*)0);
            }
            ResetBitmapV4Info();

            m_ImageType = ImageType.ImageBin;
            m_ImageBin.Reset( image );
            // Mirrors the greyscale Assign: only the binary handle stays populated.
            m_ImageGrey.Reset((CIImageGrey*)0);

            DebugCheckCoherence();
        }

        private CIImage* ObtainNativeBin()
        {
            return m_ImageBin.ObtainNative();
        }

        private CIImageGrey* ObtainNativeGrey()
        {
            return m_ImageGrey.ObtainNative();
        }

        private bool HasNativeBin
        { 
            get
            {
                return !(m_ImageBin.GetNative()==(CIImage*)0);
            }
        }

        private bool HasNativeGrey
        {
            get
            {
                return !(m_ImageGrey.GetNative()==(CIImageGrey*)0);
            }
        }

        private NativeBinHandle WrapperBin
        {
            get
            {
                return m_ImageBin;
            }
        }

        private NativeGreyHandle WrapperGrey
        {
            get
            {
                return m_ImageGrey;
            }
        }

        private void ThrowInvalidInternalFormat()
        {
            Error.Throw("Invalid internal image format", ImageType.ToString());
        }

        /// <summary>
        /// Built on the first call from the current type, Width, Height and resolution, and reused
        /// after that. An empty image returns a null pointer and nothing is cached.
        /// </summary>
        private BITMAPV4HEADER* ObtainMSBitmapV4Info()
        {
            if (m_BMI == null)
            {
                BitmapHeaderWrapper.Mode mode;
                switch (ImageType)
                {
                    case ImageType.ImageBin:  mode = BitmapHeaderWrapper.Mode.Binary; break;
                    case ImageType.ImageGrey: mode = BitmapHeaderWrapper.Mode.Greyscale; break;
                    default: return (BITMAPV4HEADER*)0;
                }

                m_BMI = new
                    BitmapHeaderWrapper
                    (
                        mode,
                        Width,
                        Height,
                        XResolution,
                        YResolution
                    );
            }
            return m_BMI.GetNative();
        }

        private void ResetBitmapV4Info()
        {
            if (m_BMI!=null)
            {
                // Disposed before the reference is dropped, so its native header is freed right
                // away and not at finalization.
                m_BMI.Dispose();
            }
            m_BMI = null;
        }
        #endregion private part
    }
}
