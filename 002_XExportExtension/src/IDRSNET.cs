/*
 * Managed wrappers around native IDRS objects, most of which keep a raw pointer in _the_object and
 * a disposed flag. Explicit disposal goes through Dispose(true), which calls DisposeObject(true)
 * and suppresses finalization. The finalization path goes through Dispose(false), which calls
 * DisposeObject(false), usually via FinalizeObject. Derived wrappers override Dispose(bool) to run
 * their own cleanup inside try and the base Dispose inside finally, so every level of an
 * inheritance chain gets its turn even when a level above throws. Convenience overloads on
 * IhqcParameters fill in default arguments and forward to the fullest overload.
 */
using System;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualC;

namespace XExportExtension
{
	internal partial class IDRSNET : IDisposable
	{
		/// <summary>
		/// Flag for whether cleanup has run; ImageProperties below shows it being checked before it
		/// is set, so repeated disposal leaves it true.
		/// </summary>
		protected bool disposed;

		/// <summary>
		/// Raw pointer to native memory, which the garbage collector does not track or free, so
		/// release has to come through the dispose or finalize path.
		/// </summary>
		protected unsafe IDRS.CIDRS* _the_object;

		/// <summary>
		/// Explicit release path: calls DisposeObject with true and then suppresses finalization,
		/// so the runtime does not later run the finalizer for this object.
		/// </summary>
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Finalization path: passes false, the value the dispose pattern uses when other managed
		/// objects may already have been finalized and must not be touched.
		/// </summary>
		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// True releases through DisposeObject(true) and returns early, so FinalizeObject is not
		/// reached as well; false goes only through FinalizeObject.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				DisposeObject(true);
				GC.SuppressFinalize(this);
				return;
			}
			FinalizeObject();
		}

		/// <summary>
		/// Dispose(true) already suppresses finalization, so the second call leaves the same state.
		/// </summary>
		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
}
namespace IDRS
{
	/// <summary>
	/// Declares no fields, only a fixed 12-byte size matching the native layout, so instances are
	/// handled through pointers and the static members below.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Size = 12)]
	[DebugInfoInPDB]
	[MiscellaneousBits(64)]
	[NativeCppClass]
	internal struct CIDRS
	{
		/// <summary>
		/// The op_Assign name with SpecialName marks this as the native type's assignment operator;
		/// it forwards the destination pThis and the source __that to Module1.qi.
		/// </summary>
		[SpecialName]
		public static unsafe void op_Assign(CIDRS* pThis, CIDRS* __that)
		{
			Module1.qi(pThis, __that);
		}

		/// <summary>
		/// Takes a raw pointer rather than an instance, so it acts on the native memory in place;
		/// it forwards pThis to Module1.qj.
		/// </summary>
		[SpecialName]
		public static unsafe void Destroy(CIDRS* pThis)
		{
			Module1.qj(pThis);
		}
	}
}
namespace XExportExtension
{
	internal partial class IhqcParameters : IDisposable
	{
		protected bool disposed;

		protected unsafe IDRS.DOCUMENT_OUTPUT.CIhqcParameters* _the_object;

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// Stores the given pointer exactly as passed, without copying or checking it, so a null
		/// argument leaves _the_object null.
		/// </summary>
		protected unsafe IhqcParameters(IDRS.DOCUMENT_OUTPUT.CIhqcParameters* refObjectToConstruct)
		{
			_the_object = refObjectToConstruct;
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Example: SetBinarizationParameters(true) becomes (true, bAutoAdjust: true) and then
		/// (true, true, default(EBinarizationMode)), which is the enum's zero value.
		/// </summary>
		public void SetBinarizationParameters(bool bSmoothing)
		{
			SetBinarizationParameters(bSmoothing, bAutoAdjust: true);
		}

		public void SetBinarizationParameters(bool bSmoothing, bool bAutoAdjust)
		{
			SetBinarizationParameters(bSmoothing, bAutoAdjust, default(EBinarizationMode));
		}

		/// <summary>
		/// When no quality factor is given, EQualityFactor.MEDIUM is supplied.
		/// </summary>
		public void SetCompressionParameters(InternalEnums.ECompressionLevel theCompressionLevel)
		{
			SetCompressionParameters(theCompressionLevel, InternalEnums.EQualityFactor.MEDIUM);
		}

		/// <summary>
		/// With no arguments, advanced parameters are turned off and all four numeric values are
		/// zero.
		/// </summary>
		public void SetAdvancedParameters()
		{
			SetAdvancedParameters(bUseAdvancedParameters: false, 0u, 0u, 0u, 0u);
		}

		public void SetAdvancedParameters(bool bUseAdvancedParameters)
		{
			SetAdvancedParameters(bUseAdvancedParameters, 0u, 0u, 0u, 0u);
		}

		/// <summary>
		/// Each shorter overload pads the missing uint values with 0u; for example (true, 5)
		/// reaches the five-argument overload as (true, 5, 0, 0, 0).
		/// </summary>
		public void SetAdvancedParameters(bool bUseAdvancedParameters, uint uiSmooth)
		{
			SetAdvancedParameters(bUseAdvancedParameters, uiSmooth, 0u, 0u, 0u);
		}

		public void SetAdvancedParameters(bool bUseAdvancedParameters, uint uiSmooth, uint uiContrast)
		{
			SetAdvancedParameters(bUseAdvancedParameters, uiSmooth, uiContrast, 0u, 0u);
		}

		public void SetAdvancedParameters(bool bUseAdvancedParameters, uint uiSmooth, uint uiContrast, uint uiBrightness)
		{
			SetAdvancedParameters(bUseAdvancedParameters, uiSmooth, uiContrast, uiBrightness, 0u);
		}

		/// <summary>
		/// Same outcome as the sibling classes, with the branches written in the opposite order:
		/// false goes to FinalizeObject, true goes to DisposeObject(true).
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposing)
			{
				FinalizeObject();
			}
			else
			{
				DisposeObject(true);
				GC.SuppressFinalize(this);
			}
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
	internal partial class PdfIhqcParameters : IhqcParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// The finally block makes IhqcParameters run its own Dispose even if this level's
		/// FinalizeObject or Destroy throws; the disposing value is passed on unchanged.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					FinalizeObject();
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	/// <summary>
	/// Holds no native pointer, so disposal only sets the disposed flag; every path checks the flag
	/// first, so calling it more than once leaves it true.
	/// </summary>
	internal class ImageProperties : IDisposable
	{
		/// <summary>
		/// UNKNOWN is zero, so default(EColorMode) and an uninitialized field read as UNKNOWN.
		/// </summary>
		public enum EColorMode
		{
			BLACK_AND_WHITE = 1,
			GREYSCALE = 2,
			COLOR = 3,
			UNKNOWN = 0
		}

		protected bool disposed;

		private void FinalizeObject()
		{
			if (!disposed)
			{
				disposed = true;
			}
		}

		/// <summary>
		/// private protected limits callers to this class and derived classes in the same assembly.
		/// The disposing argument is marshalled as a one-byte value, and both of its values have
		/// the same effect here.
		/// </summary>
		private protected void DisposeObject([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (!disposed)
			{
				disposed = true;
			}
		}

		public ImageProperties()
		{
		}

		private void Destroy()
		{
			if (!disposed)
			{
				disposed = true;
			}
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Both branches end with disposed set to true; only the true branch suppresses
		/// finalization.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (!disposed)
				{
					disposed = true;
				}
				GC.SuppressFinalize(this);
			}
			else
			{
				FinalizeObject();
			}
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
	internal abstract partial class ImageCompressionParameters : IDisposable
	{
		protected bool disposed;

		protected unsafe IDRS.DOCUMENT_OUTPUT.CImageCompressionParameters* _the_object;

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// Protected and empty, so only subclasses can construct an instance, and _the_object
		/// starts as null.
		/// </summary>
		protected ImageCompressionParameters()
		{
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				DisposeObject(true);
				GC.SuppressFinalize(this);
				return;
			}
			FinalizeObject();
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
	internal partial class PdfImageCompressionParameters : ImageCompressionParameters, IDisposable
	{
		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Runs this level's cleanup first, then always hands the same disposing value to
		/// ImageCompressionParameters through finally.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					FinalizeObject();
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class XpsImageCompressionParameters : ImageCompressionParameters, IDisposable
	{
		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Same chain as the PDF variant: XPS-level cleanup runs in try, and the abstract base runs
		/// in finally with the same disposing value.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					FinalizeObject();
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class EncryptionParameters : IDisposable
	{
		/// <summary>
		/// Values are listed from highest to lowest; NONE is zero, so default(EEncryptionLevel)
		/// means no encryption.
		/// </summary>
		public enum EEncryptionLevel
		{
			AES_128 = 3,
			RC4_128 = 2,
			DEFAULT = 1,
			NONE = 0
		}

		/// <summary>
		/// NO_CHANGES is zero and is therefore the default value.
		/// </summary>
		public enum EChangesAllowed
		{
			ANY_EXCEPT_EXTRACTING = 4,
			COMMENTING_FILLING_FORMS_SIGNING = 3,
			FILLING_FORMS_SIGNING = 2,
			INSERTING_DELETING_ROTATING = 1,
			NO_CHANGES = 0
		}

		/// <summary>
		/// NO_PRINTING is zero and is therefore the default value.
		/// </summary>
		public enum EPrintingAllowed
		{
			HIGH_RESOLUTION = 2,
			LOW_RESOLUTION = 1,
			NO_PRINTING = 0
		}

		protected bool disposed;

		protected unsafe IDRS.DOCUMENT_OUTPUT.CEncryptionParameters* _the_object;

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				DisposeObject(true);
				GC.SuppressFinalize(this);
				return;
			}
			FinalizeObject();
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
	internal partial class CertificationParameters : IDisposable
	{
		protected bool disposed;

		protected unsafe IDRS.DOCUMENT_OUTPUT.CCertificationParameters* _the_object;

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		protected virtual void Dispose(bool disposing)
		{
			if (disposing)
			{
				DisposeObject(true);
				GC.SuppressFinalize(this);
				return;
			}
			FinalizeObject();
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
	internal abstract partial class DocumentOutputParameters : IDisposable
	{
		protected bool disposed;

		protected unsafe IDRS.DOCUMENT_OUTPUT.CDocumentOutputParameters* _the_object;

		/// <summary>
		/// Lets a wrapper be passed wherever a native CDocumentOutputParameters pointer is
		/// expected. Because it reads p._the_object, a null wrapper throws NullReferenceException.
		/// </summary>
		public static unsafe implicit operator IDRS.DOCUMENT_OUTPUT.CDocumentOutputParameters*(DocumentOutputParameters p)
		{
			return p._the_object;
		}

		/// <summary>
		/// Public and empty, so _the_object starts as null until something assigns it.
		/// </summary>
		public DocumentOutputParameters()
		{
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// The false branch calls DisposeObject(false) directly instead of going through
		/// FinalizeObject; the call that results is the same.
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
				DisposeObject(false);
			}
		}

		public void Dispose()
		{
			Dispose(disposing: true);
			GC.SuppressFinalize(this);
		}
	}
	internal partial class CsvOutputParameters : DocumentOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// The false path calls DisposeObject(false) directly and the true path goes through
		/// Destroy. Either way, DocumentOutputParameters.Dispose then runs in finally.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class EditableRtfOutputParameters : DocumentOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class TextOutputParameters : DocumentOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class SearchablePdfOutputParameters : DocumentOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class IhqcEnabledOutputParameters : DocumentOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class PdfOutputParameters : IhqcEnabledOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// Disposal walks three levels: PdfOutputParameters, then IhqcEnabledOutputParameters, then
		/// DocumentOutputParameters. Each one runs in the finally block of the level above it.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class XpsOutputParameters : IhqcEnabledOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// Follows the same three-level order as PdfOutputParameters, through
		/// IhqcEnabledOutputParameters down to DocumentOutputParameters.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class LayoutDocumentOutputParameters : DocumentOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class ExcelMLOutputParameters : LayoutDocumentOutputParameters, IDisposable
	{
		/// <summary>
		/// Protected, so only derived types such as XlsxOutputParameters can create an instance.
		/// </summary>
		protected ExcelMLOutputParameters()
		{
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class XlsxOutputParameters : ExcelMLOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// Disposal order is Xlsx, ExcelML, LayoutDocument, then DocumentOutputParameters; a throw
		/// at any level still lets the levels below run.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class HtmlOutputParameters : LayoutDocumentOutputParameters, IDisposable
	{
		/// <summary>
		/// Protected, so only derived types such as WordProcessorOutputParameters can create an
		/// instance.
		/// </summary>
		protected HtmlOutputParameters()
		{
		}

		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class WordProcessorOutputParameters : HtmlOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
	internal partial class DocxOutputParameters : WordProcessorOutputParameters, IDisposable
	{
		private void Destroy()
		{
			DisposeObject(true);
			GC.SuppressFinalize(this);
		}

		private void FinalizeObject()
		{
			DisposeObject(false);
		}

		/// <summary>
		/// The longest chain in this file: Docx, WordProcessor, Html, LayoutDocument, then
		/// DocumentOutputParameters. That is five Dispose(bool) calls, each nested in the finally
		/// block of the one before.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (!disposing)
			{
				try
				{
					DisposeObject(false);
				}
				finally
				{
					base.Dispose(disposing: false);
				}
			}
			else
			{
				try
				{
					Destroy();
				}
				finally
				{
					base.Dispose(disposing: true);
				}
			}
		}
	}
}
