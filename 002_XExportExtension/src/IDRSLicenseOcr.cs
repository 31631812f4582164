/*
 * Adds license-specific disposal on top of IDRSLicense. Each dispose path first runs this class's
 * own DisposeObject step, then hands over to the base class inside finally, so base cleanup still
 * runs if the derived step throws.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class IDRSLicenseOcr : IDRSLicense
    {
        private void Destruct()
        {
            DisposeObject(true);
            GC.SuppressFinalize(this);
        }

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// True goes through Destruct, which also suppresses finalization; false goes through
        /// FinalizeObject.
        /// </summary>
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
                    FinalizeObject();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }

}
