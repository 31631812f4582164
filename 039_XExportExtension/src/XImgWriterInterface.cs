/*
 * Declares a COM interface, under a fixed GUID, for writing pages and images to a file named by
 * Fullpath. Its properties select the image source, compression, resolution, rotation and which
 * sheets are exported.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Security.Permissions;
using Zendelor.DCore.Interop;

namespace XExportExtension
{
	[Guid("E044C870-813F-424e-858A-781506D25E43")]
	public interface XImgWriterInterface
	{
		void Initialize(object Application);
		/// <summary>
		/// superdoc is typed object, so it arrives untyped, as a VARIANT, from COM callers.
		/// </summary>
		void AddPage(string Fullpath, object superdoc);
		void AddTiffPage(string Fullpath, object TiffBuffer);
		void AddImage(string Fullpath, string Filename);
		/// <summary>
		/// Takes the same arguments as AddImage plus an EImageType, so the caller can state the
		/// image kind.
		/// </summary>
		void AddImageEx(string Fullpath, string Filename, EImageType type);
		void AddPages(string Fullpath, object superdoc);
		void Close();

		int DebugMask { get; set; }
		int JPEGQuality { get; set; }
		EImageToUse ImageToUse { set; get; }
		int ResultDPI { get; set; }
		bool DoRotation { get; set; }
		bool ExportDeleted { get; set; }
		bool ExportAttachments { get; set; }
		bool IncludeRearPages { set; get; }
		ECompressionType Compression { get; set; }
		bool DisposeSheets { get; set; }
	}
}
