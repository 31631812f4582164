/*
 * Holds a native document-output page pointer and lets the wrapper be passed wherever that pointer
 * type is expected. Release follows the dispose pattern, with explicit disposal and finalization
 * taking separate DisposeObject paths.
 */
using System;

namespace XExportExtension
{
    partial class DocumentOutputPage : IDisposable
    {
        #region internal data
        protected bool disposed;
        protected unsafe IDRS.DOCUMENT_OUTPUT.CDocumentOutputPage* _the_object;

        /// <summary>
        /// Hands out the same address the wrapper holds; a null wrapper throws
        /// NullReferenceException.
        /// </summary>
        public static unsafe implicit operator IDRS.DOCUMENT_OUTPUT.CDocumentOutputPage*(DocumentOutputPage p) { return p._the_object; }
        #endregion

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// The disposing flag chooses between DisposeObject(true) plus finalizer suppression and
        /// the finalizer-only route.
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

        ~DocumentOutputPage()
        {
            Dispose(false);
        }
    }
}
