/*
 * Owns one native BITMAPV4HEADER built for a binary or greyscale image of a given size and
 * resolution, and frees it through Module1 when it is reset, disposed or finalized. The
 * constructor fills m_BMI and GetNative hands out the raw pointer. Every release path runs Reset,
 * which nulls the field after freeing it, so a second Reset has no header to free.
 */
#region imports

using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;

#endregion

namespace BRAROZO.X4D.Imaging
{
    internal partial class BitmapHeaderWrapper : IDisposable
    {
        public enum Mode
        {
            Binary = 0,
            Greyscale = 1
        }
        //
        // Constructors:
        //
        public unsafe BitmapHeaderWrapper(BitmapHeaderWrapper.Mode mode, int width, int height, double dpiX, double dpiY)
        {
            this.m_BMI = null;
            // Any mode other than Binary builds a greyscale header, including integer values
            // outside the enum.
            if (mode != BitmapHeaderWrapper.Mode.Binary)
            {
                this.CreateGreyscale(width, height, dpiX, dpiY);
                return;
            }
            this.CreateBinary(width, height, dpiX, dpiY);
        }
        private void __dtor()
        {
            this.Reset();
        }
        //
        // Methods:
        //
        public unsafe BITMAPV4HEADER* GetNative()
        {
            return this.m_BMI;
        }
        //
        // Destructor/finalizer:
        //
        ~BitmapHeaderWrapper()
        {
            this.Dispose(false);
        }
        private void __finalize()
        {
            this.Reset();
        }
        //
        // Private methods:
        //
        private unsafe void Reset()
        {
            // A pointer obtained from GetNative is no longer valid once this runs.
            Module1.CImageS_ReleaseMSBitmapV4Info(this.m_BMI);
            this.m_BMI = null;
        }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.Reset();
                return;
            }
            this.Reset();
        }
        //
        // IDispose implementation:
        // 
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        // Data members:
        private unsafe BITMAPV4HEADER* m_BMI;
    }
}
