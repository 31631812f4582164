/*
 * Region error codes from riNoError 0 up to riMissingRegions 15. Aliases follow, mapped only onto
 * riNoError, riExtractionError, riScriptFailed and riConstraintFailed.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum EError
	{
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
		riDescendantsFaulty = 14,
		riMissingRegions = 15,
		// 035's spellings
		eeNone = riNoError,
        /// <summary>
        /// All of these equal 0, so each compares equal to riNoError. default(EError) is 0 as well.
        /// </summary>
        EErrorNone = riNoError, EError_None = riNoError, ERROR_NONE = riNoError, NO_ERROR = riNoError, NoError = riNoError, None = riNoError, _None = riNoError, core_ok = riNoError, eE_None = riNoError, eNoError = riNoError, rErrNone = riNoError, ER_READ = riNoError,
        /// <summary>
        /// Each of these is 9, so a check against EmptyValue also matches MissingValue, UnknownID
        /// and riConstraintFailed.
        /// </summary>
        EmptyValue = riConstraintFailed, MissingValue = riConstraintFailed, MandatoryFieldNotChecked = riConstraintFailed, TDoc = riConstraintFailed,
        EError_MultipleResults = riConstraintFailed, UnknownID = riConstraintFailed,
        /// <summary>
        /// These three equal riScriptFailed, 8, while the aliases on the line below return to 9.
        /// </summary>
        WrongValue = riScriptFailed, EErrorSpecial = riScriptFailed, eePostProcessingError = riScriptFailed,
        constraint_failed = riConstraintFailed, eeConstraintError = riConstraintFailed,
        eeOCRError = riExtractionError, eePreProcessingError = riExtractionError, erfValueIsWrongSyntax = riConstraintFailed,
	}
}
