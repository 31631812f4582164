/*
 * Wraps an interop Extensions COM object and forwards its import settings and page-import calls to
 * it. Enum values reach the interop enums through plain numeric casts. A SuperDoc argument is
 * unwrapped to its own COM object before the call.
 */
namespace Zendelor.AddIn.Import {
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class Extensions {
		
		/// <summary>
		/// Initializes a new instance of the <see cref="Extensions"/> class.
		/// </summary>
		/// <param name="value">The COM object.</param>
		[System.CLSCompliant(false)]
		public Extensions(Zendelor.Import.Interop.Extensions value) {
			// The wrapped object is stored as given, with no null check, and every member
			// dereferences it.
			this.m_InternalCOMObject = value;
		}
		
		internal Zendelor.Import.Interop.Extensions m_InternalCOMObject;
		
		public int JPEGQuality {
			get {
				return this.m_InternalCOMObject.JPEGQuality;
			}
			set {
				this.m_InternalCOMObject.JPEGQuality = value;
			}
		}
		
		public bool ExtractSourceText {
			get {
				return this.m_InternalCOMObject.ExtractSourceText;
			}
			set {
				this.m_InternalCOMObject.ExtractSourceText = value;
			}
		}
		
		/// <summary>
		/// Converts by numeric value in both directions, so Simple at 0 and Extended at 1 depend on
		/// the interop enum using the same numbers.
		/// </summary>
		public Zendelor.AddIn.Import.Extensions.BinarizationModes Binarization {
			get {
				return (Zendelor.AddIn.Import.Extensions.BinarizationModes)this.m_InternalCOMObject.Binarization;
			}
			set {
				this.m_InternalCOMObject.Binarization = (Zendelor.Import.Interop.Extensions.BinarizationModes)value;
			}
		}
		
		[System.Runtime.InteropServices.ComVisible(false)]
		public enum BinarizationModes {
			
			Simple = 0,
			
			Extended = 1,
		}
		
		/// <summary>
		/// The values are distinct powers of two from 1 to 512, so they combine bitwise. For
		/// example, FrontTIFF | RearTIFF is 17, and that 17 reaches the interop call unchanged
		/// through the numeric cast in ImportPages.
		/// </summary>
		[System.Runtime.InteropServices.ComVisible(false)]
		public enum XFileTypes {
			
			FrontTIFF = 1,
			
			FrontEXTJPEG = 2,
			
			FrontEXTTIFF = 4,
			
			FrontJPEG = 8,
			
			RearTIFF = 16,
			
			RearEXTJPEG = 32,
			
			RearEXTTIFF = 64,
			
			RearJPEG = 128,
			
			FrontEXTRAW = 256,
			
			RearEXTRAW = 512,
		}
		
		/// <summary>
		/// A null superdoc sends null to the COM call; otherwise the superdoc's own COM object is
		/// passed. The three overloads differ only in the source they read: a path, a stream or a
		/// byte buffer.
		/// </summary>
		public void ImportPages(string Fullpath, Zendelor.AddIn.Import.Extensions.XFileTypes FileTypes, Zendelor.AddIn.DCore.SuperDoc superdoc, bool append) {
			this.m_InternalCOMObject.ImportPages(Fullpath, (BRAROZO.X4D.Import.XImportExtension.XFileTypes)FileTypes, ((superdoc != null) 
							? superdoc.m_InternalCOMObject
							: null), append);
		}
		
		public void ImportPages(System.IO.Stream stream, Zendelor.AddIn.Import.Extensions.XFileTypes FileTypes, Zendelor.AddIn.DCore.SuperDoc superdoc, bool append) {
			this.m_InternalCOMObject.ImportPages(stream, (BRAROZO.X4D.Import.XImportExtension.XFileTypes)FileTypes, ((superdoc != null) 
							? superdoc.m_InternalCOMObject
							: null), append);
		}
		
		public void ImportPages(byte[] buffer, Zendelor.AddIn.Import.Extensions.XFileTypes FileTypes, Zendelor.AddIn.DCore.SuperDoc superdoc, bool append) {
			this.m_InternalCOMObject.ImportPages(buffer, (BRAROZO.X4D.Import.XImportExtension.XFileTypes)FileTypes, ((superdoc != null) 
							? superdoc.m_InternalCOMObject
							: null), append);
		}
		
		/// <summary>
		/// Gives an inverted view of ExtractSourceText, backed by the same COM property. Setting
		/// this to true stores false there, so the two always read as opposites.
		/// </summary>
		public bool IgnoreSourceText {
			get {
				return (this.m_InternalCOMObject.ExtractSourceText == false);
			}
			set {
				this.m_InternalCOMObject.ExtractSourceText = (value == false);
			}
		}
		
		public bool UseVariablePDFFormat {
			get {
				return this.m_InternalCOMObject.UseVariablePDFFormat;
			}
			set {
				this.m_InternalCOMObject.UseVariablePDFFormat = value;
			}
		}
	}
}
