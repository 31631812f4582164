/*
 * Chains disposal for WordML output parameters onto WordProcessorOutputParameters, running its own
 * DisposeObject step before the base Dispose, which sits in finally.
 */
using System;
using IDRS;

namespace XExportExtension
{
    partial class WordMLOutputParameters: WordProcessorOutputParameters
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
                    // Destruct also suppresses finalization before the base class gets its turn.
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
