/*
 * Core error codes, all negative and hidden from COM. No member is zero, so default(ECoreErrors)
 * has no name.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum ECoreErrors
	{
		/// <summary>
		/// Values rise by one from -2147220224 to -2147220193 for crErrLicenseInvalid, giving 32
		/// consecutive codes.
		/// </summary>
		crErrUnknownError = -2147220224,
		crErrNotImplemented = -2147220223,
		crErrInvParameter = -2147220222,
		crErrInvParameterType = -2147220221,
		crErrInvOperation = -2147220220,
		crErrInvProfile = -2147220219,
		crErrNotAttached = -2147220218,
		crErrNotConnected = -2147220217,
		crErrCatDBInit = -2147220216,
		crErrBottomDoc = -2147220215,
		crErrTopDoc = -2147220214,
		crErrNotLocked = -2147220213,
		crErrInternalError = -2147220212,
		crErrInvalidIndex = -2147220211,
		crErrNotSupportedByConnector = -2147220210,
		crErrNotConfigured = -2147220209,
		crErrClientNotExists = -2147220208,
		crErrConfigMissing = -2147220207,
		crErrNoJobLoaded = -2147220206,
		crErrDocMissing = -2147220205,
		crErrInvalidConfig = -2147220204,
		crErrInvalidVersion = -2147220203,
		crErrInvalidCID = -2147220202,
		crErrCorruptedCID = -2147220201,
		crErrCIDVersionMissing = -2147220200,
		crErrLicenseMissing = -2147220199,
		crErrCatRuntime = -2147220198,
		crErrInvalidLicenseMode = -2147220197,
		crErrMissingLicenseDriver = -2147220196,
		crErrLicenseDriverError = -2147220195,
		crErrLicenseCorrupted = -2147220194,
		crErrLicenseInvalid = -2147220193,
		/// <summary>
		/// Declaration order stops following value order here: crErrLicenseExpired is -2147220160,
		/// while crErrValNoResult below is -2147220192, the next step after crErrLicenseInvalid. A
		/// lookup by number must not rely on declaration order.
		/// </summary>
		crErrLicenseExpired = -2147220160,
		crErrValNoResult = -2147220192,
		/// <summary>
		/// The crErrDh codes form their own run from -2147220176 to -2147220168, and
		/// crErrValidatorInCall follows at -2147220167.
		/// </summary>
		crErrDhDocNotFound = -2147220176,
		crErrDhPageNotFound = -2147220175,
		crErrDhEmptyDoc = -2147220174,
		crErrDhRegionDefNotFound = -2147220173,
		crErrDhColumnsNotFound = -2147220172,
		crErrDhEmptyColumnName = -2147220171,
		crErrDhSheetNotExists = -2147220170,
		crErrDhNoCID = -2147220169,
		crErrDhEmptySuperDoc = -2147220168,
		crErrValidatorInCall = -2147220167,
	}
}
