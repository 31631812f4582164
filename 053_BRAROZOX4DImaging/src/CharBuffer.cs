/*
 * Wraps a native character buffer held through a CharBufferHandle and exposes its length, its data
 * pointer and a byte-wise comparison. Alloc builds a fresh native buffer and hands it to the
 * handle, which takes a reference to it. Reset and disposal drop that reference. Size and Buffer
 * return 0 and IntPtr.Zero whenever the handle holds no native object, so an unallocated buffer
 * reads the same as an empty one.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Runtime.CompilerServices;

namespace BRAROZO.X4D.Imaging
{
    public partial class CharBuffer : IDisposable
    {
        //
        // Constructor/destructor:
        //
        private unsafe void __dtor()
        {
            this.m_CharBuffer.Reset(null);
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual unsafe void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                try
                {
                    // Releasing the native buffer inside try and disposing the handle in finally
                    // means the handle's own cleanup still runs if the release throws.
                    this.m_CharBuffer.Reset(null);
                }
                finally
                {
                    this.m_CharBuffer.Dispose();
                }
            }
            else
            {
                // The finalizer path only releases the native reference and does not dispose the
                // handle object, which has its own finalizer.
                this.__finalize();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        //
        // Finalizer:
        //
        ~CharBuffer()
        {
            this.Dispose(false);
        }

        private unsafe void __finalize()
        {
            this.m_CharBuffer.Reset(null);
        }

        //
        // Methods:
        //
        public unsafe void Alloc(int size)
        {
            // Allocates a 16-byte block and passes it with size to Module1.ResizeCharBuffer. If
            // that call throws, constructed stays false and the finally frees the block. A null
            // block gives a null reference, and the handle then ends up empty.
            CECCharBuffer* obj = (CECCharBuffer*)Module1.@new(16u);
            bool constructed = false;
            CECCharBuffer* reference;
            try
            {
                if (obj != null)
                {
                    reference = Module1.ResizeCharBuffer(obj, size);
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
                    Module1.delete(obj, 16u);
                }
            }
            // Any buffer held before is released here, after the new one already exists.
            this.m_CharBuffer.Reset(reference);
        }

        public unsafe void Reset()
        {
            this.m_CharBuffer.Reset(null);
        }

        //
        // Properties:
        //
        public bool IsEmpty
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                // Uses <= 0 so that a negative length from native code also counts as empty.
                return this.Size <= 0;
            }
        }

        public unsafe int Size
        {
            get
            {
                if (!this.HasNative)
                {
                    return 0;
                }
                return Module1.GetCharBufferLength(this.m_CharBuffer.GetNative());
            }
        }

        public unsafe IntPtr Buffer
        {
            get
            {
                if (this.HasNative)
                {
                    IntPtr result;
                    CECCharBuffer* native = this.m_CharBuffer.GetNative();
                    result = new IntPtr((void*)Module1.GetCharBufferData(native));
                    return result;
                }
                return IntPtr.Zero;
            }
        }

        //
        // Static methods:
        //
        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe static bool IsNullOrEmpty(CharBuffer obj)
        {
            // Checks the native pointer before reading Size. A CharBuffer whose handle holds
            // nothing is treated the same as null.
            return obj == null || obj.m_CharBuffer.GetNative() == null || obj.Size <= 0;
        }

        internal unsafe CECCharBuffer* GetNative()
        {
            return this.m_CharBuffer.GetNative();
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public unsafe static bool EqualContent(CharBuffer b1, CharBuffer b2)
        {
            // Two empty sides compare equal, so null against a zero-length buffer gives true.
            // Exactly one empty side falls through to false.
            if (CharBuffer.IsNullOrEmpty(b1) && CharBuffer.IsNullOrEmpty(b2))
            {
                return true;
            }
            if (!CharBuffer.IsNullOrEmpty(b1) && !CharBuffer.IsNullOrEmpty(b2))
            {
                if (b1.Size != b2.Size)
                {
                    return false;
                }
                // The sizes match at this point, so reading count bytes from both pointers stays
                // within each buffer. The first differing byte returns false.
                byte* data2 = (byte*)b2.Buffer.ToPointer();
                byte* data1 = (byte*)b1.Buffer.ToPointer();
                uint count = (uint)b1.Size;
                for (uint i = 0u; i < count; i++)
                {
                    if (data1[i] != data2[i])
                    {
                        return false;
                    }
                }
                return true;
            }
            return false;
        }

        //
        // Private methods:
        //
        [SpecialName]
        internal unsafe CECCharBuffer* op_Implicit()
        {
            return this.m_CharBuffer.GetNative();
        }

        private unsafe CECCharBuffer* ObtainNative()
        {
            return this.m_CharBuffer.ObtainNative();
        }

        private unsafe bool HasNative
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.m_CharBuffer.GetNative() != null;
            }
        }

        private CharBufferHandle Wrapper
        {
            get
            {
                return this.m_CharBuffer;
            }
        }

        // Data members:
        private readonly CharBufferHandle m_CharBuffer;
    }
}
