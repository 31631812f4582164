/*
 * Owns one counted reference to a native greyscale image, in the same way as the binary handle.
 * Reset releases the previous pointer and increments the count of the one it adopts. ObtainNative
 * lazily allocates a fresh image when none is held. Disposal, explicit or by finalizer, drops the
 * reference by resetting to null.
 */
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    public unsafe class NativeGreyHandle : IDisposable
    {
        private CIImageGrey* m_Native;

        private void TearDown()
        {
            Reset((CIImageGrey*)0);
        }

        private void DeferredTearDown()
        {
            Reset((CIImageGrey*)0);
        }

        public void Reset( CIImageGrey* obj )
        {
            CIImageGrey* oldNative = m_Native;
            // An equal pointer is left alone; releasing and re-adding it could free the object
            // while it is still held.
            if (obj != oldNative)
            {
                ImagingHelpers.ReleaseNative( (CECObject*)oldNative );
                m_Native = obj;
                if (obj!=(CIImageGrey*)0)
                {
                    // The increment records this handle as an owner of the native image.
                    obj->m_RefCount = obj->m_RefCount+1;
                }
            }
        }

        public CIImageGrey* GetNative()
        {
            return m_Native;
        }

        public bool IsEmpty { get { return m_Native == (CIImageGrey*)0; } }

        #region IDisposable implementation

        ~NativeGreyHandle()
        {
            Dispose(false);
        }

        /// <summary>
        /// Both branches behave the same, since only a native pointer is released.
        /// </summary>
        protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing )
        {
            if (disposing)
            {
                Reset((CIImageGrey*)0);
            }
            else
            {
                Reset((CIImageGrey*)0);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable implementation

        public NativeGreyHandle()
        {
            m_Native = (CIImageGrey*)0;
        }

        public void Reset()
        {
            Reset((CIImageGrey*)0);
        }

        public CIImageGrey* ObtainNative()
        {
            if (m_Native == (CIImageGrey*)0)
            {
                // Allocated through Reset, so the new object's count is incremented on adoption.
                Reset( NativeHelpers.AllocNative<CIImageGrey>() );
            }
            return m_Native;
        }
    }
}
