/*
 * Holds a native page-layer pointer and releases it through the dispose pattern, with the explicit
 * and finalizer paths passing true and false to DisposeObject.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class PageLayer : IDisposable
	{
        protected bool disposed;
        protected unsafe IDRS.CPageLayer* _the_object;

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// Suppressing finalization after DisposeObject(true) keeps the finalizer from running
        /// DisposeObject(false) on the same instance.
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

        ~PageLayer()
        {
            Dispose(false);
        }
    }
}
