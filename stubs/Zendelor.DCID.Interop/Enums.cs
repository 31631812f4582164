// Stand-in for the enums of the capture engine's DCID COM interop assembly (member names and values as the project's own wrapper copies state them).
using System;

namespace Zendelor.DCID.Interop
{
    public enum EAnchor
    {
        ciTopLeft = 0,
        ciTopRight = 1,
        ciBottomLeft = 2,
        ciBottomRight = 3,
    }

    public enum ECATFunctionType
    {
        ciFieldValidation = 0,
        ciConstraintValidation = 1,
        ciDatabaseField = 2,
        ciDatabaseConstraint = 3,
        ciSemantic = 4,
        ciAnalyze = 5,
        // spellings the callers use
        ECFT_MATCH = ciDatabaseField,
    }

    public enum ECATParameterType
    {
        ciValue = 0,
        ciFieldObject = 1,
        ciFieldObjectArray = 2,
        ciFieldName = 3,
        ciFieldNameList = 4,
        ciFieldValue = 5,
        ciFieldValueArray = 6,
        ciMatchparName = 7,
        ciMatchparNameArray = 8,
    }

    public enum ECIDErrors
    {
        ciErrParsingError = -2147220992,
        ciErrInternalError = -2147220991,
        ciErrItemExists = -2147220990,
        ciErrItemNotFound = -2147220989,
        ciErrItemReferenced = -2147220988,
        ciErrParseTagMismatch = -2147220987,
        ciErrEmptyName = -2147220986,
        ciErrParseMultipleRoots = -2147220985,
        ciErrNotAssigned = -2147220984,
        ciErrTagNotFound = -2147220983,
        ciErrZombie = -2147220982,
        ciErrParseSingle = -2147220981,
        ciErrParseInvalidNodeType = -2147220980,
        ciErrParseNoNode = -2147220979,
        ciErrParseNoAttribute = -2147220978,
        ciErrNotZombie = -2147220977,
        ciErrInvalidMatchType = -2147220976,
        ciErrInvalidFeatureType = -2147220975,
        ciErrInvalidDecisionType = -2147220974,
        ciErrAssertionFail = -2147220973,
        ciErrCycleReference = -2147220972,
        ciErrUnknownRegionTemplate = -2147220971,
        ciErrUnknownRegionTemplateLink = -2147220970,
        ciErrInvalidRelation = -2147220969,
        ciErrUnknownDocTemplate = -2147220968,
        ciErrUnknownPageType = -2147220967,
        ciErrCollectionReadOnly = -2147220966,
        ciErrUnknownPage = -2147220965,
        ciErrUnknownRegionType = -2147220964,
        ciErrInvalidPageType = -2147220963,
        ciErrPageReferenced = -2147220962,
        ciErrPageDocTemplateMismatch = -2147220961,
        ciErrInvalidVariantType = -2147220960,
        ciErrGraphNoCID = -2147220959,
        ciErrInvalidTemplate = -2147220958,
        ciErrNoError = 0,
    }

    public enum ECIDObjectType
    {
        ciObjRegionTemplate = 0,
        ciObjRegionDefinition = 1,
        ciObjDocumentTemplate = 2,
        ciObjDocumentDefinition = 3,
        ciObjValidationConstraint = 4,
        ciObjGeneratingConstraint = 5,
        ciObjSuperDoc = 6,
        ciObjPageDefinition = 7,
    }

    public enum ECIDScriptEncryptionMode
    {
        ciSEModeSimple = 1,
    }

    public enum EClassificationStrategy
    {
        ciDefault = 0,
        ciPageTypeSet = 1,
    }

    public enum EConstraintType
    {
        ciValidationConstraint = 0,
        ciGeneratingConstraint = 1,
        // spellings the callers use
        ValidatingConstraint = ciValidationConstraint, GeneratingConstraint = ciGeneratingConstraint,
    }

    public enum EDecisionType
    {
        ciDecisionNone = 0,
        ciDecisionCombination = 1,
        ciDecisionLayout = 2,
        ciDecisionCommonKey = 3,
        ciDecisionAnchorPoints = 4,
        ciDecisionCustom = 5,
    }

    public enum EDesignerPlugInType
    {
        ciPIRegion = 0,
        ciPIDocument = 1,
        ciPICustomRegion = 2,
        ciPIOCR = 3,
        ciPIEnhancement = 4,
        ciPIDecision = 5,
    }

    public enum EFeatureMatchType
    {
        ciMatchImageSize = 0,
        ciMatchTextKey = 1,
        ciMatchTextLine = 2,
        ciMatchObjectShape = 3,
        ciMatchGreyTone = 4,
    }

    public enum EFeatureType
    {
        ciFeaturesNone = 0,
        ciFeaturesCombination = 1,
        ciFeaturesLayout = 2,
        ciFeaturesCommonKey = 3,
        ciFeaturesAnchorPoints = 4,
        ciFeaturesDecisionCustom = 5,
    }

    public enum EHorizontalAlignment
    {
        ciLeft = 0,
        ciRight = 1,
        ciLeftOrRight = 2,
        ciLeftAndRight = 3,
    }

    public enum EImageRotationDetecting
    {
        ciLines = 0,
        ciAnchors = 1,
        ciNone = 2,
    }

    public enum ELineAlignment
    {
        ciIgnoreLineAlignment = 0,
        ciLeftLineAlignment = 1,
        ciRightLineAlignment = 2,
        ciLeftOrRightLineAlignment = 3,
        ciCenteredLineAlignment = 4,
    }

    public enum EMatchParameterType
    {
        mpTable = 0,
        mpColumn = 1,
    }

    public enum EPageAffinityMode
    {
        ciBestRegion = 0,
        ciFirstRegion = 1,
        ciLastRegion = 2,
    }

    public enum EPositioning
    {
        ciFix = 0,
        ciLineAdjust = 1,
    }

    public enum ERegionKind
    {
        ciOptional = 0,
        ciUnlimited = 1,
        ciLimited = 2,
        ciHelpRegion = 3,
        // spellings the callers use
        RKData = ciOptional, HelpRegion = ciHelpRegion,
    }

    public enum ERegionType
    {
        ciPage = 0,
        ciWord = 1,
        ciLine = 2,
        ciBlock = 3,
        ciTableRow = 4,
        ciTable = 5,
        ciSuperTable = 6,
        ciAmount = 7,
        ciDate = 8,
        ciMark = 9,
        ciCustomRegion = 10,
        ciDecimal = 11,
        ciCheckBoxGroup = 12,
        // spellings the callers use
        COREGION_DATE = ciDate, ERT_Date = ciDate, ERegTypeDate = ciDate, VREG_Y_FIELD_DATE = ciDate, cEREGIONTYPE_DATE = ciDate, eDate = ciDate, evrtDate = ciDate, rtDate = ciDate, sgRegionDate = ciDate, vDateField = ciDate,
        RR_TIME = ciDate,
        ERT_Amount = ciAmount, VREG_Y_FIELD_AMOUNT = ciAmount, evrtAmount = ciAmount, rtAmount = ciAmount, vAmountField = ciAmount, RR_CURRENCY = ciAmount,
        ERT_QUAN = ciDecimal, ERegTypeNumber = ciDecimal, RR_NUMERIC = ciDecimal, evrtNumber = ciDecimal, rtFloat = ciDecimal, sgRegionDecimal = ciDecimal,
        ERT_FreeText = ciWord, ERegTypeText = ciWord, TextField = ciWord, EditField = ciWord, rtField = ciWord, sgRegionFreeText = ciWord,
        MultilineEditField = ciBlock,
        ERT_Page = ciPage,
        RR_TABLE = ciTable, evrtTable = ciTable,
        CheckBoxField = ciCheckBoxGroup,
        sgRegionNumber = 13, // a number field, which the search-field engine formats without a template's precision
        ERegTypeTime = 14, ERegTypeTimepoint = 15, ERegTypeInteger = 16, ERT_Sheet = 17, // region types of their own where 050 tells them apart from date, number and page
        ciQuantity = 18, ciPercentRate = 19, // quantity and percent-rate columns of line-item tables (050)
        ERT_AmountRegion = ciAmount, ERT_QuantityRegion = ciQuantity, ERT_DateRegion = ciDate, ERT_TextRegion = ciWord, RTNumeric = ciDecimal, Price = ciAmount,
        IntegerLineItem = ERegTypeInteger, DateLineItemRect = ciDate, RectLineItemRect = ciCustomRegion,
    }

    public enum EStringFormat
    {
        ciFormatDate = 0,
        ciFormatInteger = 1,
        ciFormatAmount = 2,
        ciFormatFloat = 3,
        ciFormatNumber = 4,
        ciFormatVouchertype = 5,
        ciFormatPhone = 6,
        ciFormatZipcode = 7,
        ciFormatCustom = 8,
        ciFormatMiscellaneous = 9,
    }

    public enum EVerifyDateFieldFormat
    {
        ciDFF_Default = 0,
        ciDFF_DD_MM_YYYY = 1,
        ciDFF_DD_MM_YY = 2,
        ciDFF_MM_DD_YYYY = 3,
        ciDFF_MM_DD_YY = 4,
        ciDFF_YYYY_MM_DD = 5,
        // spellings the callers use
        vDateAutomatic = ciDFF_Default, VERIFY_INTERPRET_AS_FORMAT_0 = ciDFF_Default, vDateDDMMYYYY = ciDFF_DD_MM_YYYY, vDateDDMMYY = ciDFF_DD_MM_YY, vDateMMDDYYYY = ciDFF_MM_DD_YYYY, vDateMMDDYY = ciDFF_MM_DD_YY, vDateYYYYMMDD = ciDFF_YYYY_MM_DD,
    }

    public enum EVerifyFieldAlignment
    {
        ciFieldAlignDefault = 0,
        ciFieldAlignLeft = 1,
        ciFieldAlignRight = 2,
    }

    public enum EVerifyImageMode
    {
        ciImageDefault = 0,
        ciImageStatic = 1,
    }

    public enum EVerifySplitterMode
    {
        ciSplitterDefault = 0,
        ciSplitterHorizontal = 1,
        ciSplitterVertical = 2,
    }

    public enum EVerticalAlignment
    {
        ciTop = 0,
        ciBottom = 1,
        ciNoVA = 2,
    }

}
