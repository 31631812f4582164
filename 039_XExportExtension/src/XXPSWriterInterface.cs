/*
 * Declares a COM interface, under a fixed GUID, for an XPS writer with the same page and image
 * methods as the image writer. Its properties drop Compression and add ClassifierPrefix and
 * MakeSearchable, which the PDF writer also has.
 */
using System;
using System.Runtime.InteropServices;

namespace XExportExtension
{
	[Guid("B9B0FA10-B271-47e5-9062-2F763AB09647")]
	public interface XXPSWriterInterface
	{
		void Initialize(Object Application);
		void AddPage(string Fullpath, Object superdoc);
		/// <summary>
		/// TiffBuffer is untyped, so its form is left to the implementation.
		/// </summary>
		void AddTiffPage(string Fullpath, Object TiffBuffer);
		void AddPages(string Fullpath, Object superdoc);
		void AddImage(string Fullpath, string Filename);
		void AddImageEx(string Fullpath, string Filename, EImageType ImgType);
		void Close();

		string ClassifierPrefix { get; set; }
		int DebugMask { get; set; }
		int JPEGQuality { get; set; }
		bool MakeSearchable { set; get; }
		EImageToUse ImageToUse { set; get; }
		int ResultDPI { get; set; }
		bool DoRotation { get; set; }
		bool ExportDeleted { set; get; }
		bool ExportAttachments { set; get; }
		bool IncludeRearPages { set; get; }
		bool DisposeSheets { set; get; }
	}
}
