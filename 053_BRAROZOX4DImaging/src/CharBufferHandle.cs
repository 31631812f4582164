/*
 * Holds one counted reference to a native CECCharBuffer. Reset swaps the stored pointer: it
 * releases the old object through ImagingHelpers.ReleaseNative and increments the count of the new
 * one. ObtainNative creates an object on first use. Dispose and the finalizer both end in
 * Reset(null), and repeating that call finds nothing to release.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

namespace BRAROZO.X4D.Imaging
{
    public class CharBufferHandle : IDisposable
    {
        private unsafe void __dtor()
        {
            this.Reset(null);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.Reset(null);
                return;
            }
            this.__finalize();
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~CharBufferHandle()
        {
            this.Dispose(false);
        }

        private unsafe void __finalize()
        {
            this.Reset(null);
        }

        public unsafe CharBufferHandle()
        {
            this.m_Native = null;
        }

        public unsafe void Reset(CECCharBuffer* obj)
        {
            CECCharBuffer* current = this.m_Native;
            // Passing the pointer already held does nothing. Its count is not raised twice, and it
            // is not released while still stored.
            if (obj != current)
            {
                ImagingHelpers.ReleaseNative((CECObject*)current);
                this.m_Native = obj;
                if (obj != null)
                {
                    // Increments the int at byte offset 4 of the new object, named refCount here,
                    // to record this handle's reference. The old pointer has already been
                    // released.
                    int* refCount = (int*)((byte*)obj + 4);
                    *refCount = *refCount + 1;
                }
            }
        }

        public unsafe void Reset()
        {
            this.Reset(null);
        }

        public unsafe CECCharBuffer* GetNative()
        {
            return this.m_Native;
        }

        public unsafe CECCharBuffer* ObtainNative()
        {
            // Creates the native object lazily. A 16-byte block goes through
            // Module1.CloneCharBuffer, and the block is freed in finally if that call throws. The
            // result is stored, and its count incremented, by Reset.
            if (this.m_Native == null)
            {
                CECCharBuffer* ptr = (CECCharBuffer*)Module1.@new(16u);
                bool constructed = false;
                CECCharBuffer* reference;
                try
                {
                    if (ptr != null)
                    {
                        reference = Module1.CloneCharBuffer(ptr);
                    }
                    else
                    {
                        reference = null;
                    }
                    constructed = true;
                }
                finally
                {
                    if (!constructed)
                    {
                        Module1.delete(ptr, 16u);
                    }
                }
                this.Reset(reference);
            }
            return this.m_Native;
        }

        public unsafe bool IsEmpty
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // True only when no native pointer is stored. A stored buffer of length zero still
                // counts as not empty here.
                return this.m_Native == null;
            }
        }

        private unsafe CECCharBuffer* m_Native;
    }
}
