/*
 * Chains disposal for OpenDocument text output parameters onto WordProcessorOutputParameters. This
 * class's DisposeObject step runs first, then the base Dispose runs in finally, so it still runs
 * if the first step throws.
 */
using System;
using IDRS;

namespace XExportExtension
{
    partial class OpenDocumentTextOutputParameters : WordProcessorOutputParameters
    {
        private void Destruct()
        {
            DisposeObject(true);
            GC.SuppressFinalize(this);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    Destruct();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    // The finalizer route calls DisposeObject(false) directly rather than through
                    // a FinalizeObject helper.
                    DisposeObject(false);
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
