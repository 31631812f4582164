/*
 * Adds a JPEG quality setting by reinterpreting the shared native pointer as a JPEG options
 * pointer, and chains its own disposal before the base class's.
 */
using System;

namespace XExportExtension
{
    partial class ImageOptionsJpeg : ImageOptions
    {
        /// <summary>
        /// Setter converts int to uint and getter converts back; in the default unchecked context,
        /// -1 is stored as 4294967295 and reads back as -1.
        /// </summary>
        public unsafe int QualityFactor 
        {
            get
            {
                return (int) get_QualityFactor((IDRS.CImageOptionsJpeg*) _the_object);
            }
            set
            {
                put_QualityFactor((IDRS.CImageOptionsJpeg*) _the_object, (uint) value);
            }
        }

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
        /// Base disposal sits in finally, so it runs even if the JPEG-level step throws.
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
