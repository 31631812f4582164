/*
 * Holds a native image-pixels pointer whose release follows the dispose pattern.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class ImagePixels : IDisposable
    {
        protected bool disposed;
        protected unsafe IDRS.CImagePixels* _the_object;

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// True comes from Dispose and suppresses later finalization; false comes from the
        /// finalizer and routes through FinalizeObject.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                DisposeObject(true);
                GC.SuppressFinalize(this);
            }
            else
            {
                FinalizeObject();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        ~ImagePixels()
        {
            Dispose(false);
        }
    }
}
