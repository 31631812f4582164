// Stands in for the native classes of the OCR SDK (IDRS) that the mixed-mode wrappers of 002 point at: opaque
// native objects, except the licence, whose module set-up always refuses (the engine itself is not to be had).
using System;
using System.Runtime.InteropServices;

namespace IDRS
{
    /// <summary>A module's licence: module, licence type and the extensions enabled on it (the key is not kept).</summary>
    public struct CIDRSLicense
    {
        public int Module, Type, Extensions;

        public static unsafe CIDRSLicense* Create(int module, int type, string key)
        {
            var p = (CIDRSLicense*)Marshal.AllocHGlobal(sizeof(CIDRSLicense));
            *p = new CIDRSLicense { Module = module, Type = type };
            return p;
        }

        public static unsafe void EnableExtension(CIDRSLicense* license, int extension, string key) { license->Extensions |= 1 << extension; }

        public static unsafe void Delete(CIDRSLicense* license) { Marshal.FreeHGlobal((IntPtr)license); }
    }

    /// <summary>The engine's module set-up: no module is ever ready, and every licence is refused.</summary>
    public static class CIDRSSetup
    {
        public static bool IsModuleReady(int module) { return false; }

        public static void Unload() { }

        public static unsafe void SetupModule(CIDRSLicense* license)
        {
            throw new InvalidOperationException("IDRS_ERROR_INVALID_LICENSE: no licence for module " + license->Module + " (the OCR engine is not installed)");
        }
    }

    public struct CExport { }
    public struct CImage { }
    public struct CImagePixels { }
    public struct CPage { }
    public struct CPageLayer { }
    public struct CPageRecognition { }
    public struct CImageOptions { }
    public struct CImageOptionsJpeg { }
    public struct CImageOptionsTiff { public enum IDRS_IMAGE_FILE_FORMAT_TIFF { } }
    public struct CImageFileFormat { public enum FileFormat { } }
}

namespace IDRS.DOCUMENT_OUTPUT
{
    public struct CCertificationParameters { }
    public struct CDocumentOutput { }
    public struct CDocumentOutputPage { }
    public struct CDocumentOutputParameters { }
    public struct CEncryptionParameters { }
    public struct CIhqcParameters { }
    public struct CImageCompressionParameters { }
}
