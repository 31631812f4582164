// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): its enums, members as the callers spell them.
namespace Zendelor.DCore.Interop
{
	public enum EConnectorFeatures
	{
		crcfFullTreeOnly = 1,
		crcfSingleDocInstanceOnly = 2,
		crcfMultiCID = 4,
		crcfMultiClient = 8,
		crcfAuditChannel = 16,
		crcfCounters = 32,
		crcfUserSpaces = 64,
		crcfXCfgFileGroups = 128,
		crcfSdSerialization = 256,
		crcfProfileParams = 512,
		crcfStatistics = 1024,
		// spellings of other callers
		eMultiClientProfile = crcfMultiClient, eSingleClientProfile = crcfMultiClient, eSupportQueueApi = 4096,
	}
	public enum ECoreErrors
	{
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
		crErrLicenseExpired = -2147220160,
		crErrValNoResult = -2147220192,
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
	public enum ECoreEvents
	{
		creOnCIDRequest = 1,
		creOnCIDArrived = 2,
		creOnScriptErrorEx = 4,
		creOnCompCfgChanged = 8,
		creOnClientSwitch = 16,
		creOnLogMessage = 32,
		// spellings of other callers
		ceCfgChanged = creOnCompCfgChanged,
	}
    public enum ECoreFeature
    {
        crFeatureConnectorFS = 1,

        crFeatureConnectorWOM = 2,

        crFeatureUserTables = 3,

        crFeatureLicensing22 = 4,

        crFeatureDecimalField = 5,

        crFeatureDocPropertySize = 6,

        crFeatureXConfig = 7,

        crFeatureVstaAddins = 8,

        crFeatureFieldWeights = 9,

        crFeatureIsInOfflineMode = 10,

        crFeatureDocSerializing = 11,

        crFeatureStatistics = 12,

        crFeaturePrivateQueues = 13,
		// spellings of other callers
		ConnectorFs = crFeatureConnectorFS, cftDecimal = crFeatureDecimalField, eCore_StatCount = crFeatureStatistics, DocModel = 14, ecoreFeature_DOCMODEL_V7 = 14, cfConfigurationAccess = 15, cfCurrentDbPath = 16, coreFeatureProductionDB = 17, crFeatureECM = 18, eCF_MultiPageDrillDown = 19, eSupportsCore340 = 20,
	}
	public enum EDataEventType
	{
		crEventRegion = 0,
		crEventValidationConstraint = 1,
		crEventGeneratingConstraint = 2,
		crEventDocumentResult = 3,
		crEventSuperDoc = 4,
		crEventPageResult = 5,
		// spellings of other callers
		EventTypeDocument = crEventDocumentResult, EventTypeScript = 6,
	}
	public enum EDocKind
	{
		crKindRegular = 0,
		crKindAttachment = 1,
		// spellings of other callers
		DOCUMENT = crKindRegular, DOC_Local = crKindRegular, EDK_PAGE = crKindRegular, edkDocument = crKindRegular, EDK_ATTACHMENT = crKindAttachment, EDocKind_AttachedDoc = crKindAttachment, ddkAttached = crKindAttachment, dkAttachment = crKindAttachment, edkAttachment = crKindAttachment, EDK_SUPERDOC = 2,
	}
	public enum EDocState
	{
		crStateNone = 0,
		crStateScanned = 1,
		crStateExtracted = 2,
		crStateValidated = 3,
		crStateApprovedByUser = 4,
		crStateApproved = 5,
		crStateDeleted = 6,
		// spellings of other callers
		edsNeutral = crStateNone, EDOCSTATE_NEW = crStateNone, EDOCSTATE_IDENTIFIED = crStateScanned, EDOCSTATE_RECOGNIZED = crStateExtracted, EDOCSTATE_DATAVALIDATED = crStateValidated, DOC_Edit = crStateValidated, edsVerify = crStateValidated, EDOCSTATE_VERIFIED = crStateApprovedByUser, edsVerified = crStateApprovedByUser, EDOCSTATE_EXPORTED = crStateApproved, EDS_COMMITED = crStateApproved, EDocState_Committed = crStateApproved, DOCSTATE_CLOSED = crStateApproved, EDocState_Deleted = crStateDeleted, dssDeletedPage = crStateDeleted, EDOCSTATE_HARVESTED = 7, edsSuspended = 8, edsIgnore = 9, e_DocState_Ignore = 9, EDocState_locked = 10, EDocState_partiallylocked = 11, EDS_RemovedInAnalysis = 12,
	}
	public enum EErrorState
	{
		crNoError = 0,
		crExtractionError = 1,
		crFSideClassError = 2,
		crRSideClassError = 3,
		crClassError = 4,
		crScriptFailed = 5,
		crScriptRuntimeError = 6,
		crConfigError = 7,
		crSupervisor = 8,
		crResultValidationFailed = 9,
		crAttachmentError = 10,
		crUserMustApprove = 11,
		crRescan = 12,
		crCut = 13,
		// spellings of other callers
		esNone = crNoError, EERROR_FAILED = crScriptFailed, EERROR_VALIDATION = crResultValidationFailed, eesHasReject = 14,
	}
    public enum EFilterOperator
    {

        Equal = 1,


        Unequal = 2,


        Greater = 3,


        Less = 4,


        GreaterOrEqual = 5,


        LessOrEqual = 6,
    }
	public enum EFormatFieldFlag
	{
		crffDateAmerican = 1,
		// spellings of other callers
		cEFORMATFIELDFLAG_NONE = 0, efffNoFlag = 0, crFlagUSDate = crffDateAmerican, EFFlgValForSave = 2, ffFormatField = 4,
	}
	public enum EImageTag
	{
		crScanImage = 0,
		crProcessedImage = 1,
		crColorImage = 2,
		crExtImage = 3,
		// spellings of other callers
		vScanImage = crScanImage, vProcessedImage = crProcessedImage, vColorImage = crColorImage, TagSCBImageObject = crExtImage, TagEmbeddedJPEG = 4,
	}
	public enum EJobCompletionReason
	{
		crcrNormal = 0,
		crcrConfigurationError = 1,
	}
	public enum ELogMsgCategory
	{
		crMsgAlways = 1,
		crMsgFatal = 2,
		crMsgError = 4,
		crMsgWarning = 8,
		crMsgWorkflow = 32,
		crMsgMonitoring = 64,
		crMsgLicensing = 128,
		crMsgVersion = 256,
		crMsgDebug = 1024,
		// spellings of other callers
		INFORMATION = crMsgAlways, LOGCAT_INFO = crMsgAlways, Normal = crMsgAlways, logCatDefault = crMsgAlways, Error = crMsgError, _eLogMsgCategoryError = crMsgError, eLogCategory__Error = crMsgError, eMsgCat_Error = crMsgError, ecoError = crMsgError, lmcError = crMsgError, Warning = crMsgWarning, LOGCAT_REJECTION = crMsgWarning, eLogCategory__Warning = crMsgWarning, eMsgCat_Warning = crMsgWarning, lmcWarning = crMsgWarning, WorkflowTransaction = crMsgWorkflow, LogExecStart = crMsgWorkflow, eMsgCat_ProcessFlow = crMsgWorkflow, AssemblyVersion = crMsgVersion, DEBUG = crMsgDebug, Debug = crMsgDebug, LOG_CATEGORY_DEBUG = crMsgDebug, Verbose = crMsgDebug, _eLogMsgCategoryDebug = crMsgDebug, eLogCategory__SystemDebug = crMsgDebug, lmcDebug = crMsgDebug,
	}
	public enum ELogMsgSource
	{
		crMsgSrcController = 1,
		crMsgSrcComponent = 2,
		crMsgSrcConnector = 4,
		crMsgSrcValidator = 8,
		crMsgSrcScriptManager = 16,
		crMsgSrcScript = 32,
		crMsgSrcExtender = 64,
		crMsgSrcDocHandler = 128,
		crMsgSrcSuperDoc = 256,
		// spellings of other callers
		LOGSOURCE_DCORE = crMsgSrcController, Client = crMsgSrcComponent, Import = crMsgSrcComponent, MS_COMPONENT = crMsgSrcComponent, crMessage = crMsgSrcComponent, elmsDVSTAAddInManager = crMsgSrcComponent, lmsComponent = crMsgSrcComponent, logSrcAddIn = crMsgSrcComponent, Execution = crMsgSrcScript, _eLogMsgSourceModule = crMsgSrcScript, eMsgSource_Lib = crMsgSrcScript, LOGSRC_EXTENDER = crMsgSrcExtender,
	}
	public enum EMatchResult
	{
		crMatch = 0,
		crNewer = 1,
		crOlder = 2,
		crNotDefined = 3,
	}
	public enum EScriptContext
	{
		crscDataScriptEngine = 0,
		crscCompScriptEngine = 1,
		crscDataScriptLoading = 2,
		crscCompScriptLoading = 3,
		crscDataScriptEvent = 4,
		crscCompScriptEvent = 5,
	}
    public enum ESortOperator
    {
        Acending = 1,


        Descending = 2,
    }
	public enum EStatisticEntity
	{
		crStatisticsEntityBox = 0,
		crStatisticsEntityBatch = 1,
		crStatisticsEntityUnit = 2,
		crStatisticsEntityDocument = 3,
		crStatisticsEntityField = 4,
	}
	public enum EStatisticsDocState
	{
		crStatisticsStateNone = 0,
		crStatisticsStateScanned = 1,
		crStatisticsStateExtracted = 2,
		crStatisticsStateValidated = 3,
		crStatisticsStateApprovedByUser = 4,
		crStatisticsStateApproved = 5,
		crStatisticsStateMarkedForDeletion = 6,
		crStatisticsStateSupervisor = 7,
		crStatisticsStateExported = 8,
		crStatisticsStateCutted = 9,
		crStatisticsStateClientSwitch = 10,
		crStatisticsStateMarkedForRescan = 11,
		crStatisticsStateDeleted = 12,
		// spellings of other callers
		New = crStatisticsStateNone, Recognized = crStatisticsStateExtracted, DataValidated = crStatisticsStateValidated, Verified = crStatisticsStateApprovedByUser, Failed = crStatisticsStateSupervisor, Exported = crStatisticsStateExported, Harvested = 13, Identified = 14, ValidationFailed = 15,
	}
	public enum ESwitchClientOptions
	{
		crNone = 0,
		crForceReload = 1,
	}
	/// <summary>Levels of a SuperDoc (SuperDoc.Level): a sheet holds the front and rear page, a document the sheets.</summary>
	public enum ESuperDocLevel
	{
		eSuperDocLevel_Sheet = 0,
		eSuperDocLevel_Document = 1,
	}
	/// <summary>Document levels by index, as Config's document-level queries take them: with four levels the batch is the top one.</summary>
	public enum EDocLevel
	{
		crSheet = 0,
		crDocument = 1,
		crProject = 2,
		crBatch = 3,
	}
}
