/*
 * Wraps a native license object, and through static helpers brings the engine up or down. InitIDRS
 * first unloads any running setup. It then registers the OCR, document output, image file and
 * preprocessing modules in turn, each with its extensions, and finally resets the shared image
 * list. UnloadIDRS performs only the unload step. Both rethrow any failure as an
 * ApplicationException.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace XExportExtension
{
    partial class IDRSLicense : IDisposable
    {

        #region internal data
        protected bool disposed;
        protected unsafe IDRS.CIDRSLicense* _the_object;

        /// <summary>
        /// Returns the held pointer so a wrapper can be passed where the native license type is
        /// expected; a null wrapper throws NullReferenceException.
        /// </summary>
        public static unsafe implicit operator IDRS.CIDRSLicense*(IDRSLicense p) { return p._the_object; }
        #endregion

        /// <summary>
        /// Static and shared by all callers; it starts as null and is replaced by a new empty list
        /// on each successful InitIDRS.
        /// </summary>
        public static List<ImageDescription> imagecollection;

        #region static helper functions
        public static void InitIDRS()
        {

            try
            {
                
                // forcefull unload idrs
                if (IDRSSetup.IsModuleReady(InternalEnums.EIDRS_MODULE.IDRS_MODULE_OCR))
                {
                    // Unloading first when the OCR module is ready lets InitIDRS run again;
                    // readiness is checked on the OCR module alone.
                    IDRSSetup.Unload();
                }

                // create license objects and enable license
                //path to resource folder
                String resourcepath = System.IO.Directory.GetCurrentDirectory();
                // Every \bin in the working directory becomes \resources, e.g. C:\app\bin\Debug
                // gives C:\app\resources\Debug; a path without \bin is used unchanged.
                resourcepath = resourcepath.Replace("\\bin", "\\resources");

                IDRSSetup.SetupModule(new IDRSLicenseOcr(InternalEnums.EIDRS_LICENSE_TYPE.IDRS_LICENSE_CUSTOM_SOFTWARE, "<OCR_LICENSE_KEY>", resourcepath));

                IDRSLicense documentOutputLicense = new IDRSLicense(InternalEnums.EIDRS_MODULE.IDRS_MODULE_DOCUMENT_OUTPUT, InternalEnums.EIDRS_LICENSE_TYPE.IDRS_LICENSE_CUSTOM_SOFTWARE, "<DOCUMENT_OUTPUT_LICENSE_KEY>");
                documentOutputLicense.EnableExtension(InternalEnums.EIDRS_EXTENSION.IDRS_DOCUMENT_OUTPUT_IHQC_EXTENSION, "<DOCUMENT_OUTPUT_IHQC_LICENSE_KEY>");
                documentOutputLicense.EnableExtension(InternalEnums.EIDRS_EXTENSION.IDRS_DOCUMENT_OUTPUT_JPEG2000_EXTENSION, "<DOCUMENT_OUTPUT_JPEG2000_LICENSE_KEY>");
                IDRSSetup.SetupModule(documentOutputLicense);

                IDRSLicense imageFileLicense = new IDRSLicense(InternalEnums.EIDRS_MODULE.IDRS_MODULE_IMAGE_FILE, InternalEnums.EIDRS_LICENSE_TYPE.IDRS_LICENSE_CUSTOM_SOFTWARE,"<IMAGE_FILE_LICENSE_KEY>");
                imageFileLicense.EnableExtension(InternalEnums.EIDRS_EXTENSION.IDRS_IMAGE_FILE_EXTENSION_JPEG, "<IMAGE_FILE_JPEG_LICENSE_KEY>");
                IDRSSetup.SetupModule(imageFileLicense);

                IDRSLicense mainLicense = new IDRSLicense(InternalEnums.EIDRS_MODULE.IDRS_MODULE_PREPRO, InternalEnums.EIDRS_LICENSE_TYPE.IDRS_LICENSE_CUSTOM_SOFTWARE, "<PREPRO_LICENSE_KEY>");
                mainLicense.EnableExtension(InternalEnums.EIDRS_EXTENSION.IDRS_PREPRO_EXTENSION_ADVANCED_PREPRO, "<ADVANCED_PREPRO_LICENSE_KEY>");
                IDRSSetup.SetupModule(mainLicense);

                // This is reached only after all four SetupModule calls succeed, so a failed setup
                // leaves the previous list in place.
                imagecollection = new List<ImageDescription>();
            }
            catch (Exception e)
            {
                // Only the original message text is carried over; the original exception is not
                // attached as the inner exception.
                throw (new ApplicationException("Cannot initialize iDRS: " + e.Message));
            }
        }

        public static void UnloadIDRS()
        {
            try
            {
                // forcefull unload idrs
                if (IDRSSetup.IsModuleReady(InternalEnums.EIDRS_MODULE.IDRS_MODULE_OCR))
                {
                    // If the OCR module is not ready, nothing is unloaded and the call returns
                    // normally; the shared image list is left untouched.
                    IDRSSetup.Unload();
                }
            }
            catch (Exception e)
            {
                throw (new ApplicationException("Cannot unload iDRS: " + e.Message));
            }
        }
        #endregion

        private void FinalizeObject()
        {
            DisposeObject(false);
        }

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

        ~IDRSLicense()
        {
            Dispose(false);
        }
    }
   
}
