/*
 * Wraps a native image-options pointer. It exposes file format and the append flag as properties
 * that read and write through that pointer, casting between managed and native enums by numeric
 * value.
 */
using System;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class ImageOptions : IDisposable
    {
        #region internal data definition
        protected bool disposed;
        protected unsafe IDRS.CImageOptions* _the_object;

        /// <summary>
        /// Passes the held pointer straight through; subclasses cast the same pointer to their own
        /// native option types.
        /// </summary>
        public static unsafe implicit operator IDRS.CImageOptions*(ImageOptions p) { return p._the_object; }
        #endregion

        #region (de)constructor
        public ImageOptions()
			: base()
		{
		}
		#endregion

        #region wrapper methods
        /// <summary>
        /// The casts keep only the number, so IDRS_PDF travels as 11 in both directions.
        /// </summary>
        virtual public unsafe InternalEnums.EFileFormat FileFormat 
        {
            get
            {
                return (InternalEnums.EFileFormat)get_FileFormat(_the_object);
            }
            set
            {
                put_FileFormat(_the_object, (IDRS.CImageFileFormat.FileFormat)value);
            }
        }

        /// <summary>
        /// Read-only at this level; true only when the native getter returns exactly 1, so any
        /// other non-zero value reads as false.
        /// </summary>
        virtual public unsafe bool IsAppendToExistingFile 
        {
            get
            {
                return get_IsAppendToExistingFile(_the_object) == 1;
            }
        }
        #endregion

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

        /// <summary>
        /// Disposing true runs DisposeObject(true) and suppresses finalization; false takes the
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

        ~ImageOptions()
        {
            Dispose(false);
        }
    }

}
