using System.Runtime.CompilerServices;
using XExportExtension.InternalEnums;

[assembly: InternalsVisibleTo("XExportExtension.Tests")]

namespace XExportExtension
{
    // The native halves of the licence classes (the C++ part of the mixed-mode assembly, which is not here):
    // they hand on to the SDK's licence and module set-up.
    partial class IDRSSetup
    {
        internal static bool IsModuleReady(EIDRS_MODULE module) { return IDRS.CIDRSSetup.IsModuleReady((int)module); }

        internal static void Unload() { IDRS.CIDRSSetup.Unload(); }

        internal static unsafe void SetupModule(IDRSLicense license) { IDRS.CIDRSSetup.SetupModule(license); }
    }

    partial class IDRSLicense
    {
        internal unsafe IDRSLicense(EIDRS_MODULE module, EIDRS_LICENSE_TYPE type, string key)
        {
            _the_object = IDRS.CIDRSLicense.Create((int)module, (int)type, key);
        }

        internal unsafe void EnableExtension(EIDRS_EXTENSION extension, string key)
        {
            IDRS.CIDRSLicense.EnableExtension(_the_object, (int)extension, key);
        }

        private unsafe void DisposeObject(bool disposing)
        {
            if (disposed) return;
            IDRS.CIDRSLicense.Delete(_the_object);
            _the_object = null;
            disposed = true;
        }
    }

    partial class IDRSLicenseOcr
    {
        /// <summary>The OCR licence, with the folder of the engine's resources.</summary>
        internal IDRSLicenseOcr(EIDRS_LICENSE_TYPE type, string key, string resourcePath) : base(EIDRS_MODULE.IDRS_MODULE_OCR, type, key) { }

        private void DisposeObject(bool disposing) { }
    }
}
