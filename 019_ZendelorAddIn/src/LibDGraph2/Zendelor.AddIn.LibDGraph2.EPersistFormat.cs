/*
 * Persistence formats as flags: the zip bits 256 and 512 can be OR-ed onto pfXML or pfBinary, e.g.
 * pfBinary | pfZipped = 258.
 */
namespace Zendelor.AddIn.LibDGraph2
{
	[global::System.FlagsAttribute()]
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EPersistFormat
	{
		pfUnknown,
		pfXML,
		pfBinary,
		/// <summary>
		/// The aliases below share these values, so ToString on such a value may print either name.
		/// </summary>
		pfZipped = 256,
		pfZippedBuffer = 512,
		// 035's spellings
		EPF_BINARY = pfBinary, ePFCraz = pfBinary, ePFINF = pfXML, ePFUnspecified = pfUnknown,
	}
}
