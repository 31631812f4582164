/*
 * Wraps a native page pointer, converts implicitly to that pointer for native calls, and releases
 * it through the dispose pattern.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class Page : IDisposable
	{
        #region internal data
        protected bool disposed;
        protected unsafe IDRS.CPage* _the_object;

        /// <summary>
        /// Returns the same address the wrapper holds, not a copy of the page; a null Page throws
        /// NullReferenceException.
        /// </summary>
        public static unsafe implicit operator IDRS.CPage*(Page p) { return p._the_object; }
        #endregion

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// Only the true path suppresses finalization, so a disposed page does not also run the
        /// finalizer route.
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

        ~Page()
        {
            Dispose(false);
        }
    }
}
