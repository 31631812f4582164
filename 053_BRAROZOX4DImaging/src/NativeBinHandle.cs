/*
 * Holds one counted reference to a native binary image. Reset swaps the pointer: it releases the
 * old one through ReleaseNative and increments the new one's m_RefCount. ObtainNative allocates an
 * image on demand when the handle is empty. Dispose and the finalizer both reset to null, giving
 * back the held reference.
 */
using System;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    public unsafe class NativeBinHandle : IDisposable
    {
        private CIImage* m_Native;

        private void TearDown()
        {
            Reset((CIImage*)0);
        }

        private void DeferredTearDown()
        {
            Reset((CIImage*)0);
        }

        public void Reset( CIImage* obj )
        {
            CIImage* oldNative = m_Native;
            // Skipping an identical pointer avoids releasing what may be the only reference just
            // before re-adding it.
            if (obj != oldNative)
            {
                ImagingHelpers.ReleaseNative( (CECObject*)oldNative );
                m_Native = obj;
                if (obj!=(CIImage*)0)
                {
                    // The handle takes its own reference by bumping the native counter.
                    obj->m_RefCount = obj->m_RefCount+1;
                }
            }
        }

        public CIImage* GetNative()
        {
            return m_Native;
        }

        public bool IsEmpty { get { return m_Native == (CIImage*)0; } }

        #region IDisposable implementation

        ~NativeBinHandle()
        {
            Dispose(false);
        }

        /// <summary>
        /// Both paths only release the native reference, which is not a managed object, so the
        /// finalizer can do the same work.
        /// </summary>
        protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing )
        {
            if (disposing)
            {
                Reset((CIImage*)0);
            }
            else
            {
                Reset((CIImage*)0);
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion IDisposable implementation

        public NativeBinHandle()
        {
            m_Native = (CIImage*)0;
        }

        public void Reset()
        {
            Reset((CIImage*)0);
        }

        public CIImage* ObtainNative()
        {
            if (m_Native == (CIImage*)0)
            {
                // The new allocation goes through Reset, so it gets its count increment like any
                // adopted pointer.
                Reset( NativeHelpers.AllocNative<CIImage>() );
            }
            return m_Native;
        }
    }
}
