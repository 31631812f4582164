/*
 * Declares a COM interface, under a fixed GUID, for a PDF writer. Pages come from superdoc
 * objects, TIFF or PDF buffers, or image files, and go to a file named by Fullpath. Properties
 * choose the codecs, searchability, PDF/A, linearization and which sheets are exported.
 */
using System;
using System.Runtime.InteropServices;

using PdfSharp;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using Zendelor.DCore.Interop;
using System.Drawing.Imaging;
using System.Security.Permissions;
using Zendelor.DRecoResult.Interop;
using PDFLinearize;

namespace XExportExtension
{
	[Guid("56C90B20-BD63-41fc-BC13-07D73CD0AE43")]
	public interface XPdfWriterInterface
	{
		void Initialize(Object Application);
        /// <summary>
        /// A second entry point that takes the same untyped Application as Initialize.
        /// </summary>
        void InitializeOutOfProcess(Object Application);
		void AddPage(string Fullpath, Object superdoc);
		void AddTiffPage(string Fullpath, Object TiffBuffer);
		/// <summary>
		/// The only writer interface here that accepts a PDF buffer; like TiffBuffer, it is passed
		/// as an untyped object.
		/// </summary>
		void AddPdfPage(string Fullpath, Object PdfBuffer);
		void AddPages(string Fullpath, Object superdoc);
		void AddImage(string Fullpath, string Filename);
		void AddImageEx(string Fullpath, string Filename, EImageType ImgType);
		void Close();

		string ClassifierPrefix { get; set; }
		int DebugMask { get; set; }
		int JPEGQuality { get; set; }
		int JPEG2000Quality { set; get; }
		bool UseJPEG2000 { get; set; }
		bool UseJBIG2 { set; get; }
		bool MakeSearchable { set; get; }
		EImageToUse ImageToUse { set; get; }
		int ResultDPI { get; set; }
		bool DoRotation { get; set; }
		bool PDFA { set; get; }
		/// <summary>
		/// A free-form string rather than an enum, so the interface itself places no limit on its
		/// values.
		/// </summary>
		string PDFALevel { set; get; }
		bool ExportDeleted { set; get; }
		bool ExportAttachments { set; get; }
		bool IncludeRearPages { set; get; }
		bool Linearize { set; get; }
		bool DisposeSheets { set; get; }
	}
}
