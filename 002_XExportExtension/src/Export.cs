/*
 * Wraps a native export object pointer and releases it through the dispose pattern.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class Export : IDisposable
	{
        protected bool disposed;
        protected unsafe IDRS.CExport* _the_object;

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// With true, DisposeObject(true) runs and the finalizer is suppressed, so
        /// DisposeObject(false) will not follow for the same instance; with false, only the
        /// finalizer route runs.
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

        ~Export()
        {
            Dispose(false);
        }
    }
}
