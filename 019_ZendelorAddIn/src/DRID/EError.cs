using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum EError
	{
		/// <summary>
		/// Zero means no error; other values name the failed field check.
		/// </summary>
		riNoError = 0,
		riExtractionError = 1,
		riContainsReject = 2,
		riIsEmpty = 3,
		riBuiltinRuleFailed = 4,
		riFormatFailed = 5,
		riDBLookupFailed = 6,
		riCatFailed = 7,
		riScriptFailed = 8,
		riConstraintFailed = 9,
		riUserMustApprove = 10,
		riDBRuntimeError = 11,
		riCatRuntimeError = 12,
		riScriptRuntimeError = 13,
		/// <summary>
		/// Set on a parent when child results are faulty rather than the parent itself.
		/// </summary>
		riDescendantsFaulty = 14,
		/// <summary>
		/// Highest value; a result with required regions absent.
		/// </summary>
		riMissingRegions = 15,
	}
}
