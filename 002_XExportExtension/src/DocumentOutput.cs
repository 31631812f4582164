/*
 * Wraps a native document-output object held as a raw pointer and forwards one write-only setting
 * to it. Explicit Dispose runs DisposeObject(true), while the finalizer reaches
 * DisposeObject(false) through FinalizeObject.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class DocumentOutput : IDisposable
	{
        protected bool disposed;
        protected unsafe IDRS.DOCUMENT_OUTPUT.CDocumentOutput* _the_object;

        #region wrapper methods
		/// <summary>
		/// Write-only; the value goes unchanged, with no range check here, to put_WorkerThreadCount
		/// together with the held pointer.
		/// </summary>
		public unsafe uint WorkerThreadCount
		{
			set
			{
                put_WorkerThreadCount(_the_object, value);			
			}
		}
		#endregion

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// True suppresses finalization after DisposeObject(true), so the finalizer's false path
        /// does not run later for this instance.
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

        ~DocumentOutput()
        {
            Dispose(false);
        }
	}
}
