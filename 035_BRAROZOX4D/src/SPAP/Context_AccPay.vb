' Acts as the single entry object through which the host drives an accounts-payable extraction
' add-in: lifecycle, approve, constraint, validate, verify and menu callbacks arrive here and are
' forwarded to dedicated handler objects. Most public wrappers pass any exception to
' CatchException and rethrow it unchanged. GetInstance constructs the one instance and calls
' Connect, which sets the license flags and then calls Reset; Reset rebuilds the engine, the
' mappings, the handlers and the module-level globals that the handlers share. On the first
' OnJobEnter the configuration is read. Job commit and cancel detach every event subscriber again.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.LibDGraph2
Imports Zendelor.AddIn.Verify
Imports Zendelor.AddIn.DCID
Imports System.Runtime.InteropServices

Namespace SPAP

''' <summary>
''' One instance per process: the private constructor registers itself in the shared field and
''' refuses a second construction while that field is set. CLS compliance lets other .NET languages
''' consume the public surface.
''' </summary>
<System.CLSCompliant(True)> Public Class Context_AccPay
    Implements IDisposable
    ''' <summary>
    ''' The six handler fields below receive every forwarded callback. Reset creates them anew, so
    ''' any state they hold lasts only until the next Reset.
    ''' </summary>
    Private _fastMatcher As SPAPFastMatcher
    Private _regionHandler As RegionHandler
    Private _documentHandler As DocumentHandler
    Private _superDocHandler As SuperDocHandler
    Private _constraintHandler As ConstraintHandler
    Private _verifyHandler As VerifyHandler
    ''' <summary>
    ''' Friend members such as this one are read directly by other types in the assembly, mostly
    ''' through Globals.SPAP, which Reset points at this instance.
    ''' </summary>
    Friend PageHandler As PageHandler
    ''' <summary>
    ''' Connect creates an empty SPAPConfig. On the first OnJobEnter it is replaced by the object
    ''' SPAPConfigReader builds, so a value written into the earlier object does not carry over.
    ''' </summary>
    Friend Config As SPAPConfig
    ''' <summary>
    ''' Reset replaces this per-document state object each time it runs.
    ''' </summary>
    Friend CurrentDocState As CDocumentState
    ''' <summary>
    ''' Reset sets this to Nothing, and nothing in this class assigns it otherwise.
    ''' </summary>
    Friend TableFinder As Zendelor.AddIn.DContext.TableFinder
    Friend VisitedRegions As CVisitedRegions
    Friend FingerprintMapping As CFingerprintMapping

    ''' <summary>
    ''' Guards Dispose so that a second call does nothing.
    ''' </summary>
    Private disposed As Boolean
    ''' <summary>
    ''' Only Connect sets this, from the license parameter. CheckForValidLicenseAccPay throws while
    ''' it is False.
    ''' </summary>
    Private validLicenseAccPay As Boolean
    ''' <summary>
    ''' True when the line-item license parameter is absent, or when it is present with the value
    ''' "1".
    ''' </summary>
    Friend ValidLicenseLineItems As Boolean
    ''' <summary>
    ''' False after every Reset and True after the first OnJobEnter has loaded the configuration. It
    ''' decides whether a job enter reads the full configuration or only the batch configuration.
    ''' </summary>
    Private _initialized As Boolean
    ''' <summary>
    ''' Keeps the last value written through DebugMask. The same value is also pushed to the context
    ''' engine.
    ''' </summary>
    Private m_Debug As Integer
    ''' <summary>
    ''' Connect sets this from the host's Decimal feature before it calls Reset, because Reset uses
    ''' it to choose PosPriceOutputMode. Reversing that order would use a stale flag.
    ''' </summary>
    Private m_DecimalActive As Boolean
    ''' <summary>
    ''' Reset sets this to "RMB"; the write-only DocumentTypeDefaultValue property can change it
    ''' afterwards.
    ''' </summary>
    Private _documentTypeDefaultValue As String
    ''' <summary>
    ''' Reset clears both formatter delegates to Nothing; only the write-only properties below
    ''' assign them.
    ''' </summary>
    Private _orderNumberFormatEvent As ValueFormatEventHandler
    Private _invoiceNumberFormatEvent As ValueFormatEventHandler

    ''' <summary>
    ''' Holds the process-wide instance. The constructor sets it, and Dispose(True) clears it so
    ''' that GetInstance can build a new instance.
    ''' </summary>
    Private Shared m_SharedContext_Acc_Pay As Context_AccPay = Nothing


    ''' <summary>
    ''' Public IDisposable entry point. Calling SuppressFinalize after the managed cleanup follows
    ''' the standard dispose pattern.
    ''' </summary>
    <ComVisible(False)> Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The only managed cleanup is dropping the shared singleton reference. The disposed flag makes
    ''' repeated calls harmless.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then

                ' Once this is cleared, the constructor's one-instance check passes again and the
                ' next GetInstance call creates and connects a fresh object.
                m_SharedContext_Acc_Pay = Nothing

            End If
            disposed = True
        End If
    End Sub

    ''' <summary>
    ''' Subscribers to these three events are notified only through the matching Fire functions
    ''' below, and they are all removed at job commit and job cancel.
    ''' </summary>
    Public Event Verify_ReFormatRegionEvent As Verify_ReFormatRegionEventHandler
    Public Event Project_CustomCreditorSearchEvent As Project_CustomCreditorSearchEventHandler
    Public Event CustomOnCompleteAfterExtractionEvent As CustomOnCompleteAfterExtractionEventHandler

    ''' <summary>
    ''' Custom event that does not store handlers itself: add and remove go straight to gSPCore's
    ''' event of the same name. When gSPCore is still Nothing (before Reset), a subscription is
    ''' silently dropped, so subscribe only after Connect.
    ''' </summary>
    Public Custom Event Project_CustomDebitorSearchEvent As SPCore.Project_CustomDebitorSearchEventHandler
        AddHandler(ByVal value As SPCore.Project_CustomDebitorSearchEventHandler)
            ' The null check keeps subscribing from throwing before Reset has created gSPCore.
            If gSPCore IsNot Nothing Then
                AddHandler gSPCore.Project_CustomDebitorSearchEvent, value
            End If
        End AddHandler
        RemoveHandler(ByVal value As SPCore.Project_CustomDebitorSearchEventHandler)
            If gSPCore IsNot Nothing Then
                RemoveHandler gSPCore.Project_CustomDebitorSearchEvent, value
            End If
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As SPCore.Project_CustomSearchArgs)
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Verify_ReFormatRegionEventEvent is the hidden delegate field VB generates for the event. The
    ''' return value tells the caller whether any subscriber was attached: with none, nothing is
    ''' raised and False comes back. The sender passed to subscribers is Nothing.
    ''' </summary>
    Friend Function FireVerify_ReFormatRegionEvent(ByVal field As Zendelor.AddIn.DRID.Field, ByVal Regiontype As DCID.ERegionType) As Boolean
        If Not IsNothing(Verify_ReFormatRegionEventEvent) Then
            Dim args As Verify_ReformatRegionArgs = New Verify_ReformatRegionArgs(field, Regiontype)
            RaiseEvent Verify_ReFormatRegionEvent(Nothing, args)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern as above: builds Project_CustomSearchArgs from the super document, the result
    ''' and the search name, raises the event only if someone listens, and reports True in that
    ''' case.
    ''' </summary>
    Friend Function FireProject_CustomCreditorSearchEvent(ByVal superdoc As SuperDoc, ByVal Result As RID, ByVal searchname As String) As Boolean
        If Not IsNothing(Project_CustomCreditorSearchEventEvent) Then
            Dim args As Project_CustomSearchArgs = New Project_CustomSearchArgs(superdoc, Result, searchname)
            RaiseEvent Project_CustomCreditorSearchEvent(Nothing, args)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Raises the after-extraction event with the super document and result. It returns False
    ''' without creating the args object when no subscriber is attached.
    ''' </summary>
    Friend Function FireCustomOnCompleteAfterExtractionEvent(ByVal superdoc As SuperDoc, ByVal Result As RID) As Boolean
        If Not IsNothing(CustomOnCompleteAfterExtractionEventEvent) Then
            Dim args As CustomOnCompleteAfterExtractionArgs = New CustomOnCompleteAfterExtractionArgs(superdoc, Result)
            RaiseEvent CustomOnCompleteAfterExtractionEvent(Nothing, args)
            Return True
        End If
        Return False
    End Function


    'Public functions and properties


    Public ReadOnly Property Version() As String

        Get
            ' csVersion is composed in the constructor from the assembly's file version.
            Return csVersion
        End Get
    End Property

    Public ReadOnly Property Features() As Integer
        Get
            Dim f As Integer = 0
            Return f
        End Get
    End Property

    ''' <summary>
    ''' Writes through to gContextEngine, which Reset assigns, so setting this before the engine
    ''' exists would fail on the second line.
    ''' </summary>
    Public WriteOnly Property DebugMask() As Integer
        Set(ByVal Value As Integer)
            m_Debug = Value
            gContextEngine.DebugMask = Value
        End Set
    End Property


    ''' <summary>
    ''' The public setter lets a host force the next OnJobEnter to read the full configuration
    ''' again, by setting this back to False.
    ''' </summary>
    Public Property Initialized() As Boolean
        Get
            Return _initialized
        End Get
        Set(ByVal Value As Boolean)
            _initialized = Value
        End Set
    End Property


    ''' <summary>
    ''' Exposes the global engine that Reset obtained from the object factory and configured.
    ''' </summary>
    Public ReadOnly Property Context() As Zendelor.AddIn.DContext.Context
        Get
            Return gContextEngine
        End Get
    End Property


    ''' <summary>
    ''' gDBooster exists only after Reset, so before that this returns Nothing rather than throwing.
    ''' XValuta below follows the same rule.
    ''' </summary>
    Public ReadOnly Property XBooster() As CBoost
        Get
            If Not IsNothing(gDBooster) Then
                Return gDBooster.XBooster
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public ReadOnly Property XValuta() As CValuta
        Get
            If Not IsNothing(gDBooster) Then
                Return gDBooster.XValuta
            Else
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' These accessors return module-level globals that Reset replaces, so a caller holding an
    ''' older reference keeps the pre-Reset object.
    ''' </summary>
    Public ReadOnly Property DatabaseNames() As CDatabaseMapping_AccPay
        Get
            Return gDatabaseMapping
        End Get
    End Property


    Public ReadOnly Property FieldMapping() As CFieldMapping_AccPay
        Get
            Return gFieldMapping
        End Get
    End Property


    Friend ReadOnly Property RegionMessages() As CRegionMessages
        Get
            Return gRegionMessages
        End Get
    End Property


    ''' <summary>
    ''' Overrides the "RMB" default that Reset writes into the backing field.
    ''' </summary>
    Friend WriteOnly Property DocumentTypeDefaultValue() As String
        Set(ByVal Value As String)
            _documentTypeDefaultValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores a formatter delegate. Reset clears it again, so assign it after Connect.
    ''' </summary>
    Public WriteOnly Property OrderNumberFormatEvent() As ValueFormatEventHandler
        Set(ByVal Value As ValueFormatEventHandler)
            _orderNumberFormatEvent = Value
        End Set
    End Property

    Public WriteOnly Property InvoiceNumberFormatEvent() As ValueFormatEventHandler
        Set(ByVal Value As ValueFormatEventHandler)
            _invoiceNumberFormatEvent = Value
        End Set
    End Property


#Region "FASTMATCHER"

    ''' <summary>
    ''' Writes straight into the fast matcher that Reset creates. Before Reset this throws, and a
    ''' later Reset creates a new matcher with options back at -1, so the setting must be applied
    ''' again.
    ''' </summary>
    Public WriteOnly Property FastMatcherOptions() As Integer
        Set(ByVal Value As Integer)
            _fastMatcher.m_FastMatcherOptions = Value
        End Set
    End Property

    ''' <summary>
    ''' The extra and filter field lists share the rule above: they live on the current fast-matcher
    ''' instance only.
    ''' </summary>
    Public WriteOnly Property FastMatcherExtraDBFields() As String()
        Set(ByVal Value() As String)
            _fastMatcher.m_FastMatcherExtraDBFields = Value
        End Set
    End Property

    Public WriteOnly Property FastMatcherFilterDBFields() As String()
        Set(ByVal Value() As String)
            _fastMatcher.m_FastMatcherFilterDBFields = Value
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Returns the upper-cased two-letter language of the calling thread's culture; for example, a
    ''' thread running under de-DE yields "DE".
    ''' </summary>
    Public ReadOnly Property CurrentCulture() As String
        Get
            Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentCulture
            Return UCase(ci.TwoLetterISOLanguageName)
        End Get
    End Property


    ''' <summary>
    ''' Passes a mapping mode number to gFieldMapping. Reset itself selects mode 1, so call this
    ''' after Reset for the choice to last.
    ''' </summary>
    Public WriteOnly Property SPAP_DefaultFieldMapping() As Integer
        Set(ByVal Value As Integer)
            gFieldMapping.SetDefaultFieldMapping(Value)
        End Set
    End Property


    ''' <summary>
    ''' Same rule as the field mapping: Reset builds a new database mapping in mode 1, discarding
    ''' any earlier choice.
    ''' </summary>
    Public WriteOnly Property SPAP_DefaultDatabaseMapping() As Integer
        Set(ByVal Value As Integer)
            gDatabaseMapping.SetDefaultDatabaseMapping(Value)
        End Set
    End Property


    ''' <summary>
    ''' Writes into Globals.SPAP.Config. The first OnJobEnter replaces that Config object, so this
    ''' value survives only if it is set after that point.
    ''' </summary>
    Public WriteOnly Property Training_TableReferenceField() As String
        Set(ByVal Value As String)
            Globals.SPAP.Config.gl_Training_TableReferenceField = Value
        End Set
    End Property


#Region "High level code"


#Region "initialisation and license handling"


    ''' <summary>
    ''' Creates and connects the instance the first time. Later calls return the existing instance
    ''' without reconnecting, so their App and ObjFact arguments have no effect.
    ''' </summary>
    Public Shared Function GetInstance(ByVal App As Controller, ByVal ObjFact As ObjectFactory) As Context_AccPay
        If IsNothing(m_SharedContext_Acc_Pay) Then
            ' The constructor registers cInstance in the shared field before Connect runs.
            Dim cInstance As Context_AccPay = New Context_AccPay
            cInstance.Connect(App, ObjFact)
            Return cInstance
        Else
            Return m_SharedContext_Acc_Pay
        End If
    End Function


    ''' <summary>
    ''' Private so that construction goes through GetInstance. It throws when an instance is already
    ''' registered.
    ''' </summary>
    Private Sub New()

        If Not IsNothing(m_SharedContext_Acc_Pay) Then
            Throw New System.ApplicationException("Context_Acc_Pay may only be instantiated once per process")
        End If
        disposed = False
        Dim oVersionInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
        csVersion = "Context_AccPay V" & oVersionInfo.FileMajorPart.ToString & "." & _
            oVersionInfo.FileMinorPart.ToString & "." & _
            oVersionInfo.FileBuildPart.ToString & _
            " Revision " & oVersionInfo.FilePrivatePart.ToString
        ' Registering here, inside the constructor, is what makes the one-instance check above
        ' work.
        m_SharedContext_Acc_Pay = Me
    End Sub

    ''' <summary>
    ''' Rebuilds all global engine state and every handler. It must run after Connect has set
    ''' CoreApplication and the object factory, because several steps read them.
    ''' </summary>
    Public Sub Reset()
        ' Points the global accessor at this instance first, so that code reached from the steps
        ' below can already read Globals.SPAP.
        Globals.SPAP = Me
        _initialized = False
        ' Throws when the license flag is False, before any global state is touched.
        CheckForValidLicenseAccPay()
        ' Reads the debug mask from the machine-wide registry; 0 is returned when the value is
        ' missing.
        gDebug = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\Context\DContext_AccPay", "DebugMask", 0)
        CheckForValidLicenseAccPay()

        gCatDB = CoreApplication.Utilities.CATDatabase
        gContextEngine = DXBooster.ObjectFactory.GetContextEngine
        ' The engine is reset before the defaults below are applied, so settings from an earlier
        ' run do not leak into this one.
        gContextEngine.Reset()
        gContextEngine.ClassifierPrefix = csCtxAccPayDefaultClassifierPrefix
        ' Tolerance the engine allows when checking amounts arithmetically against each other.
        gContextEngine.ArithmeticTolerance = 0.02
        ' Default country and currency the engine falls back to.
        gContextEngine.DefaultCountryCode = "DE"
        gContextEngine.DefaultCurrency = "EUR"
        ' Creditor search is switched on, while table and footer search start switched off here.
        gContextEngine.CreditorSearchMode = DContext.Context.ECreditorSearchMode.CREDITORSEARCH_On
        gContextEngine.TableSearchMode = DContext.Context.EMode.MODE_Off
        ' With decimal support the engine outputs single prices only; otherwise it outputs both
        ' price forms.
        If m_DecimalActive = True Then
            gContextEngine.PosPriceOutputMode = DContext.Context.EPosPriceOutputMode.POSPRICE_OutputSinglePrices ' Column PosQuantityUnitPrice needed for TraceXes (Decimal)
        Else
            gContextEngine.PosPriceOutputMode = DContext.Context.EPosPriceOutputMode.POSPRICE_OutputBothPrices
        End If

        gContextEngine.FooterSearchMode = DContext.Context.EMode.MODE_Off

        ' The field mapping wraps the engine's own mapping object and starts in default mode 1.
        gFieldMapping = New CFieldMapping_AccPay
        gFieldMapping.ContextFieldMapping = gContextEngine.FieldMapping
        gFieldMapping.SetDefaultFieldMapping(1)

        'globale Datenbankstruktur setzen
        gDatabaseMapping = New CDatabaseMapping_AccPay(gContextEngine)
        ' The database mapping receives the engine and starts in default mode 1, mirroring the
        ' field mapping.
        gDatabaseMapping.SetDefaultDatabaseMapping(1)

        ' gSPCore is built from the engine and both mappings, so those must already exist. The
        ' debitor search event above forwards to this object.
        gSPCore = New SPCore.SPCore(CoreApplication, DXBooster.ObjectFactory, gContextEngine, gFieldMapping, gDatabaseMapping)
        ' Names of the configuration and language nodes, plus the field used for the receiver
        ' company-code search, as passed to gSPCore.
        gSPCore.CID_ConfigNode = "XConfig_AP_6"
        gSPCore.CID_LanguageNode = "XLanguage_AP_6"
        gSPCore.ReceiverSearchSF2CompanyCode = "SPAPintDebitorCompanyCode"


        ' gDBooster connects to the host and the engine. gBooster is a shortcut to its XBooster,
        ' which the config and pattern functions below use.
        gDBooster = New DXBooster
        gDBooster.Connect(CoreApplication, gContextEngine)
        gBooster = gDBooster.XBooster

        ' Hands the version text composed in the constructor to gDBooster's support object.
        gDBooster.Support.AccPayVersion = csVersion

        TableFinder = Nothing
        ' Every handler is replaced, which discards per-run state such as visited regions,
        ' fingerprints and document state.
        _fastMatcher = New SPAPFastMatcher
        _regionHandler = New RegionHandler
        _documentHandler = New DocumentHandler
        _constraintHandler = New ConstraintHandler
        _superDocHandler = New SuperDocHandler
        _verifyHandler = New VerifyHandler
        PageHandler = New PageHandler
        FingerprintMapping = New CFingerprintMapping
        VisitedRegions = New CVisitedRegions
        CurrentDocState = New CDocumentState
        gRegionMessages = New CRegionMessages

        ' gSPAP receives this instance, and OnJobEnter later uses it to apply the system, context
        ' and batch configuration.
        gSPAP = New SPAPCore(Me)

        _documentTypeDefaultValue = "RMB"

        _orderNumberFormatEvent = Nothing
        _invoiceNumberFormatEvent = Nothing
        ' Set after the fast matcher is created, so any options value written before Reset is
        ' overwritten with -1.
        _fastMatcher.m_FastMatcherOptions = -1
    End Sub

    ''' <summary>
    ''' Stores the host objects, evaluates the licenses and the decimal feature, then calls Reset
    ''' and creates a fresh Config. A Nothing AppObject returns at once and leaves all of that
    ''' undone.
    ''' </summary>
    Public Sub Connect(ByVal AppObject As Controller, ByVal ObjFact As ObjectFactory)
        If AppObject Is Nothing Then
            Exit Sub
        End If
        CoreApplication = AppObject
        App = AppObject
        ' Both license flags are cleared first, so a reconnect cannot keep a license from an
        ' earlier host.
        validLicenseAccPay = False
        ValidLicenseLineItems = False

        ' The factory must be set before InitContextGlobals and Reset, because Reset obtains the
        ' context engine from it.
        DXBooster.ObjectFactory = ObjFact

        modBase.InitContextGlobals()

        ' Only the exact value "1" enables the add-in; any other value, including an absent
        ' parameter, leaves the flag False.
        If SPCore.modLicensing.GetLicenseParameterValue("Context_AccPay", CoreApplication) = "1" Then
            validLicenseAccPay = True
        End If
        ' Line items are licensed unless the parameter exists with a value other than "1". For
        ' example, a missing parameter gives True, "1" gives True and "0" gives False.
        If SPCore.modLicensing.LicenseParameterExists("SPAPLineItems", CoreApplication) = False Then
            ValidLicenseLineItems = True
        ElseIf SPCore.modLicensing.GetLicenseParameterValue("SPAPLineItems", CoreApplication) = "1" Then
            ValidLicenseLineItems = True
        End If

        m_DecimalActive = False
        If CoreApplication.Config.SupportsFeature(ECoreFeature.Decimal) = True Then
            m_DecimalActive = True

        End If

        ' Reset throws when the main license flag is False, in which case Config is not created
        ' and no version line is logged.
        Reset()

        Config = New SPAPConfig

        modDebug.CoreLog_version("ConText_AccPay", csVersion)


    End Sub

    ''' <summary>
    ''' Central license gate used by Reset. It signals a missing license with ApplicationException.
    ''' </summary>
    Friend Sub CheckForValidLicenseAccPay()
        If Not validLicenseAccPay Then
            Throw New System.ApplicationException("No license Context_AccPay found")
        End If
    End Sub

#End Region 

#Region "DBooster events"

    ''' <summary>
    ''' Runs at the start of each job. On the first job it loads the configuration; after that it
    ''' applies only the batch configuration. Then it prepares the per-batch state.
    ''' </summary>
    Public Sub OnJobEnter_CheckConfigAndAllocate()
        Try
            ' For the AnalyzeOEM application with a current job, the unregistered properties of
            ' the first grandchild document are copied up to the batch super document.
            If App.Name = "AnalyzeOEM" And App.CurrentJob IsNot Nothing Then

                ' The property must be declared at document levels 3 and 1 before it is read or
                ' written.
                If App.Config.DocPropertyExists(3, "UnregisteredProperties") And App.Config.DocPropertyExists(1, "UnregisteredProperties") Then
                    Dim SD As SuperDoc
                    Dim SDChild As SuperDoc
                    SD = App.CurrentJob.SuperDoc

                    ' Copies only when there is exactly one child and that child has a child of
                    ' its own, and only if the grandchild's property is non-empty.
                    If SD.Children.Count = 1 Then
                        If SD.Children(0).Children.Count >= 1 Then
                            SDChild = SD.Children(0).Children(0)
                            If SDChild.UserPropertySize("UnregisteredProperties") > 0 Then
                                log_debug("sd_2_OnJobEnter", "copy UnregisteredProperties to the batch SuperDoc")
                                SD.UserProperty("UnregisteredProperties") = SDChild.UserProperty("UnregisteredProperties")
                            End If
                        End If
                    End If
                End If
            End If


            ' The first job after Reset loads the full configuration. Later jobs refresh only the
            ' batch-level configuration.
            If (_initialized = False) Then

                ' Replaces the Config object created in Connect with the one read through XBooster
                ' and the field mapping.
                Config = SPAPConfigReader.readSPAPConfig(gDBooster.XBooster, gFieldMapping)
                gSPAP.SetSPAPSystemConfig(Me)
                gSPAP.SetContextConfig(Me)

                'Sets the CompanycodeColumn for the creditor query
                If gDatabaseMapping.DefaultDatabaseMappingMode() = DatabaseType.DT_EXTENSION Then
                    gDatabaseMapping.CreditorExtensionData.ColumnCompanyCode = "COMPANYCODE"
                    If Globals.SPAP.Config.gl_UseExtendedTaxSet = True Then
                        gDatabaseMapping.OldTaxData.ColumnTax5 = "TAXRATE5"
                        gDatabaseMapping.OldTaxData.ColumnTax6 = "TAXRATE6"
                        gDatabaseMapping.OldTaxData.ColumnTax7 = "TAXRATE7"
                        gDatabaseMapping.OldTaxData.ColumnTax8 = "TAXRATE8"
                        gDatabaseMapping.OldTaxData.ColumnTax9 = "TAXRATE9"
                        gDatabaseMapping.OldTaxData.ColumnTax10 = "TAXRATE10"
                    Else
                        gDatabaseMapping.OldTaxData.ColumnTax5 = ""
                        gDatabaseMapping.OldTaxData.ColumnTax6 = ""
                        gDatabaseMapping.OldTaxData.ColumnTax7 = ""
                        gDatabaseMapping.OldTaxData.ColumnTax8 = ""
                        gDatabaseMapping.OldTaxData.ColumnTax9 = ""
                        gDatabaseMapping.OldTaxData.ColumnTax10 = ""
                    End If
                End If

                ' Runs after Config has been loaded, because the enabled-field settings come from
                ' it.
                gFieldMapping.ConsiderEnabledFields(Config)

                _initialized = True
            Else
                gSPAP.SetSPAPBatchConfig()
            End If

            ' Per-batch steps that run on every job enter, whether or not the configuration was
            ' just loaded.
            PageHandler.EnterNewBatch()
            gDBooster.LoadExceptionsFromBatch()

            ' The table-config cache is emptied per batch, so a table configuration change is
            ' picked up on the next job.
            Utils.Table.TableConfigExistsDict.Clear()
            ' The training handler is attached only when company code and creditor id are both
            ' enabled, the combine flag is set and the creditor id is in use. Commit and cancel
            ' test the same condition before removing it.
            If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled = True AndAlso Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled = True Then
                If Globals.SPAP.Config.gl_Add_CompanyCode_To_CreditorId = True AndAlso gTraining.CreditorIdIsUsed() = True Then
                    gTraining.AddTrainingHandler()
                End If
            End If
            ' Makes the configured region name available to the region tag manager.
            CRegionTagManager.Regionname = Me.Config.gl_RegionNameMessages

        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Passes a host command and its XML parameters and custom data to the document handler, and
    ''' returns that handler's string result.
    ''' </summary>
    Public Function OnExecuteCommand(ByVal sCommand As String, ByVal xmlCommandParams As String, ByVal xmlCustomData As String) As String
        Try
            Return _documentHandler.OnExecuteCommand(sCommand, xmlCommandParams, xmlCustomData)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try

    End Function


    Public Function OnPrepareParamClientOut(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc) As String
        Try
            Return _documentHandler.OnPrepareParamClientOut(SuperDoc)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Ends a cancelled job by detaching every subscriber, cleaning up gSPCore's handlers, removing
    ''' the training handler and releasing the verify core component.
    ''' </summary>
    Public Sub OnJobCancel()
        Try
            ' The hidden field holds the combined delegate of all subscribers, so removing it
            ' removes them all. The loop repeats until the field is Nothing.
            While Not IsNothing(Verify_ReFormatRegionEventEvent)
                RemoveHandler Verify_ReFormatRegionEvent, Verify_ReFormatRegionEventEvent
            End While
            While Not IsNothing(Project_CustomCreditorSearchEventEvent)
                RemoveHandler Project_CustomCreditorSearchEvent, Project_CustomCreditorSearchEventEvent
            End While

            ' gSPCore's own cleanup covers the events it owns, including the debitor search event
            ' that this class forwards.
            If Not gSPCore Is Nothing Then
                gSPCore.CleanUpEventHandlers()
            End If

            While Not IsNothing(CustomOnCompleteAfterExtractionEventEvent)
                RemoveHandler CustomOnCompleteAfterExtractionEvent, CustomOnCompleteAfterExtractionEventEvent
            End While

            ' Removes the training handler under the same condition that OnJobEnter used to add
            ' it.
            If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled = True AndAlso Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled = True Then
                If Globals.SPAP.Config.gl_Add_CompanyCode_To_CreditorId = True AndAlso gTraining.CreditorIdIsUsed() = True Then
                    gTraining.RemoveTrainingHandler()
                End If
            End If

            CVerifyCorePointer.ReleaseComponent()

            ' The inner try swallows any failure of the memory-pressure call, so it cannot fail
            ' the cancel.
            Try
                System.GC.RemoveMemoryPressure(System.GC.GetTotalMemory(True))
            Catch exGC As System.Exception
                ' do nothing
            End Try

        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Applies document splitting and routing first, optionally writes the creditor id, and then
    ''' detaches handlers exactly as OnJobCancel does, without releasing the verify core component.
    ''' </summary>
    Public Sub OnJobCommit_SetDocSplittingAndRouting(ByVal Reason As EJobCompletionReason, ByVal Message As String)
        Try
            _superDocHandler.OnJobCommit_SetDocSplittingAndRouting(Reason, Message)


            ' The creditor id is written only when the export configuration asks for it.
            If (Globals.SPAP.Config.gl_ExportWriteCreditorIdToPDB = True) Then
                _superDocHandler.OnJobCommit_WriteCreditorIdToPDB(Reason, Message)

            End If

            While Not IsNothing(Verify_ReFormatRegionEventEvent)
                RemoveHandler Verify_ReFormatRegionEvent, Verify_ReFormatRegionEventEvent
            End While
            While Not IsNothing(Project_CustomCreditorSearchEventEvent)
                RemoveHandler Project_CustomCreditorSearchEvent, Project_CustomCreditorSearchEventEvent
            End While

            If Not gSPCore Is Nothing Then
                gSPCore.CleanUpEventHandlers()
            End If

            While Not IsNothing(CustomOnCompleteAfterExtractionEventEvent)
                RemoveHandler CustomOnCompleteAfterExtractionEvent, CustomOnCompleteAfterExtractionEventEvent
            End While

            If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled = True AndAlso Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled = True Then


                If Globals.SPAP.Config.gl_Add_CompanyCode_To_CreditorId = True AndAlso gTraining.CreditorIdIsUsed() = True Then
                    gTraining.RemoveTrainingHandler()
                End If
            End If

            Try
                System.GC.RemoveMemoryPressure(System.GC.GetTotalMemory(True))
            Catch exGC As System.Exception
                ' do nothing
            End Try


        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Has no try block, so exceptions from the page handler reach the host without passing through
    ''' CatchException.
    ''' </summary>
    Public Function OnPageExtracted(ByVal oPage As Zendelor.AddIn.DCore.Page, ByVal lCommand As Integer, ByVal lStep As Integer) As Boolean
        Return PageHandler.OnPageExtracted(oPage, lCommand, lStep)
    End Function


#End Region

#Region "DBooster regions"

    ''' <summary>
    ''' Generic field approval. It passes True as the final argument to the shared OnApprove_IField.
    ''' By default the region is not approved automatically and an empty value is allowed.
    ''' </summary>
    Public Function OnApprove_Field(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = False, Optional ByVal CanBeEmpty As Boolean = True) As Boolean
        Try
            Return _regionHandler.OnApprove_IField(Result, Region, Default_ApproveRegion, CanBeEmpty, True)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Unlike the generic field, document-type approval defaults to approving the region.
    ''' </summary>
    Public Function OnApprove_DocTyp(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = True) As Boolean
        Try

            Return _regionHandler.OnApprove_DocTyp(Result, Region, Default_ApproveRegion)


        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Due date and service date both go through the same OnApprove_Date, with the same defaults
    ''' and flags.
    ''' </summary>
    Public Function OnApprove_DueDate(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = False, Optional ByVal CanBeEmpty As Boolean = True) As Boolean
        Try
            Return _regionHandler.OnApprove_Date(Result, Region, Default_ApproveRegion, CanBeEmpty, True)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Payment approval defaults the other way round: it approves the region and does not allow an
    ''' empty value.
    ''' </summary>
    Public Function OnApprove_Payment(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = True, Optional ByVal CanBeEmpty As Boolean = False) As Boolean
        Try
            Return _regionHandler.OnApprove_Payment(Result, Region, Default_ApproveRegion, CanBeEmpty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnApprove_InvoiceNumber(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = True) As Boolean
        Try
            Return _regionHandler.OnApprove_InvoiceNumber(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Here the approve flag is required, with no default.
    ''' </summary>
    Public Function OnApprove_PaymentConditionNetDays(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, ByVal Default_ApproveRegion As Boolean) As Boolean
        Try
            Return _regionHandler.OnApprove_PaymentConditionNetDays(Result, Region, Default_ApproveRegion)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function OnApprove_ServiceDate(ByVal Result As RID, ByVal Region As DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = False, Optional ByVal CanBeEmpty As Boolean = True) As Boolean
        Try
            Return _regionHandler.OnApprove_Date(Result, Region, Default_ApproveRegion, CanBeEmpty, True)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes False as the fourth argument to the handler's VAT registration number approval.
    ''' </summary>
    Public Function OnApprove_VatRegNo(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, ByVal Default_ApproveRegion As Boolean) As Boolean
        Try
            Return _regionHandler.OnApprove_VatRegNo(Result, Region, Default_ApproveRegion, False)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnApprove_Result(ByVal Result As RID) As Boolean
        Try
            Return True
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

#Region "Approve Callbacks for new approve handling"

    ''' <summary>
    ''' Company code and currency use the same default pattern as the generic field approval and
    ''' pass True as the final argument.
    ''' </summary>
    Public Function OnApprove_CompanyCode(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = False, Optional ByVal CanBeEmpty As Boolean = True) As Boolean
        Try
            Return _regionHandler.OnApprove_CompanyCode(Result, Region, Default_ApproveRegion, CanBeEmpty, True)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnApprove_Currency1(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field, Optional ByVal Default_ApproveRegion As Boolean = False, Optional ByVal CanBeEmpty As Boolean = True) As Boolean
        Try
            Return _regionHandler.OnApprove_Currency1(Result, Region, Default_ApproveRegion, CanBeEmpty, True)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

#End Region

#Region "DBooster constraints"


    ''' <summary>
    ''' Each constraint wrapper wraps the host's FieldDictionary in a new RegionsDictionary.
    ''' Generating constraints like this one report ECR_Completed whenever the handler returns
    ''' without throwing.
    ''' </summary>
    Public Function FieldConstrain_SetCreditorInformation(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_SetCreditorInformation(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_SetCreditorCompanycode(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_SetCreditorCompanycode(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckDocTypAndOrderreference(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckDocTypAndOrderreference(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckServiceDate(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckServiceDate(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckVatNr(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckVatNr(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_SetPosNumber(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_SetPosNumber(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_SetPosOrdernumber(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_SetPosOrdernumber(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckPosOrdernumber(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckPosOrdernumber(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_SetPosPriceUnit(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_SetPosPriceUnit(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Validating constraints return the handler's own verdict rather than a fixed completion
    ''' value.
    ''' </summary>
    Public Function FieldConstrain_CheckPosQuantityPrice(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
        Try
            Return _constraintHandler.FieldConstrain_CheckPosQuantityPrice(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' This generating constraint also returns the handler's result instead of a fixed
    ''' ECR_Completed.
    ''' </summary>
    Public Function FieldConstrain_SetPosTaxRateOrPosTaxAmount(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            Return _constraintHandler.FieldConstrain_SetPosTaxRateOrPosTaxAmount(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckPosTax(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
        Try
            Return _constraintHandler.FieldConstrain_CheckPosTax(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' When table search is not on, nothing runs and the function ends without a Return. It then
    ''' yields the zero value of EGeneratingConstraintReturnValue, which is ECR_Completed.
    ''' </summary>
    Public Function FieldConstrain_FindRelatedOrderpositions(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue

        Try
            ' The fast matcher runs only when table search mode is TS_On in the loaded
            ' configuration. Config must already be set, or this throws.
            If Config.TableSearchMode.GetMode = SPAPTableSarchMode.Mode.TS_On Then
                log_debug("FieldConstrain_FindRelatedOrderpositions", "--- Start ---")
                _fastMatcher.FastMatch(Result)
                log_debug("FieldConstrain_FindRelatedOrderpositions", "--- Done ---")
                Return EGeneratingConstraintReturnValue.ECR_Completed
            End If
        Catch ex As Exception
            CatchException(ex)
            ' Unlike the other wrappers, this one wraps the error in a new ApplicationException.
            ' When an inner exception exists, the new message also carries the outer stack trace.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function FieldConstrain_CheckPosSum_ValueOfGoods(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckPosSum_ValueOfGoods(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_SetExtraCharge(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try

            _constraintHandler.FieldConstrain_SetExtraCharge(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function FieldConstrain_NetValueOfGoodsExtraCharges(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue

        Try
            Return _constraintHandler.FieldConstrain_NetValueOfGoodsExtraCharges(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_GrossAmountValueOfGoodsExtraCharges(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
        Try

            Return _constraintHandler.FieldConstrain_GrossAmountValueOfGoodsExtraCharges(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The four VAT rate wrappers differ only in the index, 1 to 4, that they pass to the shared
    ''' FieldConstrain_CalculateVatRate.
    ''' </summary>
    Public Function FieldConstrain_CalculateVatRate1(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CalculateVatRate(Result, New RegionsDictionary(Fields), 1)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CalculateVatRate2(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try

            _constraintHandler.FieldConstrain_CalculateVatRate(Result, New RegionsDictionary(Fields), 2)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CalculateVatRate3(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CalculateVatRate(Result, New RegionsDictionary(Fields), 3)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CalculateVatRate4(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CalculateVatRate(Result, New RegionsDictionary(Fields), 4)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The net/VAT checks follow the same scheme, passing index 1 to 4 to one shared handler
    ''' method.
    ''' </summary>
    Public Function FieldConstrain_CheckNetVat1(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckNetVat(Result, New RegionsDictionary(Fields), 1)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckNetVat2(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckNetVat(Result, New RegionsDictionary(Fields), 2)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckNetVat3(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckNetVat(Result, New RegionsDictionary(Fields), 3)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckNetVat4(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckNetVat(Result, New RegionsDictionary(Fields), 4)
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckGrossAmount(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckGrossAmount(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_SetPosText(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_SetPosText(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckPaymentConditions(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckPaymentConditions(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CheckOwnVatNr(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CheckOwnVatNr(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function FieldConstrain_CompanyCodeOwnVatNo(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            _constraintHandler.FieldConstrain_CompanyCodeOwnVatNo(Result, New RegionsDictionary(Fields))
            Return EGeneratingConstraintReturnValue.ECR_Completed
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the handler's validating verdict for the country-specific code.
    ''' </summary>
    Public Function FieldConstrain_CheckCountrySpecificCode(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
        Try
            Return _constraintHandler.FieldConstrain_CheckCountrySpecificCode(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the handler's generating result for the enabled-fields constraint.
    ''' </summary>
    Public Function FieldConstrain_EnabledFields(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
        Try
            Return _constraintHandler.FieldConstrain_EnabledFields(Result, New RegionsDictionary(Fields))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


#End Region 

#Region "DBooster region validate callbacks"

    ''' <summary>
    ''' The validate callbacks return the region handler's Boolean verdict unchanged.
    ''' </summary>
    Public Function OnValidate_Addresse(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_Addresse(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function OnValidate_Barcode(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_Barcode(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnValidate_DocTyp(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_DocTyp(Result, Region)

        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function OnValidate_CompanyCode(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_CompanyCode(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnValidate_PosPriceUnit(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_PosPriceUnit(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnValidate_InvoiceDate(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_InvoiceDate(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnValidate_Percentage(ByVal Result As RID, ByVal Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_Percentage(Result, Region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnValidate_ServiceDateIndicator(ByVal Result As RID, ByVal region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_ServiceDateIndicator(Result, region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnValidate_IBAN(ByVal Result As RID, ByVal region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Return _regionHandler.OnValidate_IBAN(Result, region)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

#End Region 

#End Region 

#Region "DVerify functions"


#Region "DVerify Events"

    ''' <summary>
    ''' Has no try block, unlike the other verify callbacks, so its exceptions are not logged here.
    ''' </summary>
    Public Sub Verify_OnChangeUILanguage()
        _verifyHandler.Verify_OnChangeUILanguage()
    End Sub


    Public Function Verify_OnCreateField(ByVal Name As String) As Boolean
        Try
            Return _verifyHandler.Verify_OnCreateField(Name)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Sub Verify_OnDocEnter()
        Try
            _verifyHandler.Verify_OnDocEnter()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnDocExit(ByVal DocCheck As Boolean)
        Try
            _verifyHandler.Verify_OnDocExit(DocCheck)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnEndNavigation(ByVal mode As ENavigationMode)
        Try
            _verifyHandler.Verify_OnEndNavigation(mode)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnExit()
        Try
            _verifyHandler.Verify_OnExit()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnFieldActivated(ByVal Field As Zendelor.AddIn.Verify.Control)
        Try
            _verifyHandler.Verify_OnFieldActivated(Field)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnFieldChange(ByVal Field As Zendelor.AddIn.Verify.Control)
        Try
            _verifyHandler.Verify_OnFieldChange(Field)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the verify handler's EReturnValue, which the host then acts on.
    ''' </summary>
    Public Function Verify_OnFieldExit(ByVal Field As Zendelor.AddIn.DRID.Field) As EReturnValue
        Try
            Return _verifyHandler.Verify_OnFieldExit(Field)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function Verify_OnFieldGetCompletions(ByVal Field As Zendelor.AddIn.DRID.Field) As String()
        Try
            Return _verifyHandler.Verify_OnFieldGetCompletions(Field)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function Verify_OnGetFieldDisplayName(ByVal FieldName As String) As String
        Try
            Return _verifyHandler.Verify_OnGetFieldDisplayName(FieldName)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function Verify_OnGetDocumentDisplayName(ByVal DocumentName As String) As String
        Try
            Return _verifyHandler.Verify_OnGetFieldDisplayName(DocumentName)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Sub Verify_OnGroupCreated()
        Try
            _verifyHandler.Verify_OnGroupCreated()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnJobCancel()
        Try
            _verifyHandler.Verify_OnJobCancel()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' The reason arrives as Object and DirectCast unboxes it. A boxed value of any type other than
    ''' EJobChooseReturn throws InvalidCastException.
    ''' </summary>
    Public Sub Verify_OnJobChoosing(ByVal JobChooseReason As Object)
        Try
            _verifyHandler.Verify_OnJobChoosing(DirectCast(JobChooseReason, EJobChooseReturn))
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnJobCommit()
        Try
            _verifyHandler.Verify_OnJobCommit()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnJobListPrepare(ByVal Graph As DGraph)
        Try
            _verifyHandler.Verify_OnJobListPrepare(Graph)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnJobLoad()
        Try
            _verifyHandler.Verify_OnJobLoad()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Function Verify_OnLeaveIncompleteDoc() As EReturnValue
        Try
            Return _verifyHandler.Verify_OnLeaveIncompleteDoc()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function Verify_OnLeaveIncompleteJob() As EReturnValue
        Try
            Return _verifyHandler.Verify_OnLeaveIncompleteJob()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function Verify_OnLeaveSuperDoc(ByVal Superdoc As SuperDoc) As EReturnValue
        Try
            Return _verifyHandler.Verify_OnLeaveSuperDoc(Superdoc)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Sub Verify_OnMouseClickEx(ByVal x As Integer, ByVal y As Integer, ByVal flags As EKeyShift)
        Try
            _verifyHandler.Verify_OnMouseClickEx(x, y, flags)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Builds a database search dialog from a jagged configuration array. Segment 0 holds the table
    ''' name. Segments 1 to 7 are parallel per-column lists: column name, start value, search mode,
    ''' asterisk-before flag, asterisk-after flag, sort flag and display name.
    ''' </summary>
    Public Function Verify_OnPrepareDBSearch(ByVal drField As Zendelor.AddIn.DRID.Field) As DBDialogConfig
        ' These locals are shared across all columns. A segment that is absent leaves its default
        ' in place for every column; for example, with no segment 7 every display name is "".
        Try
            Dim columnName As String = ""
            Dim startValue As String = ""
            Dim displayName As String = ""
            Dim mode As Integer = 0
            Dim asterixBefore As Boolean = False
            Dim asterixAfter As Boolean = False
            ' -1 means no column has been marked for sorting yet.
            Dim sortColumn As Integer = -1
            'can be called from VBScript
            Dim configuration() As Object = _verifyHandler.Verify_OnPrepareDBSearch(drField)

            ' A Nothing configuration from the handler means no search dialog, so Nothing is
            ' returned to the host.
            If configuration Is Nothing Then
                Return Nothing 'no config
            Else
                'unbox object array to its original type
                'this is necessary for VB
                'in VBS all this can be done by the scripting engine
                Dim segments(configuration.Length - 1)() As Object
                For i As Integer = 0 To configuration.Length - 1
                    If TypeOf configuration(i) Is Array Then
                        segments(i) = CType(configuration(i), Object())
                    Else
                        segments(i) = New Object() {configuration(i)}
                    End If
                Next

                'this does the actual work, works in both VB and VBS
                Dim dialogConfig As DBDialogConfig = CObj(DXBooster.ObjectFactory).CreateNewDBDialogConfig()
                dialogConfig.TableName = CType(segments(0)(0), String)
                ' The column count comes from segment 1. Every later segment present needs at
                ' least that many entries, or the index goes out of range.
                For columnindex As Integer = 0 To segments(1).Length - 1
                    For fieldindex As Integer = 1 To segments.Length - 1
                        Select Case fieldindex
                            Case 1 : columnName = CType(segments(fieldindex)(columnindex), String)
                            Case 2 : startValue = CType(segments(fieldindex)(columnindex), String)
                            Case 3 : mode = CType(segments(fieldindex)(columnindex), Integer)
                            ' The flags are compared case-insensitively against "TRUE", so "true"
                            ' counts as set and any other text as not set.
                            Case 4 : asterixBefore = CType(segments(fieldindex)(columnindex), String).ToUpper = "TRUE"
                            Case 5 : asterixAfter = CType(segments(fieldindex)(columnindex), String).ToUpper = "TRUE"
                            ' Only the first column flagged TRUE becomes the sort column. For
                            ' example, flags FALSE, TRUE, TRUE give sortColumn 1.
                            Case 6 : If sortColumn = -1 Then
                                    If CType(segments(fieldindex)(columnindex), String).ToUpper = "TRUE" Then sortColumn = columnindex
                                End If
                            Case 7 : displayName = CType(segments(fieldindex)(columnindex), String)
                        End Select
                    Next
                    ' Every column is added with a width of 100 and the final flag set to True.
                    dialogConfig.AddNewColumn(columnName, displayName, startValue, CType(mode, DCAT.EDBSearchMode), asterixBefore, asterixAfter, 100, True)
                Next

                ' Falls back to column 0 when no sort flag was found.
                dialogConfig.SortBy = IIf(sortColumn <> -1, sortColumn, 0)
                Return dialogConfig
            End If
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Sub Verify_OnPrepareDocEnter(ByVal SuperDoc As SuperDoc, ByVal rebuild As Boolean)
        Try
            _verifyHandler.Verify_OnPrepareDocEnter(SuperDoc, rebuild)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Function Verify_OnSelectImageRectEx(ByVal X1 As Integer, ByVal X2 As Integer, ByVal Y1 As Integer, ByVal Y2 As Integer, ByVal flags As EKeyShift) As Boolean
        Try
            ' The handler's Boolean is inverted before it goes back to the host.
            Return Not _verifyHandler.Verify_OnSelectImageRectEx(X1, X2, Y1, Y2, flags)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Overwriting the field from the selected row is on by default.
    ''' </summary>
    Public Sub Verify_OnSelectRow(ByVal drField As Zendelor.AddIn.DRID.Field, ByVal row As Integer, Optional ByVal bOverwrite As Boolean = True)
        Try
            _verifyHandler.Verify_OnSelectRow(drField, row, bOverwrite)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_OnSuperDocSelected(ByVal SuperDoc As SuperDoc)
        Try
            _verifyHandler.Verify_OnSuperDocSelected(SuperDoc)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_OnStart()
        Try
            _verifyHandler.Verify_OnStart()
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

#End Region 

#Region "DVerify Table"


    Public Sub Verify_OnAddTableRow(ByVal RowIndex As Integer)
        Try
            _verifyHandler.Verify_OnAddTableRow(RowIndex)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

#End Region 


#Region "DVerify Menu"


    ''' <summary>
    ''' The named-function variant uses the Information group with ID 0 and passes the function
    ''' name. The numbered variants below pass their ID and an empty name.
    ''' </summary>
    Public Sub Verify_Menu(ByVal VerifyMenuFunctionName As String)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Information", 0, VerifyMenuFunctionName)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Information(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Information", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Functions(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Functions", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


    Public Sub Verify_Menu_Workflow(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Workflow", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Training(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Training", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Clearing(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Clearing", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_BoosterMain(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_BoosterMain", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_BoosterMaster(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_BoosterMaster", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_BoosterLearn(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_BoosterLearn", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Support(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Support", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Extension1(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Extension1", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

    Public Sub Verify_Menu_Extension2(ByVal VerifyMenuID As Integer)
        Try
            _verifyHandler.Verify_Menu_Wrapper("Verify_Menu_Extension2", VerifyMenuID, String.Empty)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub


#End Region 

#Region "DVerify Verify"


    Public Sub Verify_Reformat_CheckDocType(ByVal DocTypRegion As Zendelor.AddIn.DRID.Field)
        Try
            _verifyHandler.Verify_Reformat_CheckDocType(DocTypRegion)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Sub

#End Region 

#End Region 

#End Region

    Public Function OnComplete_DocSplitter(ByVal SuperDoc As SuperDoc, ByVal Result As RID) As Boolean
        Try
            Return _documentHandler.OnComplete_DocSplitter(SuperDoc, Result)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

   
    ''' <summary>
    ''' Passes this instance and the optional custom object along, so the document handler can reach
    ''' the context and any custom functions.
    ''' </summary>
    Public Function OnComplete_Invoice(ByVal SuperDoc As SuperDoc, ByVal Result As RID, Optional CustomBoosterFunctions As Object = Nothing) As Boolean
        Try
            Return _documentHandler.OnComplete_Invoice(SuperDoc, Result, Me, CustomBoosterFunctions)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function OnExport_Invoices(ByVal SuperDoc As SuperDoc, ByVal ResultIn As RID, ByVal ResultOut As RID) As Boolean
        Try
            Return _documentHandler.OnExport_Invoices(SuperDoc, ResultIn, ResultOut)
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

#Region "CALLS FROM SPCORE"


    ''' <summary>
    ''' Configuration writes are refused once the dynamic global configuration is marked fulfilled;
    ''' they are logged and return False. Before that point the value is stored as BOOLEAN text
    ''' "TRUE" or "FALSE".
    ''' </summary>
    Public Function SetConfigValueBoolean(ByVal Key As String, ByVal Value As Boolean) As Boolean
        Try
            If Globals.SPAP.Config.gl_ConfigeDynamicGlobal_Fullfilled = True Then
                log_error("SetConfigValueBoolean", "Call at this stage not valid: " & Key & "=" & Value.ToString)
                Return False
            End If
            ' All four setters pass the same fixed fourth and fifth arguments, so the values they
            ' store are handled alike.
            Return gBooster.SetXConfigValue(Key, "BOOLEAN", IIf(Value, "TRUE", "FALSE"), "zzzzzzzzzz", "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function SetConfigValueString(ByVal Key As String, ByVal Value As String) As Boolean
        Try
            If Globals.SPAP.Config.gl_ConfigeDynamicGlobal_Fullfilled = True Then
                log_error("SetConfigValueString", "Call at this stage not valid: " & Key & "=" & Value.ToString)
                Return False
            End If
            Return gBooster.SetXConfigValue(Key, "STRING", Value, "zzzzzzzzzz", "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function SetConfigValueDouble(ByVal Key As String, ByVal Value As Double) As Boolean
        Try
            If Globals.SPAP.Config.gl_ConfigeDynamicGlobal_Fullfilled = True Then
                log_error("SetConfigValueDouble", "Call at this stage not valid: " & Key & "=" & Value.ToString)
                Return False
            End If
            ' Formats with five decimals under the invariant culture, so the stored text never
            ' depends on the host locale; for example, 0.02 becomes "0.02000" and 1234.5 becomes
            ' "1234.50000".
            Return gBooster.SetXConfigValue(Key, "DOUBLE", Value.ToString("F5", System.Globalization.CultureInfo.InvariantCulture), "zzzzzzzzzz", "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function SetConfigValueInteger(ByVal Key As String, ByVal Value As Integer) As Boolean

        Try
            If Globals.SPAP.Config.gl_ConfigeDynamicGlobal_Fullfilled = True Then
                log_error("SetConfigValueInteger", "Call at this stage not valid: " & Key & "=" & Value.ToString)
                Return False
            End If
            ' The "D" format writes plain digits with a sign; for example, -42 becomes "-42".
            Return gBooster.SetXConfigValue(Key, "INTEGER", Value.ToString("D"), "zzzzzzzzzz", "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' The getters have no fulfilled-stage check, so they can read at any time and return
    ''' DefaultValue when gBooster supplies it.
    ''' </summary>
    Public Function GetConfigValueBoolean(ByVal Key As String, ByVal DefaultValue As Boolean, Optional ByVal Comment As String = "") As Boolean
        Try
            Return gBooster.GetXConfigValueBoolean(Key, DefaultValue, Comment, "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function GetConfigValueString(ByVal Key As String, ByVal DefaultValue As String, Optional ByVal Comment As String = "") As String
        Try
            Return gBooster.GetXConfigValueString(Key, DefaultValue, Comment, "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function

    Public Function GetConfigValueDouble(ByVal Key As String, ByVal DefaultValue As Double, Optional ByVal Comment As String = "") As Double
        Try
            Return gBooster.GetXConfigValueDouble(Key, DefaultValue, Comment, "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    Public Function GetConfigValueInteger(ByVal Key As String, ByVal DefaultValue As Integer, Optional ByVal Comment As String = "") As Integer
        Try
            Return gBooster.GetXConfigValueInteger(Key, DefaultValue, Comment, "1")
        Catch ex As Exception
            CatchException(ex)
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Object overload for late-bound callers. CInt rounds a numeric Id to even, so 2.5 becomes 2
    ''' and 3.5 becomes 4. Pattern and Parameters must really be strings, or DirectCast throws.
    ''' </summary>
    Friend Function GetCustomPattern(ByVal Id As Object, ByVal Pattern As Object, Optional ByVal Parameters As Object = "") As CLanguageTransformer
        Return GetCustomPattern(CInt(Id), DirectCast(Pattern, String), DirectCast(Parameters, String))
    End Function

    Friend Function GetCustomPattern(ByVal Id As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As CLanguageTransformer
        Return gBooster.GetCustomPattern(Id, Pattern, Parameters)
    End Function

    Friend Function GetCustomPattern(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters() As String) As CLanguageTransformer
        Return gBooster.GetCustomPattern(Id, Pattern, Parameters)
    End Function

    Public Function GetCustomPatternString(ByVal Id As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As String
        ' Returns only the Text of the language transformer that gBooster builds.
        Return GetCustomPattern(Id, Pattern, Parameters).Text
    End Function

    Public Function GetCustomPatternString(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters() As String) As String
        Return GetCustomPattern(Id, Pattern, Parameters).Text
    End Function

    ''' <summary>
    ''' Looks up the pattern by key through gSPCore. It formats only when the text contains "{" and
    ''' arguments were given; for example, "Invoice {0} missing" with "4711" gives "Invoice 4711
    ''' missing". A "{" that is not a valid placeholder makes String.Format throw.
    ''' </summary>
    Public Function GetCustomPatternString(ByVal Key As String, ByVal Pattern As String, ByVal ParamArray Parameters As Object()) As String
        Dim message As String = gSPCore.GetCustomPattern(Key, Pattern)
        If message.Contains("{") And Parameters.Length > 0 Then
            message = String.Format(message, Parameters)
        End If
        Return message
    End Function


    Friend Function GetErrorPattern(ByVal Id As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As CLanguageTransformer
        Return gBooster.GetErrorPattern(Id, Pattern, Parameters)
    End Function

    Friend Function GetErrorPattern(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters() As String) As CLanguageTransformer
        Return gBooster.GetErrorPattern(Id, Pattern, Parameters)
    End Function

    Public Function GetErrorPatternString(ByVal Id As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As String
        Return GetErrorPattern(Id, Pattern, Parameters).Text
    End Function

    Public Function GetErrorPatternString(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters() As String) As String
        Return GetErrorPattern(Id, Pattern, Parameters).Text
    End Function

    ''' <summary>
    ''' Same lookup-then-format rule as the key-based custom pattern, applied to the error patterns.
    ''' </summary>
    Public Function GetErrorPatternString(ByVal Key As String, ByVal Pattern As String, ByVal ParamArray Parameters As Object()) As String
        Dim message As String = gSPCore.GetErrorPattern(Key, Pattern)
        If message.Contains("{") And Parameters.Length > 0 Then
            message = String.Format(message, Parameters)
        End If
        Return message
    End Function


    ''' <summary>
    ''' Both arguments are ByRef outputs that gBooster fills with the current and the default
    ''' pattern language.
    ''' </summary>
    Public Function GetPatternLanguageSettings(ByRef CurrentLanguage As String, ByRef DefaultLanguage As String) As Boolean
        Return gBooster.GetPatternLanguageSettings(CurrentLanguage, DefaultLanguage)
    End Function

#End Region 

#Region "New Property Handling"

    ''' <summary>
    ''' Returns the stored document-model property, or DefaultValue as supplied to gSPCore.
    ''' </summary>
    Public Function SuperdocProperty_LoadDocModelProperty(ByVal SuperDoc As SuperDoc, ByVal PropertyName As String, ByVal DefaultValue As String) As String
        Return gSPCore.LoadDocModelProperty(SuperDoc, PropertyName, DefaultValue)
    End Function

    Public Function SuperdocProperty_SaveDocModelProperty(ByVal SuperDoc As SuperDoc, ByVal PropertyName As String, ByVal StoreValue As String) As Boolean
        ' Stores through gSPCore with True as the fourth argument, and returns its success flag.
        Return gSPCore.SaveDocModelProperty(SuperDoc, PropertyName, StoreValue, True)
    End Function

#End Region

End Class

End Namespace
