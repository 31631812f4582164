/*
 * Declares the settings and operations of an exporter as a host drives it. Properties choose the
 * image source, resolution, JPEG and JPEG 2000 quality, compression and output flags such as PDF/A
 * level, searchability, rotation and whether deleted items, attachments and rear pages are
 * included. Pages enter either as ready files or buffers (images, PDF, TIFF) or pulled through an
 * ICallbackInterface from the host's documents. The plain, I-prefixed and X-prefixed groups of Add
 * methods run in parallel, and each group has its own Close call.
 */
namespace XExportExtension {
    public interface IXExportInterface {
        string ClassifierPrefix { set; get; }
        int ImageToUse { set; get; }
        int ResultDPI { set; get; }

        bool UseJPEG2000 { set; get; }
        bool UseJBIG2 { set; get; }
        bool MakeSearchable { set; get; }
        bool DoRotation { set; get; }
        int DebugMask { set; get; }
        bool PDFA { set; get; }
        string PDFALevel { set; get; }
        bool ExportDeleted { set; get; }
        bool ExportAttachments { set; get; }
        bool IncludeRearPages { set; get; }
        bool Linearize { set; get; }
        bool DisposeSheets { set; get; }

        int JPEGQuality { set; get; }
        int JPEG2000Quality { set; get; }
        int Compression { set; get; }

        void SetServerPID(int pid);
        void ExitApplication();
        void AddImageEx(string Fullpath, string Filename, int imtype);
        void AddIImageEx(string Fullpath, string Filename, int imtype);
        void AddXImageEx(string Fullpath, string Filename, int type);
        void AddPdfPage(string Fullpath, byte[] PdfBuffer);
        void AddTiffPage(string Fullpath, byte[] TiffBuffer);
        void AddITiffPage(string Fullpath, byte[] TiffBuffer);
        void AddXTiffPage(string Fullpath, byte[] TiffBuffer);
        /// <summary>
        /// These overloads receive the host's callback instead of data, so page content, properties
        /// and recognition results are read from the host's current super document during the call.
        /// </summary>
        void AddPages(string Fullpath, ICallbackInterface callback);
        void AddIPages(string Fullpath, ICallbackInterface callback);
        void AddXPages(string Fullpath, ICallbackInterface callback);
        void AddPage(string Fullpath, ICallbackInterface callback);
        void AddIPage(string Fullpath, ICallbackInterface callback);
        void AddXPage(string Fullpath, ICallbackInterface callback);
        void Close();
        void IClose();
        void XClose();


    }
}
