/*
 * Adds TIFF settings to the image options: compression variant, append flag and rows per strip.
 * Each is read and written through the shared native pointer cast to the TIFF options type, and
 * disposal is chained to the base class.
 */
using System;

namespace XExportExtension
{
    partial class ImageOptionsTiff : ImageOptions
    {

        /// <summary>
        /// The cast in ImageFileFormatTiff carries only the number, so IDRS_TIFF_JPEG crosses as 2
        /// and IDRS_CCITT4 as 0.
        /// </summary>
        public enum EIDRS_IMAGE_FILE_FORMAT_TIFF : int
        {
            IDRS_FAX_G4 = 3,
            IDRS_TIFF_JPEG = 2,
            IDRS_PACKBITS = 1,
            IDRS_CCITT4 = 0,
        }
        
        #region wrapper methods
        public unsafe EIDRS_IMAGE_FILE_FORMAT_TIFF ImageFileFormatTiff 
        {
            get 
            {
                return (EIDRS_IMAGE_FILE_FORMAT_TIFF) get_FileFormat((IDRS.CImageOptionsTiff*) _the_object);
            }
            set
            {
                put_FileFormat((IDRS.CImageOptionsTiff*) _the_object, (IDRS.CImageOptionsTiff.IDRS_IMAGE_FILE_FORMAT_TIFF) value);
            }
        }

        /// <summary>
        /// This hides rather than overrides the base property and adds a setter; code holding an
        /// ImageOptions reference still calls the base getter. It writes 1 for true and 0 for
        /// false, and reads true only for exactly 1.
        /// </summary>
        new public unsafe bool IsAppendToExistingFile 
        { 
            get 
            {
                return get_IsAppendToExistingFile((IDRS.CImageOptionsTiff*) _the_object) == 1;
            }
            set 
            {
                put_IsAppendToExistingFile((IDRS.CImageOptionsTiff*) _the_object, value ? 1 : 0);
            }
        }
        
        /// <summary>
        /// The int and UInt32 conversions keep the bit pattern, so -1 is stored as 4294967295 and
        /// reads back as -1.
        /// </summary>
        public unsafe int RowsPerStrip 
        {
            get
            {
                return (int) get_RowsPerStrip((IDRS.CImageOptionsTiff*) _the_object);
            }
            set
            {
                put_RowsPerStrip((IDRS.CImageOptionsTiff*) _the_object, (UInt32) value);
            }
        }
        #endregion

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
        /// Each path runs the TIFF-level step first, then the base step in finally, so a throw in
        /// the first does not skip the second.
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
