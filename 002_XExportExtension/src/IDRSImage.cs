/*
 * Wraps a native image pointer that starts empty. Explicit disposal and the finalizer each reach
 * DisposeObject, with true and false respectively.
 */
using System;
using System.Drawing.Imaging;
using IDRS;

namespace XExportExtension
{
    partial class IDRSImage : IDisposable
    {
        protected bool disposed;
        protected unsafe IDRS.CImage* _the_object;

        /// <summary>
        /// A new wrapper holds no native image and is marked as not yet disposed.
        /// </summary>
        public unsafe IDRSImage() 
		{
            _the_object = null;
            disposed = false;
		}

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// Called with true from Dispose and with false from the finalizer.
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

        ~IDRSImage()
        {
            Dispose(false);
        }
	}
}
