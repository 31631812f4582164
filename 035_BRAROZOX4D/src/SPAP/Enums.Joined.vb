' Enums that 035's files name but no file declares, joined to the values of the enums they stand beside.
Namespace SPAP

    ''' <summary>The result of a generating constraint check method; Pass leaves the fields as they are.</summary>
    Friend Enum CheckResult
        Pass = Zendelor.AddIn.EGeneratingConstraintReturnValue.DoNothing
    End Enum

    ''' <summary>The SuperDoc levels of a document property (the runtime's property categories).</summary>
    Friend Enum EDocPropertyLevel
        DocPropLevelJob = 3
    End Enum

    Friend Enum eDXBoosterDocPropertyType
        DXBOOSTER_DOCPROPERTY_JOB = EDocPropertyLevel.DocPropLevelJob
    End Enum

    ''' <summary>Field states the verifier sets, on the scale of the region state.</summary>
    Friend Enum EFieldState
        FieldState_Visited = Zendelor.AddIn.DRID.EState.riApprovedByUser
        FieldState_Corrected = Zendelor.AddIn.DRID.EState.riApprovedByUser
    End Enum

    Friend Enum ERegionState
        rgStateUnvalidated = Zendelor.AddIn.DRID.EState.riExtracted
        rgStatePreprocessed = Zendelor.AddIn.DRID.EState.riChecked
    End Enum

    ''' <summary>The result id a verifier commit hands to the job.</summary>
    Friend Enum EVerifyJobReason
        VJR_PostAnalyze = 1
    End Enum

    ''' <summary>The maximum number of rows of a master-data full match; 0 returns all.</summary>
    Friend Enum EFullmatchNotesSpeedup
        Notes_AllFields = 0
    End Enum

    ''' <summary>The layout of the creditor tables (SetDefaultDatabaseMappingMode): 1 is the extension layout.</summary>
    Friend Enum DatabaseType
        DT_EXTENSION = 1
    End Enum

End Namespace

Namespace SPCore

    Friend Enum eDCoreSuperDocLevels
        DCore_SDLEVEL_PAGE = 0
        DCore_SDLEVEL_DOCUMENT = 1
        DCore_SDLEVEL_UNIT = 2
        DCore_SDLEVEL_BATCH = 3
    End Enum

    ''' <summary>How the context engine peeks (its PeekArea precision argument; 2 is the engine's default).</summary>
    Friend Enum EPeekPlace
        ppChildren = 2
    End Enum

End Namespace

Namespace Global.Zendelor.AddIn.DCore

    Public Enum EJobResult
        jrBatchRegistered = 1
    End Enum

    Public Enum ESuperDocState
        tsDone = EDocState.crStateApproved
    End Enum

    Public Enum ELinkActionType
        LinkActionTypeSelectedContext = 2
    End Enum

End Namespace

Namespace Global.Zendelor.AddIn.DContext

    Public Enum EPEEKAREAFLAG
        PA_PEEK_MULTIPLE_REGIONS = 2
    End Enum

End Namespace

Namespace Global.Zendelor.AddIn.DRID

    Public Enum EAnnotationState
        eWork = EState.riExtracted
    End Enum

End Namespace
