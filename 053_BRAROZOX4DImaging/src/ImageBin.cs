/*
 * Implements a 1-bit image on top of a NativeBinHandle, which holds the pointer to the native
 * CIImage and creates one on demand through ObtainNative. Size and resolution getters read through
 * the handle and report zero when no native image exists, while the resolution setters allocate
 * one first. A BITMAPV4HEADER wrapper is built lazily from the current size and resolution and
 * cached in m_BMI. Reset and Assign both dispose that header before the native image changes.
 * Assign also clears the incoming image's origin point, then runs a coherence check that throws on
 * a bad reference count or a non-zero origin.
 */
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    /// <summary>
    /// This class encapsulates the binary application image.
    /// </summary>
    public unsafe partial class ImageBin : ImageBase
    {
        /// <summary>
        /// Holds the native image pointer for the life of this object; it is readonly and is
        /// disposed only on the Dispose(true) path.
        /// </summary>
        private readonly NativeBinHandle m_ImageBin;

        /// <summary>
        /// Null until ObtainMSBitmapV4Info is first called, and set back to null by
        /// ResetBitmapV4Info.
        /// </summary>
        private BitmapHeaderWrapper m_BMI = null;

        #region IDisposable implementation

        void TearDown()
        {
            Reset();
        }

        ~ImageBin()
        {
            Dispose(false);
        }

        /// <summary>
        /// Explicit disposal releases the native image, then disposes the handle; the finalizer
        /// only resets.
        /// </summary>
        protected override void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing )
        {
            // On explicit disposal the image is reset first, then the base class runs, and the
            // handle is disposed last; the nested finally blocks make each later step run even if
            // an earlier one throws.
            if (disposing)
            {
                try { TearDown(); }
                finally
                {
                    try { base.Dispose(true); }
                    finally { m_ImageBin.Dispose(); }
                }
            }
            else
            {
                // From the finalizer the handle object itself is not disposed; only Reset runs,
                // still followed by the base call through finally.
                try { Reset(); }
                finally { base.Dispose(false); }
            }
        }

        #endregion IDisposable implementation

        #region interface

        public override void Reset()
        {
            ResetBitmapV4Info();
            // The handle's Reset is given a null pointer, the same call Assign makes with a real
            // image, so resetting amounts to assigning nothing.
            m_ImageBin.Reset((CIImage*)0);
        }

        public override bool IsEmpty
        {
            get
            {
                // Zero width or height, or no native image at all, counts as empty.
                return !(Width > 0 && Height > 0);
            }
        }

        public override ImageType ImageType { get { return ImageType.ImageBin; } }

        public override int BitsPerPixel
        {
            get
            {
                return 1;
            }
        }

        public override int Width
        {
            get
            {
                CIImage* pImage = m_ImageBin.GetNative();
                // A missing native image yields 0 rather than throwing, which lets IsEmpty be
                // computed without a separate null check.
                return (pImage == (CIImage*)0) ? 0 : pImage->GetImageWidth();
            }
        }

        public override int Height
        {
            get
            {
                CIImage* pImage = m_ImageBin.GetNative();
                return (pImage == (CIImage*)0) ? 0 : pImage->GetImageHeight();
            }
        }

        public override double XResolution
        {
            get
            {
                // Reading never allocates: an empty handle reports 0, whereas the setter below
                // creates a native image if none is held.
                return ImagingHelpers.GetXResolution(m_ImageBin);
            }
            set
            {
                ImagingHelpers.SetXResolution(m_ImageBin, value);
            }
        }

        public override double YResolution
        {
            get
            {
                return ImagingHelpers.GetYResolution(m_ImageBin);
            }
            set
            {
                ImagingHelpers.SetYResolution(m_ImageBin, value);
            }
        }

        public override void OverwriteImageResolution(double xResolution, double yResolution)
        {
            // Allocates a native image if none exists, and narrows the values to float.
            m_ImageBin.ObtainNative();
            ImagingHelpers.SetXResolution(m_ImageBin, (float)xResolution);
            ImagingHelpers.SetYResolution(m_ImageBin, (float)yResolution);
        }

        public override IntPtr HImage
        {
            get
            {
                NativeBinHandle wrapper = m_ImageBin;
                // No count is raised here, and a null native pointer comes back as IntPtr.Zero.
                return new IntPtr(wrapper.GetNative());
            }
            set
            {
                // Pointer is stored with its count raised; the caller keeps its own reference.
                CIImage* image = (CIImage*)((IntPtr)value).ToPointer();
                Assign(image);
            }
        }

        public override void SetPixelArray(PixelArrayFormat format, byte[] pixelArray, int width, int height, double resolutionX, double resolutionY)
        {
            // The temporary CharBuffer is disposed when SetPixelBuffer returns or throws, so that
            // call must take what it needs from the buffer before then.
            using (var buffer = new CharBuffer(pixelArray))
            {
                SetPixelBuffer(format, buffer, width, height, resolutionX, resolutionY);
            }
        }

        /// <summary>
        /// A null native pointer is passed through when the image is empty.
        /// </summary>
        public override CharBuffer GetPixelBuffer(PixelArrayFormat format)
        {
            return PixelBufferIO.ImageToBuffer(m_ImageBin.GetNative(), format);
        }

        public override void ReadFromFile( string filePath )
        {
            ReadFromFile( filePath, FileFormat.Any );
        }

        public override void WriteToTiffFile(string filePath)
        {
            WriteToTiffFile( filePath, null );
        }

        public override ImageBase Copy()
        {
            return new ImageBin(this);
        }

        public override ImageBase GetRotatedImage(double degreesCCW, ImageRotationParams @params)
        {
            return ImageRotation.Rotate(this, degreesCCW, @params);
        }

        #endregion interface

        #region C interface
        internal CIImage* GetNative()
        {
            return m_ImageBin.GetNative();
        }
    
        internal CIImage* ObtainNative()
        {
            return m_ImageBin.ObtainNative();
        }

        private bool HasNative
        {
            get
            {
                // True when the handle currently holds a native image; unlike ObtainNative, it
                // never allocates.
                return !( m_ImageBin.GetNative()==(CIImage*)0);
            }
        }

        /// <summary>
        /// Throws if a held image has a non-positive reference count or an origin other than (0,0).
        /// </summary>
        private void DebugCheckCoherence()
        {
            CIImage* pImage = m_ImageBin.GetNative();
            if (pImage != (CIImage*)0)
            {
                // A held image must have at least one reference; zero or less means it has already
                // been released.
                if (pImage->m_RefCount <= 0)
                {
                    Error.Throw("coherence check failed");
                }

                CECPoint* pOrigin = pImage->GetImagePoints();
                if (pOrigin != (CECPoint*)0)
                {
                    // A null origin pointer passes; only a set origin other than (0,0) fails.
                    if ((pOrigin->x != 0) || (pOrigin->y != 0))
                    {
                        Error.Throw("coherence check failed");
                    }
                }
            }
        }

        private NativeBinHandle Wrapper
        {
            get
            {
                return m_ImageBin;
            }
        }

        private void Assign( CIImage* image )
        {
            // Header is dropped before the swap since it describes the previous image.
            ResetBitmapV4Info();

            // A null image is allowed; it skips the origin step and is passed to the handle's
            // Reset unchanged.
            if (image != (CIImage*)0)
            {
                // Clearing the origin keeps the coherence check from failing on the assigned
                // image.
                image->SetImagePoint((CECPoint*)0);
            }

            m_ImageBin.Reset( image );
            DebugCheckCoherence();
        }

        private BITMAPV4HEADER* ObtainMSBitmapV4Info()
        {
            if (m_BMI == null)
            {
                // Uses the size and resolution at first request; cached until reset or
                // reassignment.
                m_BMI = new BitmapHeaderWrapper(BitmapHeaderWrapper.Mode.Binary, Width, Height, XResolution, YResolution);
            }
            return m_BMI.GetNative();
        }

        private void ResetBitmapV4Info()
        {
            if (m_BMI != null)
            {
                // The wrapper is disposed, not just dropped, before the field is cleared; with no
                // header cached, this only sets the field to null.
                m_BMI.Dispose();
            }
            m_BMI = null;
        }
        #endregion C interface
    }
}
