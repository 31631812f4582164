// Stand-in for the capture engine's recognition-result interop (Zendelor.DRID.Interop): its enums.
// Each spelling the callers use is joined to one value by meaning; spellings with no counterpart have values of their own.
namespace Zendelor.DRID.Interop
{
    public enum ERegionType
    {
        riDocument = 0, ERT_RID = 0, rtRID = 0, rrtRID = 0, rtDocument = 0,
        riPage = 1,
        riField = 2, ERT_Field = 2, ERegionType__Field = 2, REGION_FIELD = 2, eField = 2, ertField = 2, evrtField = 2, rrtField = 2, rtField = 2, sgRegionField = 2,
        riBlock = 3,
        riTable = 4, ERT_Table = 4, eTable = 4, ertTable = 4, evrtTable = 4, rtTable = 4,
        rrtRow = 5, rrtFile = 6, ertFixed = 7, RTNumeric = 8, ERT_FreeText = 9,
        ERT_AmountRegion = 10, ciAmount = 10, ERT_DateRegion = 11, ciDate = 11, ERT_QuantityRegion = 12, ciQuantity = 12,
        ciPercentRate = 13, ciLine = 14, ERT_TextRegion = 15, IntegerLineItem = 16, Price = 17, DateLineItemRect = 18, RectLineItemRect = 19
    }

    public enum ESheetSide
    {
        riFrontSide = 0, ES_Front = 0, ESheetSide_front = 0, Front = 0, SHEETSIDE_FRONT = 0, SheetSide_Front = 0, eFront = 0, ssFront = 0, ssSheetFront = 0, vFrontSide = 0, SsLeft = 0, sdLeft = 0,
        riBackSide = 1, ESS_RIGHT = 1,
        SS_Both = 2
    }

    public enum EState
    {
        riNone = 0, evsUntested = 0, STATE_INVALIDATED = 0, Invalid = 0,
        riExtracted = 1, STATE_ACQUIRED_PENDING = 1,
        riValidated = 2, evsTested = 2,
        riChecked = 3,
        riApprovedByUser = 4, ES_Verified = 4, Interactive = 4,
        riApproved = 5,
        STATE_INCOMPLETE = 6, evsDisputed = 7, ValuationStatePrinted = 8, ValuationStateTrained = 9
    }

    public enum EError
    {
        riNoError = 0, evsNoError = 0, ERROR_OK = 0, EE_NoError = 0,
        riExtractionError = 1, evsExtractionError = 1,
        riContainsReject = 2, evsContainsReject = 2,
        riIsEmpty = 3, evsIsEmpty = 3,
        riBuiltinRuleFailed = 4, evsBuiltInFailed = 4,
        riFormatFailed = 5, evsFormatFailed = 5,
        riDBLookupFailed = 6, evsDBLookupFailed = 6,
        riCatFailed = 7, evsCatFailed = 7,
        riScriptFailed = 8, evsScriptFailed = 8,
        riConstraintFailed = 9, evsConstraintFailed = 9,
        riUserMustApprove = 10, evsUserMustApprove = 10,
        riDBRuntimeError = 11,
        riCatRuntimeError = 12, evsCatRuntimeError = 12,
        riScriptRuntimeError = 13, evsScriptRuntimeError = 13,
        riDescendantsFaulty = 14, evsDescendantsFaulty = 14,
        riMissingRegions = 15, evsMissingRegions = 15,
        ERROR_INVALID_RESULT = 16, ERROR_LOST_CONNECTION = 17, EE_Fingerprint = 18
    }

    public enum EResultType { riPageResult = 0, riDocumentResult = 1, RESULT_DOCUMENT = 1 }

    /// <summary>Overall state of a result, ordered from unchecked to approved.</summary>
    public enum ERIDState { RIDState_none = 0, RIDState_computeddoubt = 1, RIDState_approved = 2 }
}
