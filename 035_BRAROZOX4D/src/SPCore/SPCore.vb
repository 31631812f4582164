' Gathers the shared helpers of one add-in core: access to regions, fields and table cells of RID
' results, wrappers around the CPropertyContainer singleton, forwarding to a CDeepDactylogram
' instance, geometric key-to-value matching, receiver or company-code search, and lazily built
' language and parameter configuration. The constructor runs Connect, which fills the Shared
' fields App, gObjectFactory, gContextEngine, gCatDB and the two mappings. Later calls, including
' the Shared logging helpers, read that state, so a second instance's Connect replaces it for all
' instances. Key-value matching flows from MatchValuesToKeys through GetMatch and GetNearestValue
' down to CheckValuePosOnSameLine, CheckValuePosition and PositionOfPoint, then through
' FilterResultByExcludeFields and SelectMatchAlternative. Receiver search runs the names in
' ReceiverSearchOrder one by one until FoundDebitor sees a value in the target field.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DCAT
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.LibDGraph2
Imports BRAROZO.X4D.SPConfig

Namespace SPCore
Public Class SPCore
    ''' <summary>
    ''' Eight single-bit directions around a key rectangle, combined with Or into composite masks:
    ''' RightCenter=1, UpperRight=2, UpperMiddle=4, UpperLeft=8, LeftCenter=16, LowerLeft=32,
    ''' LowerMiddle=64, LowerRight=128. For example, Right is 1 Or 2 Or 128 = 131 and Left is 8 Or
    ''' 16 Or 32 = 56. The matching code tests bits with And, so each base value must stay a
    ''' distinct power of two.
    ''' </summary>
    <Flags>
    Public Enum EKVS_Position
        None = 0
        RightCenter = 2 ^ 0
        UpperRight = 2 ^ 1
        UpperMiddle = 2 ^ 2
        UpperLeft = 2 ^ 3
        LeftCenter = 2 ^ 4
        LowerLeft = 2 ^ 5
        LowerMiddle = 2 ^ 6
        LowerRight = 2 ^ 7
        Right = RightCenter Or UpperRight Or LowerRight
        Left = UpperLeft Or LeftCenter Or LowerLeft
        Above = UpperRight Or UpperMiddle Or UpperLeft
        Below = LowerRight Or LowerMiddle Or LowerLeft
        ''' <summary>
        ''' Mixed masks take a centre bit, a middle bit and the corner between them, e.g. RightBelow
        ''' = 1 Or 64 Or 128 = 193, so a value may sit straight right, straight below or diagonally
        ''' below-right.
        ''' </summary>
        RightBelow = RightCenter Or LowerMiddle Or LowerRight
        LeftBelow = LowerMiddle Or LowerLeft Or LeftCenter
        RightAbove = RightCenter Or UpperRight Or UpperMiddle
        LeftAbove = LeftCenter Or UpperLeft Or UpperMiddle
        ''' <summary>
        ''' All eight bits, 255. Used as the default meaning "no restriction"; in the one-mask
        ''' GetNearestValue it lets the main value skip the position test entirely.
        ''' </summary>
        Everywhere = Above Or Below Or Right Or Left
    End Enum
    ''' <summary>
    ''' Chooses which matched alternative SelectMatchAlternative copies into the main fields of a
    ''' SearchResult; None copies nothing, so the main fields stay empty when the key came with
    ''' alternatives.
    ''' </summary>
    Public Enum EKVS_ResultMode
        None = 0
        SelectFirst = 1
        SelectLast = 2
        SelectBest = 3
    End Enum

    ''' <summary>
    ''' Set by Connect and read by every Shared logging helper, so Connect must have run before
    ''' LogMessage, log_error or log_debug is called.
    ''' </summary>
    Friend Shared App As Controller = Nothing
    ''' <summary>
    ''' Shared across all instances; FindReceiverOrCompanyCode uses it for address extraction.
    ''' </summary>
    Friend Shared gContextEngine As Zendelor.AddIn.DContext.Context
    ''' <summary>
    ''' Copied from App.Utilities.CATDatabase in Connect; the address search reads patterns and
    ''' values through it.
    ''' </summary>
    Friend Shared gCatDB As Database
    Friend Shared gObjectFactory As ObjectFactory
    ''' <summary>
    ''' Name of the CID node passed to ParameterConfig. It is read only on the first access of
    ''' ParameterConfig, because that property caches its object, so it must be changed before that
    ''' access to have any effect.
    ''' </summary>
    Public Property CID_ConfigNode As String = "XConfig"
    ''' <summary>
    ''' Name of the CID node passed to LanguageConfig.LoadFromCID; like CID_ConfigNode it is read
    ''' only once, when LanguageConfig is first built.
    ''' </summary>
    Public Property CID_LanguageNode As String = "XLanguage"
    ''' <summary>
    ''' Supplies the region names used throughout (Dactylogram, DactylogramSafeguard, MainEntityId,
    ''' CompanyCode, ReceiverSimple); the dactylogram methods treat an empty Dactylogram name as the
    ''' feature being switched off.
    ''' </summary>
    Public Shared Property FieldMapping As FieldMapping.CFieldMapping = Nothing
    ''' <summary>
    ''' Supplies the addressee table name and its simple, company-code and pattern columns for the
    ''' receiver searches.
    ''' </summary>
    Public Shared Property DatabaseMapping As DatabaseMapping.CDatabaseMapping = Nothing


    ''' <summary>
    ''' Delegates everything to Connect, so a fresh instance is ready for use as soon as it is
    ''' constructed.
    ''' </summary>
    Public Sub New(ByVal App As Controller, ByVal ObjectFactory As ObjectFactory, ByVal ContextEngine As Zendelor.AddIn.DContext.Context, ByVal FieldMapping As FieldMapping.CFieldMapping, ByVal DatabaseMapping As DatabaseMapping.CDatabaseMapping)
        Connect(App, ObjectFactory, ContextEngine, FieldMapping, DatabaseMapping)
    End Sub

    ''' <summary>
    ''' Rebinds the shared state; callable again later to point the core at another controller. The
    ''' order matters: SPCore.App is assigned before App.Utilities is read for gCatDB, and the
    ''' dactylogram helper is built last from the new objects.
    ''' </summary>
    Public Sub Connect(ByVal App As Controller, ByVal ObjectFactory As ObjectFactory, ByVal ContextEngine As Zendelor.AddIn.DContext.Context, ByVal FieldMapping As FieldMapping.CFieldMapping, ByVal DatabaseMapping As DatabaseMapping.CDatabaseMapping)
        SPCore.App = App
        gObjectFactory = ObjectFactory
        gContextEngine = ContextEngine
        ' App is dereferenced here, so passing Nothing as App throws at this point.
        gCatDB = App.Utilities.CATDatabase
        SPCore.FieldMapping = FieldMapping
        SPCore.DatabaseMapping = DatabaseMapping
        BoosterActivate = "CONFIGDEVELOPER"
        ' A new CDeepDactylogram is created on every Connect, so fingerprints loaded earlier
        ' through Dactylogram_LoadStoredFingerprints belong to the discarded instance and must be
        ' loaded again.
        mDeepDactylogram = New CDeepDactylogram(App, ObjectFactory, ContextEngine)
    End Sub

    ''' <summary>
    ''' Returns an upper-case two-letter language code. When App.Name is "Verify" and the verify
    ''' component exposes a LanguageID property, that LCID is turned into a CultureInfo, e.g. 1031
    ''' gives "de" and then "DE"; otherwise the current thread culture is used.
    ''' </summary>
    Public Function GetUILanguage() As String
        Dim lType As System.Type
        Dim lProperty As System.Reflection.PropertyInfo
        Dim lLangCode As Integer
        If App IsNot Nothing AndAlso App.Name = "Verify" Then
            lType = App.Component.ToVerify().GetType
            ' Looked up by reflection on the runtime type, so the code works whether or not the
            ' component's declared type exposes LanguageID.
            lProperty = lType.GetProperty("LanguageID")
            If lProperty IsNot Nothing Then
                lLangCode = CInt(lProperty.GetValue(App.Component.ToVerify(), Nothing))
                ' Only the CultureInfo construction is guarded: an LCID the framework does not
                ' know raises here and the method falls back to "EN" after logging. A failing CInt
                ' above is not caught.
                Try
                    Dim lCultureInfo As New System.Globalization.CultureInfo(lLangCode)
                    Return lCultureInfo.TwoLetterISOLanguageName.ToUpper()
                Catch ex As Exception
                    log_error("GetUILanguage", String.Format("Language code {0} recieved from Verify is invalid. 'EN' will be used as fallback.", lLangCode))
                    Return "EN"
                End Try
            Else
                ' The thread's CurrentCulture is used, not CurrentUICulture, for both fallbacks.
                Return UCase(Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName)
            End If
        Else
            Return UCase(Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName)
        End If
    End Function


    ''' <summary>
    ''' Same lookup as GetUILanguage, but the LanguageID value is returned unvalidated as an
    ''' integer; only GetUILanguage checks it by building a CultureInfo.
    ''' </summary>
    Public Function GetUI_LCID() As Integer
        Dim lType As System.Type
        Dim lProperty As System.Reflection.PropertyInfo
        If App IsNot Nothing AndAlso App.Name = "Verify" Then
            lType = App.Component.ToVerify().GetType
            lProperty = lType.GetProperty("LanguageID")
            If lProperty IsNot Nothing Then
                Return CInt(lProperty.GetValue(App.Component.ToVerify(), Nothing))
            Else
                Return Threading.Thread.CurrentThread.CurrentCulture.LCID
            End If
        Else
            Return Threading.Thread.CurrentThread.CurrentCulture.LCID
        End If
    End Function


    ''' <summary>
    ''' Detaches every handler of Project_CustomDebitorSearchEvent by removing the current backing
    ''' delegate until it is Nothing; afterwards FireProject_CustomDebitorSearchEvent returns False
    ''' and unknown receiver-search names are logged as errors.
    ''' </summary>
    Public Sub CleanUpEventHandlers()
        While Not IsNothing(Project_CustomDebitorSearchEventEvent)
            RemoveHandler Project_CustomDebitorSearchEvent, Project_CustomDebitorSearchEventEvent
        End While
    End Sub


    ''' <summary>
    ''' Empties a field and marks it as ignored without error and without alternatives; when
    ''' FieldName is not a region of Result nothing happens.
    ''' </summary>
    Public Sub ClearField2ValidField(ByVal Result As RID, ByVal FieldName As String)
        If Result.Regions.ItemExists(FieldName) Then
            With Result.Regions(FieldName).ToField()
                .Clear()
                .ErrorState = DRID.EError.eNoError
                .State = DRID.EState.eIgnored
                .Alternatives.Clear()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Copies the recognition item's geometry, text and page into the SimpleMatch; the single
    ''' Source.Line feeds both the common and the free-text line index, and RecoValue becomes
    ''' RawText while Value becomes Value.
    ''' </summary>
    Public Sub CopyIRecoItemToSimpleMatch(ByVal Source As DContext.IRecoItem, ByVal Destination As SimpleMatch)
        If Destination Is Nothing Then
            Destination = New SimpleMatch()
        End If

        Destination.BoundingBox = Source.BoundingBox
        Destination.CommonLineIndex = Source.Line
        Destination.FreetextLineIndex = Source.Line
        Destination.RawText = Source.RecoValue
        Destination.SheetIndex = Source.Page
        Destination.Value = Source.Value
    End Sub

    ''' <summary>
    ''' Tells whether the document class named like docResult has a designed region of that name,
    ''' either as a document region or on any of its pages. Returns False for a Nothing result, an
    ''' unknown document class or a region missing from the class template.
    ''' FindReceiverOrCompanyCode uses it to skip automatic search for designed target fields.
    ''' </summary>
    Public Function IsRegionDesigned(ByVal regionName As String, ByVal docResult As RID) As Boolean
        If docResult Is Nothing Then Return False
        If App.Config.CID.Documents.ItemExists(docResult.Name) AndAlso App.Config.CID.Documents(docResult.Name).Template.Regions.ItemExists(regionName) Then
            Dim doc As DCID.Document = App.Config.CID.Documents(docResult.Name)
            Dim region As DCID.RegionTemplateLink = doc.Template.Regions(regionName)
            ' A document region that is not in doc.Regions is not rejected here; it falls through
            ' to the page scan, which can still find it on a page.
            If region.IsDocumentRegion AndAlso doc.Regions.ItemExists(regionName) Then
                Return True
            Else
                For Each page As DCID.Page In doc.Pages
                    If page.Regions.ItemExists(regionName) Then
                        Return True
                    End If
                Next
            End If
            Return False
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes a message under source eBooster only when BoosterDebugModus is on or the caller
    ''' forces it with LogItEveryTime, so routine diagnostics cost nothing outside debug mode.
    ''' LogType defaults to debug.
    ''' </summary>
    Friend Shared Sub LogMessage(ByVal fname As String, ByVal msg As String, Optional ByVal LogItEveryTime As Boolean = False, Optional ByVal LogType As ELogMsgCategory = ELogMsgCategory.eLogDebug)
        If BoosterDebugModus Or LogItEveryTime Then
            App.LogMessage(ELogMsgSource.eBooster, LogType, "SPCore", fname, msg, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Always logs, regardless of debug mode, with category error.
    ''' </summary>
    Friend Shared Sub log_error(ByVal FunctionName As String, ByVal msg As String)
        App.LogMessage(ELogMsgSource.eBooster, ELogMsgCategory.eLogError, "SPCore", FunctionName, msg, Nothing)
    End Sub

    ''' <summary>
    ''' Unlike LogMessage this always logs, even when BoosterDebugModus is off.
    ''' </summary>
    Friend Shared Sub log_debug(ByVal FunctionName As String, ByVal msg As String)
        App.LogMessage(ELogMsgSource.eBooster, ELogMsgCategory.eLogDebug, "SPCore", FunctionName, msg, Nothing)
    End Sub

#Region "CPropertyContainer"
    ''' <summary>
    ''' Reads a batch-level property from the UnregisteredProperties container of the
    ''' CPropertyContainer singleton, handing DefaultValue down to it. The pre-set default is only
    ''' the function's result if the container call returns without raising.
    ''' </summary>
    Public Function LoadDocModelBatchProperty(PropertyName As String, DefaultValue As String) As String
        Try
            LoadDocModelBatchProperty = DefaultValue

            Dim PropCont As CPropertyContainer = CPropertyContainer.GetInstance
            LoadDocModelBatchProperty = PropCont.LoadDocModelBatchProperty(ePropertyContainer.UnregisteredProperties, PropertyName, DefaultValue)

        Catch ex As Exception
            ' Every wrapper in this class rethrows as ApplicationException with the original as
            ' inner exception; when the caught exception itself had an inner exception, its stack
            ' trace is also appended to the message text.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Document-level counterpart of LoadDocModelBatchProperty: the value is read for the given
    ''' SuperDoc from the UnregisteredProperties container.
    ''' </summary>
    Public Function LoadDocModelProperty(ByVal Superdoc As Zendelor.AddIn.DCore.SuperDoc, PropertyName As String, DefaultValue As String) As String
        Try
            LoadDocModelProperty = DefaultValue

            Dim PropCont As CPropertyContainer = CPropertyContainer.GetInstance
            LoadDocModelProperty = PropCont.LoadDocModelProperty(Superdoc, ePropertyContainer.UnregisteredProperties, PropertyName, DefaultValue)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function


    ''' <summary>
    ''' Stores StoreValue for the SuperDoc in the UnregisteredProperties container; ClearIfEmpty,
    ''' True by default, is handed down unchanged and the Boolean reported by the container is
    ''' returned.
    ''' </summary>
    Public Function SaveDocModelProperty(ByVal Superdoc As Zendelor.AddIn.DCore.SuperDoc, PropertyName As String, StoreValue As String, Optional ClearIfEmpty As Boolean = True) As Boolean
        Try
            SaveDocModelProperty = False

            Dim PropCont As CPropertyContainer = CPropertyContainer.GetInstance
            SaveDocModelProperty = PropCont.SaveDocModelProperty(Superdoc, ePropertyContainer.UnregisteredProperties, PropertyName, StoreValue, ClearIfEmpty)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try

    End Function

#End Region

#Region "CPropertyContainer needed for ANO"
    ''' <summary>
    ''' Same as LoadDocModelBatchProperty but against the SPAP container, so values here are kept
    ''' apart from the unregistered properties.
    ''' </summary>
    Public Function LoadDocModelSPAPBatchProperty(PropertyName As String, DefaultValue As String) As String
        Try
            LoadDocModelSPAPBatchProperty = DefaultValue

            Dim PropCont As CPropertyContainer = CPropertyContainer.GetInstance
            LoadDocModelSPAPBatchProperty = PropCont.LoadDocModelBatchProperty(ePropertyContainer.SPAP, PropertyName, DefaultValue)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' SPAP-container counterpart of LoadDocModelProperty for one SuperDoc.
    ''' </summary>
    Public Function LoadDocModelSPAPProperty(ByVal Superdoc As Zendelor.AddIn.DCore.SuperDoc, PropertyName As String, DefaultValue As String) As String
        Try
            LoadDocModelSPAPProperty = DefaultValue

            Dim PropCont As CPropertyContainer = CPropertyContainer.GetInstance
            LoadDocModelSPAPProperty = PropCont.LoadDocModelProperty(Superdoc, ePropertyContainer.SPAP, PropertyName, DefaultValue)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function


    ''' <summary>
    ''' SPAP-container counterpart of SaveDocModelProperty; ClearIfEmpty is passed through
    ''' unchanged.
    ''' </summary>
    Public Function SaveDocModelSPAPProperty(ByVal Superdoc As Zendelor.AddIn.DCore.SuperDoc, PropertyName As String, StoreValue As String, Optional ClearIfEmpty As Boolean = True) As Boolean
        Try
            SaveDocModelSPAPProperty = False

            Dim PropCont As CPropertyContainer = CPropertyContainer.GetInstance
            SaveDocModelSPAPProperty = PropCont.SaveDocModelProperty(Superdoc, ePropertyContainer.SPAP, PropertyName, StoreValue, ClearIfEmpty)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try

    End Function
#End Region

    ''' <summary>
    ''' Field overload: which Row_GetRegion runs is decided by the declared type of the caller's
    ''' ByRef variable. It finds the region through the Region overload and succeeds only when its
    ''' RegionType is eField; on any miss Region is set to Nothing and False is returned.
    ''' </summary>
    Public Function Row_GetRegion(ByVal Result As DRID.Row, RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Dim wRegion As Zendelor.AddIn.DRID.Region = Nothing
            ' wRegion is declared as Region so that this call binds to the generic overload below
            ' instead of recursing into itself.
            If Row_GetRegion(Result, RegionName, wRegion) Then
                If wRegion.RegionType = DRID.ERegionType.eField Then
                    Region = Result.Regions(RegionName).ToField
                    Return True
                Else
                    Region = Nothing
                    Return False
                End If
            Else
                Region = Nothing
                Return False
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Generic lookup by name in a table row; returns True and the region when it exists, otherwise
    ''' False with Region set to Nothing.
    ''' </summary>
    Public Function Row_GetRegion(ByVal Result As DRID.Row, RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Region) As Boolean
        Try
            If Result.Regions.ItemExists(RegionName) Then
                Region = Result.Regions(RegionName)
                Return True
            Else
                Region = Nothing
                Return False
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Field overload for a whole RID, with the same rules as the row version: found and of type
    ''' eField gives True, anything else gives False and Nothing.
    ''' </summary>
    Public Function Result_GetRegion(ByVal Result As RID, RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Field) As Boolean
        Try
            Dim wRegion As Zendelor.AddIn.DRID.Region = Nothing
            If Result_GetRegion(Result, RegionName, wRegion) Then
                If wRegion.RegionType = DRID.ERegionType.eField Then
                    Region = Result.Regions(RegionName).ToField
                    Return True
                Else
                    Region = Nothing
                    Return False
                End If
            Else
                Region = Nothing
                Return False
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Table overload: succeeds only when the named region is a table region (eTableRegion) and
    ''' returns it through ToTable.
    ''' </summary>
    Public Function Result_GetRegion(ByVal Result As RID, RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Table) As Boolean
        Try
            Dim wRegion As Zendelor.AddIn.DRID.Region = Nothing
            If Result_GetRegion(Result, RegionName, wRegion) Then
                If wRegion.RegionType = DRID.ERegionType.eTableRegion Then
                    Region = Result.Regions(RegionName).ToTable
                    Return True
                Else
                    Region = Nothing
                    Return False
                End If
            Else
                Region = Nothing
                Return False
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function


    ''' <summary>
    ''' Generic RID lookup that the typed overloads build on; no type check is made here.
    ''' </summary>
    Public Function Result_GetRegion(ByVal Result As RID, RegionName As String, ByRef Region As Zendelor.AddIn.DRID.Region) As Boolean
        Try
            If Result.Regions.ItemExists(RegionName) Then
                Region = Result.Regions(RegionName)
                Return True
            Else
                Region = Nothing
                Return False
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    'return true if something changed
    Public Function Result_Region_Update(ByVal Field As Zendelor.AddIn.DRID.Field, Value As String) As Boolean
        ' Returns True only when the text actually changed, e.g. field text "12" and Value "12"
        ' gives False without writing; a Nothing field also gives False.
        Try
            Result_Region_Update = False
            ' Not applies to the whole comparison, so the write happens only when the current text
            ' differs from Value.
            If Not IsNothing(Field) AndAlso Not Field.Value.Text = Value Then
                Field.Value.Text = Value
                Result_Region_Update = True
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Resets every region of the row as a field: empty text, state eReadyToUse and a cleared value
    ''' bounding box. Alternatives are left in place, unlike ClearField2ValidField, which also sets
    ''' the state to eIgnored.
    ''' </summary>
    Public Sub ClearRowRegions(ByVal Row As Zendelor.AddIn.DRID.Row)
        Try
            For Each curRegion As Zendelor.AddIn.DRID.Region In Row.Regions
                Dim Field As Zendelor.AddIn.DRID.Field = curRegion.ToField
                Field.Value.Text = ""
                Field.State = Zendelor.AddIn.DRID.EState.eReadyToUse
                Field.Value.BoundingBox.Clear()
            Next

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Returns the cell field at RowIndex and ColumnName of the named table, or Nothing when the
    ''' table, the row or the column is missing. Only a missing table is logged, and only in debug
    ''' mode through LogMessage.
    ''' </summary>
    Public Function Result_GetTableCell(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal TableName As String, ByVal RowIndex As Integer, ByVal ColumnName As String) As Zendelor.AddIn.DRID.Field
        Try
            If Result.Regions.ItemExists(TableName) Then
                Dim Table As Zendelor.AddIn.DRID.Table = Result.Regions(TableName).ToTable
                ' Valid rows are 0 to Count - 1; with 3 rows, index 3 or -1 gives Nothing.
                If Table.Rows.Count > RowIndex And RowIndex >= 0 Then
                    Dim Row As Zendelor.AddIn.DRID.Row = Table.Rows(RowIndex)
                    If Row.Regions.ItemExists(ColumnName) Then
                        Return Row.Regions(ColumnName).ToField
                    Else
                        Return Nothing
                    End If
                Else
                    Return Nothing
                End If
            Else
                LogMessage("GetSafeTableCell", " Table " & TableName & " does not exist!")
                Return Nothing
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Converts text of an amount or number region to a Double. Conversion happens only when
    ''' CheckRegionBuiltins returns -1 for the text; otherwise Output is left untouched and False is
    ''' returned, as for every other region type.
    ''' </summary>
    Public Function GetVariantFromNumRegionContent(ByVal RegionType As DCID.ERegionType, ByVal Input As String, ByRef Output As Double) As Boolean
        Try
            GetVariantFromNumRegionContent = False

            Select Case RegionType
                Case DCID.ERegionType.eAmountField
                    If App.Utilities.CheckRegionBuiltins(RegionType, Input) = -1 Then
                        ' Amounts go through VariantFromAmount and CDec before being stored in the
                        ' Double output; number fields use VariantFromDecimal and CDbl.
                        Output = CDec(App.Utilities.VariantFromAmount(Input))
                        Return True
                    End If

                Case DCID.ERegionType.eNumberField
                    If App.Utilities.CheckRegionBuiltins(RegionType, Input) = -1 Then
                        Output = CDbl(App.Utilities.VariantFromDecimal(Input))
                        Return True
                    End If

            End Select

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If

        End Try
    End Function

    ''' <summary>
    ''' Shortcut that reads the field's region type from its name and converts its current text.
    ''' </summary>
    Public Function GetVariantFromField(ByVal Field As DRID.Field) As Double
        Return GetVariantFromJalnevoFormat(Field.Name, Field.Value.Text)
    End Function

    ''' <summary>
    ''' Looks up the region template by field name and converts the content; any region type other
    ''' than amount or number raises. When the builtin check rejects the text, the result stays 0.0,
    ''' so a caller cannot tell a rejected value from a real zero.
    ''' </summary>
    Public Function GetVariantFromJalnevoFormat(ByVal FieldName As String, ByVal FieldContent As String) As Double
        Dim [Variant] As Double = 0.0
        Dim RegionType As DCID.ERegionType = App.Config.CID.RegionTemplates(FieldName).RegionType

        Select Case RegionType
            Case DCID.ERegionType.eAmountField, DCID.ERegionType.eNumberField
                GetVariantFromNumRegionContent(RegionType, FieldContent, [Variant])
            Case Else
                Throw New Exception("GetVariantFromJalnevoFormat: Invalid regiontype " & RegionType.ToString & ". RegionName: " & FieldName)
        End Select

        Return [Variant]
    End Function

    ''' <summary>
    ''' Reverse of GetVariantFromJalnevoFormat: amount templates use AmountFromVariant, number
    ''' templates DecimalFromVariant with 0 as the second argument, and every other type falls back
    ''' to Double.ToString in the current culture.
    ''' </summary>
    Public Function GetJalnevoFormatFromVariant(ByVal Value As Double, ByVal FieldName As String) As String
        Select Case App.Config.CID.RegionTemplates(FieldName).RegionType
            Case DCID.ERegionType.eAmountField
                Return App.Utilities.AmountFromVariant(Value)

            Case DCID.ERegionType.eNumberField
                Return App.Utilities.DecimalFromVariant(Value, 0)

            Case Else
                Return Value.ToString
        End Select
    End Function

    ''' <summary>
    ''' Applies the same sheet index and side to every region of the row, each treated as a field.
    ''' </summary>
    Public Sub SetRowSheetRef(ByVal Row As DRID.Row, ByVal SheetIndex As Integer, ByVal SheetSide As DRID.ESheetSide)
        Try
            For Each curRegion As Zendelor.AddIn.DRID.Region In Row.Regions
                Dim Field As Zendelor.AddIn.DRID.Field = curRegion.ToField
                Field.SetSheetRef(SheetIndex, SheetSide)
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

#Region "DACTYLOGRAM"
    Private Const UserTableDactylogram As String = "Dactylogram"
    ''' <summary>
    ''' Raised before the default training-id lookup; a handler that sets m_Changed supplies the id
    ''' through TrainingId and replaces reading the main-entity field.
    ''' </summary>
    Public Event GetDactylogramIdEvent As GetDactylogramIdEventHandler
    ''' <summary>
    ''' When any handler is attached it fully replaces the default write of a matched dactylogram id
    ''' into the main-entity field.
    ''' </summary>
    Public Event SetDactylogramIdEvent As SetDactylogramIdEventHandler
    ''' <summary>
    ''' Created by Connect, so it is non-Nothing after construction; the Nothing checks below only
    ''' guard calls made before that.
    ''' </summary>
    Private mDeepDactylogram As CDeepDactylogram = Nothing
    ''' <summary>
    ''' Forwards the minimum length to the dactylogram helper; there is no getter, and a value set
    ''' before the helper exists is dropped.
    ''' </summary>
    Public WriteOnly Property MinDactylogramLength() As Integer
        Set(value As Integer)
            If Not mDeepDactylogram Is Nothing Then mDeepDactylogram.m_MinDactylogramLength = value
        End Set
    End Property
    ''' <summary>
    ''' Makes the dactylogram and safeguard fields editable in the verify edit view and moves the
    ''' navigator to the dactylogram field. It does nothing when no dactylogram field is mapped or
    ''' no verify document is open.
    ''' </summary>
    Public Sub ActivateDactylogramField()
        If FieldMapping.Dactylogram = "" Then Exit Sub
        Dim lVerify As Verify.VerifyCore = App.Component.ToVerify
        Dim Result As RID = Nothing
        If Not lVerify Is Nothing AndAlso Not lVerify.CurrentDocument Is Nothing Then Result = lVerify.CurrentDocument.Result
        If Not lVerify Is Nothing And Not Result Is Nothing Then
            If lVerify.EditView.ItemExists(FieldMapping.Dactylogram) Then lVerify.EditView.Item(FieldMapping.Dactylogram).ReadOnly = False
            If lVerify.EditView.ItemExists(FieldMapping.DactylogramSafeguard) Then lVerify.EditView.Item(FieldMapping.DactylogramSafeguard).ReadOnly = False
            ' Assumes the mapped dactylogram region exists in the current result; the edit-view
            ' checks above do not cover this lookup.
            lVerify.Navigator.SetActiveField(Result.Regions.Item(FieldMapping.Dactylogram))
        End If
    End Sub
    Public Sub Dactylogram_LoadStoredFingerprints()
        ' Needs to run after each Connect, since Connect creates a new helper without stored
        ' fingerprints.
        If Not mDeepDactylogram Is Nothing Then mDeepDactylogram.OnJobLoad_LoadStoredFingerprints()
    End Sub
    ''' <summary>
    ''' Trains a new dactylogram for the current main entity. Returns False when the feature is
    ''' unmapped or an input is Nothing; when no training id can be formed, msg becomes
    ''' msgMainEntityIdInvalid. Otherwise the helper receives the dactylogram field, the safeguard
    ''' field or Nothing when that region is absent, and the remaining messages, and fills msg
    ''' itself.
    ''' </summary>
    Public Function AddDactylogram(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal mainEntityIdAcceptLeadingZeros As Boolean,
                                    ByVal msgMainEntityIdInvalid As String, ByVal msgInsufficient As String, ByVal msgSG_NoBBox As String,
                                    ByVal msgDacTrained As String, ByVal msgSGDacTrained As String, ByRef msg As String) As Boolean
        If FieldMapping.Dactylogram = "" Then Return False
        If SuperDoc Is Nothing OrElse Result Is Nothing Then Return False
        Dim TrainingId As String = DactylogramGetTrainingsId(SuperDoc, Result, mainEntityIdAcceptLeadingZeros)
        If TrainingId <> "" Then
            Return mDeepDactylogram.Verify_AddDactylogram(SuperDoc, Result, TrainingId, Result.Regions.Item(FieldMapping.Dactylogram).ToField,
                                                           If(Result.Regions.ItemExists(FieldMapping.DactylogramSafeguard), Result.Regions.Item(FieldMapping.DactylogramSafeguard).ToField, Nothing),
                                                          msgInsufficient, msgSG_NoBBox, msgDacTrained, msgSGDacTrained, msg)
        Else
            msg = msgMainEntityIdInvalid
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns -1 when the feature is unmapped, which keeps "switched off" apart from a real count
    ''' of 0; the count may be limited to the current main entity's training id.
    ''' </summary>
    Public Function DactylogramCount(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal OnlyCurrentMainEntity As Boolean, ByVal MainEntityIdAcceptLeadingZeros As Boolean) As Integer
        If FieldMapping.Dactylogram = "" Then Return -1
        Return mDeepDactylogram.Verify_CountDactylograms(SuperDoc, Result, OnlyCurrentMainEntity, DactylogramGetTrainingsId(SuperDoc, Result, MainEntityIdAcceptLeadingZeros))
    End Function
    ''' <summary>
    ''' Deletes stored dactylograms, either all or only those of the current main entity's training
    ''' id; returns False when the feature is unmapped.
    ''' </summary>
    Public Function DeleteDactylograms(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal OnlyCurrentMainEntity As Boolean, ByVal MainEntityIdAcceptLeadingZeros As Boolean) As Boolean
        If FieldMapping.Dactylogram = "" Then Return False
        Return mDeepDactylogram.Verify_DeleteDactylograms(SuperDoc, Result, OnlyCurrentMainEntity, DactylogramGetTrainingsId(SuperDoc, Result, MainEntityIdAcceptLeadingZeros))
    End Function
    ''' <summary>
    ''' Passes this instance together with the main-entity field name and the two region names to
    ''' the helper's matching.
    ''' </summary>
    Public Sub MatchDactylogram(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal DactylogramRegion As String, ByVal SafeguardRegion As String)
        mDeepDactylogram.MatchIt(SuperDoc, Result, Me, FieldMapping.MainEntityId, DactylogramRegion, SafeguardRegion)
    End Sub
    ''' <summary>
    ''' Resolves the training id: an attached GetDactylogramIdEvent handler wins when it sets
    ''' m_Changed; otherwise the main-entity field text is used, with leading zeros stripped unless
    ''' they are accepted. For example "000123" becomes "123", while "000" becomes "". Returns ""
    ''' when the main-entity region is missing or the class data or result is Nothing.
    ''' </summary>
    Friend Function DactylogramGetTrainingsId(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal mainEntityIdAcceptLeadingZeros As Boolean) As String
        DactylogramGetTrainingsId = ""
        Dim ClassData As DCore.Document = SuperDoc.ClassData.ToDocument
        If ClassData Is Nothing Or Result Is Nothing Then Return ""
        If Not FireGetDactylogramIdEvent(SuperDoc, Result, DactylogramGetTrainingsId) Then
            If Result.Regions.ItemExists(FieldMapping.MainEntityId) Then
                If mainEntityIdAcceptLeadingZeros Then
                    DactylogramGetTrainingsId = Result.Regions.Item(FieldMapping.MainEntityId).ToField.Value.Text
                Else
                    ' TrimStart removes only leading "0" characters, so inner and trailing zeros
                    ' stay, e.g. "0100" gives "100".
                    DactylogramGetTrainingsId = Result.Regions.Item(FieldMapping.MainEntityId).ToField.Value.Text.TrimStart("0"c)
                End If
            Else
                DactylogramGetTrainingsId = ""
                Exit Function
            End If
        End If
    End Function
    ''' <summary>
    ''' Writes a matched id into the result. With a SetDactylogramIdEvent handler attached, that
    ''' handler does all the work; otherwise the id is added as a new alternative of the main-entity
    ''' field, leaving its current value untouched.
    ''' </summary>
    Friend Sub SetDactylogramId(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal DactylogramId As String, ByVal Top As Integer, ByVal Left As Integer, ByVal Bottom As Integer, ByVal Right As Integer, SheetIndex As Integer)
        If Not FireSetDactylogramIdEvent(SuperDoc, Result, DactylogramId, Top, Left, Bottom, Right, SheetIndex) Then
            If Result.Regions.ItemExists(FieldMapping.MainEntityId) Then
                Dim Field As DRID.Field = Result.Regions.Item(FieldMapping.MainEntityId).ToField
                Dim Value As DRID.Value = Field.Alternatives.Create(-1)
                ' The parameters arrive as Top, Left, Bottom, Right, but SetCoordinates takes
                ' Left, Top, Right, Bottom, hence the reordering.
                Value.BoundingBox.SetCoordinates(Left, Top, Right, Bottom)
                Value.SetSheetRef(SheetIndex, DRID.ESheetSide.eUndefined)
                Value.Text = DactylogramId
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when a handler is attached and it flagged m_Changed; then TrainingId
    ''' receives the handler's id. The event is raised with Nothing as sender.
    ''' </summary>
    Friend Function FireGetDactylogramIdEvent(ByVal superdoc As SuperDoc, ByVal Result As DRID.RID, ByRef TrainingId As String) As Boolean
        If Not IsNothing(GetDactylogramIdEventEvent) Then
            Dim e As New GetTrainingIdArgs(superdoc, Result)
            RaiseEvent GetDactylogramIdEvent(Nothing, e)
            If e.m_Changed Then
                TrainingId = e.TrainingId
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns True whenever a handler is attached, whatever the handler did, so SetDactylogramId
    ''' then skips its default write.
    ''' </summary>
    Friend Function FireSetDactylogramIdEvent(ByVal superdoc As SuperDoc, ByVal Result As DRID.RID, ByVal DactylogramId As String, ByVal Top As Integer, ByVal Left As Integer, ByVal Bottom As Integer, ByVal Right As Integer, SheetIndex As Integer) As Boolean
        If Not IsNothing(SetDactylogramIdEventEvent) Then
            Dim e As New SetDactylogramIdArgs(superdoc, Result, DactylogramId, Top, Left, Bottom, Right, SheetIndex)
            RaiseEvent SetDactylogramIdEvent(Nothing, e)
            Return True
        End If
        Return False
    End Function
#End Region

#Region "SPAP Verify on Archive update"
    ''' <summary>
    ''' Serializes the SuperDoc with the ten listed include items into a formatted XML DGraph, turns
    ''' its buffer into a string with UTF8ToString and returns that string; the intermediate steps
    ''' are logged at debug level.
    ''' </summary>
    Public Function OnPrepareParamClientOut(ByVal SuperDoc As SuperDoc) As String
        log_debug("SPCore.OnPrepareParamClientOut", "enter")
        Dim Result As RID = SuperDoc.ClassData.ToDocument.Result
        log_debug("SPCore.OnPrepareParamClientOut", "doc type " & Result.Name & " " & CStr(Result.Sheets.Count) & " sheets")
        ' The entries carry a numeric prefix and a colon before the item name; they are handed to
        ' SerializeDocument as given.
        Dim IncludeItems As Object() = New Object(9) {"1:SPAPDocument", "1:Result", "1:UnregisteredProperties", "0:FScanImage", "0:FResult", "0:FFingerprint",
                                                       "0:FFreeText", "0:FRecoResult", "0:SPAPPage", "0:UnregisteredProperties"}
        log_debug("SPCore.OnPrepareParamClientOut", "serialize docs")
        Dim Parameter As DGraph = App.SerializeDocument(SuperDoc, True, IncludeItems)
        Parameter.WriteFormattedXML = True
        Dim buffer As Byte() = Parameter.SaveToXMLBuffer
        Dim xmlStringData As String = App.Utilities.UTF8ToString(buffer)
        log_debug("SPCore.OnPrepareParamClientOut", "docs serialized, buflen=" + buffer.Length().ToString + " xmlStringData=" + xmlStringData.Substring(0, 100))
        log_debug("SPCore.OnPrepareParamClientOut", "")
        log_debug("SPCore.OnPrepareParamClientOut", "leaving")
        Return xmlStringData
    End Function
#End Region

#Region "API functions 1-n"

    'Purpose: apply a SearchResult to a field of a RID
    Public Sub ApplySearchResultToField(ByVal searchResult As SearchResult, ByVal docResult As RID, ByVal fieldName As String, ByVal onlyAlts As Boolean)
        ' A Nothing search result, a Nothing docResult or a missing field leaves the RID
        ' unchanged.
        If searchResult IsNot Nothing Then
            If docResult Is Nothing Then Exit Sub
            If Not docResult.Regions.ItemExists(fieldName) Then Exit Sub

            Dim region As DRID.Field = docResult.Regions.Item(fieldName).ToField
            ' The main value is written when the search has no alternatives or when onlyAlts is
            ' False, and only when its bounding box is not empty; with onlyAlts True and, say, 2
            ' alternatives, only those 2 are appended.
            If (searchResult.Alternatives.Count = 0) Or Not onlyAlts Then
                If Not searchResult.BoundingBox.IsEmpty Then
                    region.BoundingBox.SetCoordinates(searchResult.BoundingBox.Left, searchResult.BoundingBox.Top, searchResult.BoundingBox.Right, searchResult.BoundingBox.Bottom)
                    region.SheetIndex = searchResult.SheetIndex
                    region.Value.Text = searchResult.Value
                End If
            End If

            ' Alternatives are appended with Create(-1) next to the ones already present, so
            ' calling this twice for the same field adds the same candidates twice.
            For Each match As SimpleMatch In searchResult.Alternatives
                Dim value As DRID.Value = region.Alternatives.Create(-1)
                value.BoundingBox.SetCoordinates(match.BoundingBox.Left, match.BoundingBox.Top, match.BoundingBox.Right, match.BoundingBox.Bottom)
                value.SheetIndex = match.SheetIndex
                value.Text = match.Value
            Next
        End If
    End Sub


    ''' <summary>
    ''' Simple pairing of values with keys: only a position mask is applied, with no row or distance
    ''' limits. A key without alternatives yields its nearest value as the main fields; a key with
    ''' alternatives yields one nearest value per alternative, and empty matches are dropped.
    ''' </summary>
    Public Function SimpleMatchValuesToKeys(ByVal KeyResult As SearchResult, ByVal ValueResult As SearchResult, Optional ByVal ValuePos As EKVS_Position = EKVS_Position.Everywhere) As SearchResult
        SimpleMatchValuesToKeys = New SearchResult

        ' When the key has alternatives, the main fields of the returned SearchResult are never
        ' filled here.
        If KeyResult.Alternatives.Count = 0 Then
            If Not KeyResult.BoundingBox.IsEmpty Then
                Dim nearestValue As SimpleMatch = GetNearestValue(KeyResult, ValueResult, ValuePos)
                SimpleMatchValuesToKeys.BoundingBox = nearestValue.BoundingBox
                SimpleMatchValuesToKeys.Deviation = nearestValue.Deviation
                SimpleMatchValuesToKeys.CommonLineIndex = nearestValue.CommonLineIndex
                SimpleMatchValuesToKeys.FreetextLineIndex = nearestValue.FreetextLineIndex
                SimpleMatchValuesToKeys.Index = nearestValue.Index
                SimpleMatchValuesToKeys.RawText = nearestValue.RawText
                SimpleMatchValuesToKeys.RowId = nearestValue.RowId
                SimpleMatchValuesToKeys.SheetIndex = nearestValue.SheetIndex
                SimpleMatchValuesToKeys.StrategyId = nearestValue.StrategyId
                SimpleMatchValuesToKeys.Value = nearestValue.Value
            End If
        End If

        For Each alt As SimpleMatch In KeyResult.Alternatives
            Dim nearestValue As SimpleMatch = GetNearestValue(alt, ValueResult, ValuePos)
            If Not nearestValue.IsEmpty Then SimpleMatchValuesToKeys.Alternatives.Add(nearestValue)
        Next
    End Function

    ''' <summary>
    ''' Pairs values with keys under row and distance limits, then lets ResultMode pick one
    ''' alternative as the main value. The parallel lists are created by GetMatch only for keys with
    ''' alternatives, which is why selection is guarded by that count.
    ''' </summary>
    Public Function MatchValuesToKeys(ByVal KeyResult As SearchResult, ByVal ValueResult As SearchResult, ByVal FixOverlapRegExp As String, Optional ByVal ResultMode As EKVS_ResultMode = EKVS_ResultMode.None, Optional ByVal MaxRowDifference As Integer = 2, Optional ByVal MaxDistance As Double = 10000, Optional ByVal AllowedPositionsTopLeft As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsBottomLeft As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsBottomRight As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsTopRight As EKVS_Position = EKVS_Position.Everywhere) As SearchResult
        Dim distances As List(Of Double) = Nothing
        Dim keyLineIndices As List(Of Integer) = Nothing
        Dim keyDeviations As List(Of Double) = Nothing
        Dim result As SearchResult = GetMatch(KeyResult, ValueResult, distances, keyLineIndices, keyDeviations, FixOverlapRegExp, MaxRowDifference, MaxDistance, AllowedPositionsTopLeft, AllowedPositionsBottomLeft, AllowedPositionsBottomRight, AllowedPositionsTopRight)
        If (KeyResult.Alternatives.Count > 0) AndAlso (result.Alternatives.Count > 0) Then
            SelectMatchAlternative(result, ResultMode, distances, keyLineIndices, keyDeviations)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Copies every field of a match into the main fields of a SearchResult, rebuilding the
    ''' bounding box from its four edges.
    ''' </summary>
    Private Sub CopySimpleMatchToSearchResult(ByVal result As SearchResult, ByVal value As SimpleMatch)
        result.BoundingBox = Drawing.Rectangle.FromLTRB(value.BoundingBox.Left, value.BoundingBox.Top, value.BoundingBox.Right, value.BoundingBox.Bottom)
        result.Deviation = value.Deviation
        result.CommonLineIndex = value.CommonLineIndex
        result.FreetextLineIndex = value.FreetextLineIndex
        result.Index = value.Index
        result.RawText = value.RawText
        result.RowId = value.RowId
        result.SheetIndex = value.SheetIndex
        result.StrategyId = value.StrategyId
        result.Value = value.Value
    End Sub

    Private Function GetMatch(ByVal KeyResult As SearchResult, ByVal ValueResult As SearchResult, ByRef distances As List(Of Double), ByRef keyLineIndices As List(Of Integer), ByRef keyDeviations As List(Of Double), ByVal FixOverlapRegExp As String, Optional ByVal MaxRowDifference As Integer = 2, Optional ByVal MaxDistance As Double = 10000, Optional ByVal AllowedPositionsTopLeft As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsBottomLeft As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsBottomRight As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsTopRight As EKVS_Position = EKVS_Position.Everywhere) As SearchResult
        Dim result As New SearchResult

        If KeyResult.Alternatives.Count = 0 Then
            If Not KeyResult.BoundingBox.IsEmpty Then
                Dim SquaredDist As Double = 0.0
                Dim nearestValue As SimpleMatch = GetNearestValue(KeyResult, ValueResult, AllowedPositionsTopLeft, AllowedPositionsBottomLeft, AllowedPositionsBottomRight, AllowedPositionsTopRight, FixOverlapRegExp, SquaredDist)
                ' The distance test takes the square root because GetNearestValue reports squared
                ' distances, while MaxDistance is a plain length.
                If (Not nearestValue.IsEmpty) AndAlso (Math.Abs(nearestValue.CommonLineIndex - KeyResult.CommonLineIndex) <= MaxRowDifference) AndAlso (Math.Sqrt(SquaredDist) <= MaxDistance) Then
                    CopySimpleMatchToSearchResult(result, nearestValue)
                End If
            End If
        End If

        ' The lists stay Nothing for keys without alternatives; callers must not touch them in
        ' that case.
        If KeyResult.Alternatives.Count > 0 Then
            distances = New List(Of Double)(KeyResult.Alternatives.Count)
            keyLineIndices = New List(Of Integer)(KeyResult.Alternatives.Count)
            keyDeviations = New List(Of Double)(KeyResult.Alternatives.Count)

            For Each alt As SimpleMatch In KeyResult.Alternatives
                Dim SquaredDist As Double = 0.0
                Dim nearestValue As SimpleMatch = GetNearestValue(alt, ValueResult, AllowedPositionsTopLeft, AllowedPositionsBottomLeft, AllowedPositionsBottomRight, AllowedPositionsTopRight, FixOverlapRegExp, SquaredDist)
                If (Not nearestValue.IsEmpty) AndAlso (Math.Abs(nearestValue.CommonLineIndex - alt.CommonLineIndex) <= MaxRowDifference) AndAlso (Math.Sqrt(SquaredDist) <= MaxDistance) Then
                    result.Alternatives.Add(nearestValue)
                    ' All three lists get an entry only when the alternative is accepted, so entry
                    ' i always describes result.Alternatives(i).
                    distances.Add(SquaredDist)
                    keyLineIndices.Add(alt.CommonLineIndex)
                    keyDeviations.Add(alt.Deviation)
                End If
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Copies one alternative into the main fields. SelectFirst and SelectLast take the ends of the
    ''' list. SelectBest prefers any alternative on the key's own line, weighted distance + 100 ×
    ''' (key deviation + value deviation); other-line alternatives weigh (line gap + 1) × distance
    ''' plus the same deviation term and count only while no same-line alternative has been seen.
    ''' </summary>
    Private Sub SelectMatchAlternative(ByVal result As SearchResult, ByVal ResultMode As EKVS_ResultMode, ByVal distances As List(Of Double), ByVal keyLineIndices As List(Of Integer), ByVal keyDeviations As List(Of Double))
        Select Case ResultMode
            Case EKVS_ResultMode.SelectFirst
                CopySimpleMatchToSearchResult(result, result.Alternatives(0))

            Case EKVS_ResultMode.SelectLast
                CopySimpleMatchToSearchResult(result, result.Alternatives(result.Alternatives.Count - 1))

            Case EKVS_ResultMode.SelectBest
                Dim bestLineDiff As Double = Double.MaxValue
                Dim bestLineDist As Double = Double.MaxValue
                Dim bestLineDiffIdx As Integer = 0
                Dim bestLineDistIdx As Integer = -1

                ' Example: alternative 0 on the next line at distance 50 with no deviation weighs
                ' 2 × 50 = 100; alternative 1 on the same line at distance 300 with deviations 0.1
                ' and 0.1 weighs 300 + 20 = 320. Alternative 1 still wins, because a same-line hit
                ' always beats other lines.
                For Idx As Integer = 0 To (result.Alternatives.Count - 1) Step 1
                    Dim alt As SimpleMatch = result.Alternatives(Idx)
                    If alt.CommonLineIndex = keyLineIndices(Idx) Then
                        Dim Weight As Double = Math.Sqrt(distances(Idx)) + (100 * (keyDeviations(Idx) + alt.Deviation))
                        If Weight < bestLineDist Then
                            bestLineDist = Weight
                            bestLineDistIdx = Idx
                        End If
                    ElseIf bestLineDistIdx < 0 Then
                        Dim Weight As Double = ((Math.Abs(alt.CommonLineIndex - keyLineIndices(Idx)) + 1) * Math.Sqrt(distances(Idx))) + (100 * (keyDeviations(Idx) + alt.Deviation))
                        If Weight < bestLineDiff Then
                            bestLineDiff = Weight
                            bestLineDiffIdx = Idx
                        End If
                    End If
                Next

                ' bestLineDiffIdx starts at 0, so when no same-line alternative exists the
                ' fallback always has an index to copy.
                If bestLineDistIdx >= 0 Then
                    CopySimpleMatchToSearchResult(result, result.Alternatives(bestLineDistIdx))
                Else
                    CopySimpleMatchToSearchResult(result, result.Alternatives(bestLineDiffIdx))
                End If
        End Select
    End Sub


#End Region

#Region "API functions 11-n"

    ''' <summary>
    ''' Runs the simple pairing and then removes results whose boxes intersect any of the excluded
    ''' fields; no parallel lists exist here, so nothing else needs adjusting.
    ''' </summary>
    Public Function SimpleMatchValuesToKeys(ByVal DocResult As DRID.RID, ByVal ExcludeFields As List(Of String), ByVal KeyResult As SearchResult, ByVal ValueResult As SearchResult, Optional ByVal ValuePos As EKVS_Position = EKVS_Position.Everywhere) As SearchResult
        Dim Result As SearchResult = SimpleMatchValuesToKeys(KeyResult, ValueResult, ValuePos)
        FilterResultByExcludeFields(Result, DocResult, ExcludeFields)

        Return Result
    End Function

    ''' <summary>
    ''' Same as the five-argument MatchValuesToKeys, but matches lying on excluded fields are
    ''' removed before selection, and the parallel lists must be shortened in step with
    ''' result.Alternatives.
    ''' </summary>
    Public Function MatchValuesToKeys(ByVal DocResult As DRID.RID, ByVal ExcludeFields As List(Of String), ByVal KeyResult As SearchResult, ByVal ValueResult As SearchResult, ByVal FixOverlapRegExp As String, Optional ByVal ResultMode As EKVS_ResultMode = EKVS_ResultMode.None, Optional ByVal MaxRowDifference As Integer = 2, Optional ByVal MaxDistance As Double = 10000, Optional ByVal AllowedPositionsTopLeft As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsBottomLeft As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsBottomRight As EKVS_Position = EKVS_Position.Everywhere, Optional ByVal AllowedPositionsTopright As EKVS_Position = EKVS_Position.Everywhere) As SearchResult
        Dim distances As List(Of Double) = Nothing
        Dim keyLineIndices As List(Of Integer) = Nothing
        Dim keyDeviations As List(Of Double) = Nothing
        Dim result As SearchResult = GetMatch(KeyResult, ValueResult, distances, keyLineIndices, keyDeviations, FixOverlapRegExp, MaxRowDifference, MaxDistance, AllowedPositionsTopLeft, AllowedPositionsBottomLeft, AllowedPositionsBottomRight, AllowedPositionsTopright)
        Dim removedIndices As List(Of Integer) = FilterResultByExcludeFields(result, DocResult, ExcludeFields)

        If (KeyResult.Alternatives.Count > 0) Then
            If removedIndices.Count > 0 Then
                'replay the removals in the order they were made on the alternatives
                For i As Integer = 0 To (removedIndices.Count - 1)
                    ' Removals were recorded in the order they happened, e.g. indices 3 then 1 for
                    ' alternatives a, b, c, d; replaying RemoveAt(3) then RemoveAt(1) on lists of
                    ' the same length drops exactly the same entries, keeping index i aligned.
                    distances.RemoveAt(removedIndices(i))
                    keyLineIndices.RemoveAt(removedIndices(i))
                    keyDeviations.RemoveAt(removedIndices(i))
                Next
            End If

            ' Checked again after filtering, since every alternative may have been removed, and
            ' SelectMatchAlternative indexes element 0.
            If (result.Alternatives.Count > 0) Then
                SelectMatchAlternative(result, ResultMode, distances, keyLineIndices, keyDeviations)
            End If
        End If

        Return result
    End Function

    'return list of removed indices. ONLY SUPPORTED, if KeyResult Is a common simplematch
    Private Function FilterResultByExcludeFields(ByRef result As SearchResult, ByVal DocResult As DRID.RID, ByVal ExcludeFields As List(Of String)) As List(Of Integer)
        Dim removedIndices As New List(Of Integer)

        If Not result.IsEmpty Then
            If ExcludeFields.Count > 0 Then
                For Each ExcludeField As String In ExcludeFields
                    If DocResult.Regions.ItemExists(ExcludeField) Then
                        With DocResult.Regions.Item(ExcludeField)
                            'remove value, if it is located inside the exclusion field
                            If Not result.BoundingBox.IsEmpty Then
                                ' Rectangle.IntersectsWith requires a real overlap, so a value
                                ' that only touches the exclude field's edge is kept.
                                If result.BoundingBox.IntersectsWith(Drawing.Rectangle.FromLTRB(.BoundingBox.Left, .BoundingBox.Top, .BoundingBox.Right, .BoundingBox.Bottom)) Then
                                    Dim newSearchResult As New SearchResult
                                    If result.Alternatives.Count > 0 Then newSearchResult.Alternatives.AddRange(result.Alternatives)
                                    result = newSearchResult
                                End If
                            End If

                            'remove the value, if it is located inside the exclusion field
                            For i As Integer = (result.Alternatives.Count - 1) To 0 Step -1
                                If result.Alternatives(i).BoundingBox.IntersectsWith(Drawing.Rectangle.FromLTRB(.BoundingBox.Left, .BoundingBox.Top, .BoundingBox.Right, .BoundingBox.Bottom)) Then
                                    result.Alternatives.RemoveAt(i)
                                    removedIndices.Add(i)
                                End If
                            Next
                        End With
                    End If
                Next
            End If
        End If

        Return removedIndices
    End Function

    'if Result.BoundingBox.IsEmpty, we suppose the result is given from GetMatch
    Private Function GetNearestValue(ByVal Key As SimpleMatch, ByVal Values As SearchResult, Optional ByVal ValuePos As EKVS_Position = EKVS_Position.Everywhere) As SimpleMatch
        Dim nearest As New SimpleMatch

        If Not Key.BoundingBox.IsEmpty Then
            If Values.Alternatives.Count = 0 Then
                If Not Values.BoundingBox.IsEmpty Then
                    If Key.SheetIndex = Values.SheetIndex Then
                        ' Everywhere skips the position test for this main value, but the
                        ' alternatives loop below still calls IsValueInsidePosition even with
                        ' Everywhere.
                        If (ValuePos = EKVS_Position.Everywhere) OrElse (IsValueInsidePosition(Key, Values, ValuePos) <> EKVS_Position.None) Then
                            Return Values
                        End If
                    End If
                End If
            End If

            Dim nearestSquaredDist As Double = Double.MaxValue
            For Each Value As SimpleMatch In Values.Alternatives
                If Key.SheetIndex = Value.SheetIndex Then
                    Dim validPos As EKVS_Position = IsValueInsidePosition(Key, Value, ValuePos)
                    If validPos <> EKVS_Position.None Then
                        Dim squaredDist As Double = Vector.calculateVector(Key.BoundingBox, Value.BoundingBox, Vector.RectangleReference.Center, Vector.RectangleReference.Center).LengthSq

                        'Reduce weight, if Key And value are on the same commonlineIndex Or on the same freetextLineIndex
                        If (validPos = EKVS_Position.LeftCenter Or validPos = EKVS_Position.RightCenter Or (Key.FreetextLineIndex = Value.FreetextLineIndex)) Then squaredDist /= 2
                        If squaredDist < nearestSquaredDist Then
                            nearestSquaredDist = squaredDist
                            nearest = Value
                        End If
                    End If
                End If
            Next
        End If

        Return nearest
    End Function

    'if Result.BoundingBox.IsEmpty, we suppose the result is given from GetMatch
    Private Function GetNearestValue(ByVal Key As SimpleMatch, ByVal Values As SearchResult, ByVal AllowedPosTopLeft As EKVS_Position, ByVal AllowedPosBottomLeft As EKVS_Position, ByVal AllowedPosBottomRight As EKVS_Position, ByVal AllowedPosTopRight As EKVS_Position, ByVal FixOverlapRegExp As String, ByRef SquaredDist As Double) As SimpleMatch
        Dim nearest As New SimpleMatch

        If Not Key.BoundingBox.IsEmpty Then
            If Values.Alternatives.Count = 0 Then
                If Not Values.BoundingBox.IsEmpty Then
                    If Key.SheetIndex = Values.SheetIndex Then
                        'Return result if values are on the same line
                        If Key.CommonLineIndex = Values.CommonLineIndex Then
                            Dim valPos As EKVS_Position = CheckValuePosOnSameLine(Key, Values, AllowedPosTopLeft, AllowedPosBottomLeft, AllowedPosBottomRight, AllowedPosTopRight)

                            If valPos > 0 Then
                                If Not String.IsNullOrEmpty(FixOverlapRegExp) Then
                                    FixOverlapRight(Key, Values, valPos, FixOverlapRegExp)
                                End If
                                Return Values
                            End If
                        ElseIf CheckValuePosition(Key, Values, AllowedPosTopLeft, AllowedPosBottomLeft, AllowedPosBottomRight, AllowedPosTopRight) > 0 Then
                            Return Values
                        End If
                    End If
                End If
            End If

            ' Double.MaxValue stays as the reported distance when no alternative qualifies; with
            ' an empty key box SquaredDist is not touched at all.
            SquaredDist = Double.MaxValue
            Dim nearestWeight As Double = Double.MaxValue
            Dim foundValueOnSameLine As Boolean = False
            For Each Value As SimpleMatch In Values.Alternatives
                If Key.SheetIndex = Value.SheetIndex Then
                    If Key.CommonLineIndex = Value.CommonLineIndex Then
                        'search for values on the same line
                        Dim valPos As EKVS_Position = CheckValuePosOnSameLine(Key, Value, AllowedPosTopLeft, AllowedPosBottomLeft, AllowedPosBottomRight, AllowedPosTopRight)
                        If valPos > 0 Then
                            If Not String.IsNullOrEmpty(FixOverlapRegExp) Then
                                FixOverlapRight(Key, Value, valPos, FixOverlapRegExp)
                            End If

                            Dim tmpSquaredDist As Double = Vector.calculateVector(Key.BoundingBox, Value.BoundingBox, Vector.RectangleReference.Center, Vector.RectangleReference.Center).LengthSq
                            ' The first same-line hit replaces any other-line choice made so far,
                            ' whatever its weight; later same-line hits only win on smaller
                            ' distance.
                            If Not foundValueOnSameLine Then
                                foundValueOnSameLine = True
                                nearestWeight = tmpSquaredDist
                                SquaredDist = tmpSquaredDist
                                nearest = Value
                            ElseIf (tmpSquaredDist < nearestWeight) Then
                                nearestWeight = tmpSquaredDist
                                SquaredDist = tmpSquaredDist
                                nearest = Value
                            End If
                        End If
                    ElseIf Not foundValueOnSameLine AndAlso (CheckValuePosition(Key, Value, AllowedPosTopLeft, AllowedPosBottomLeft, AllowedPosBottomRight, AllowedPosTopRight) > 0) Then
                        Dim distToLeft As Double = Vector.calculateVector(Key.BoundingBox, Value.BoundingBox, Vector.RectangleReference.Left, Vector.RectangleReference.Left).LengthSq
                        Dim distToCenter As Double = Vector.calculateVector(Key.BoundingBox, Value.BoundingBox, Vector.RectangleReference.Center, Vector.RectangleReference.Center).LengthSq
                        Dim distToRight As Double = Vector.calculateVector(Key.BoundingBox, Value.BoundingBox, Vector.RectangleReference.Right, Vector.RectangleReference.Right).LengthSq
                        ' Taking the smallest of left-to-left, centre-to-centre and right-to-right
                        ' distances lets left- or right-aligned columns match; e.g. 900, 400 and
                        ' 2500 give 400.
                        Dim minSquaredDist As Double = Math.Min(Math.Min(distToLeft, distToCenter), distToRight)
                        ' With that 400 and a line gap of 2 the weight is 400 × 3 = 1200, but
                        ' SquaredDist reports the unweighted 400, so GetMatch's MaxDistance
                        ' compares a plain distance.
                        Dim weight As Double = minSquaredDist * (Math.Abs(Value.CommonLineIndex - Key.CommonLineIndex) + 1)

                        If weight < nearestWeight Then
                            nearestWeight = weight
                            SquaredDist = minSquaredDist
                            nearest = Value
                        End If
                    End If
                End If
            Next
        End If

        Return nearest
    End Function

#End Region
#Region "Search function"
    ''' <summary>
    ''' For a value that lies to the right of the key but overlaps it by more than 2 units, finds
    ''' the shortest tail of the key's raw text that the value's raw text starts with, strips it and
    ''' reapplies FixOverlapRegExp case-insensitively. On a match the value's left edge moves to the
    ''' key's right edge and Value becomes the matched text; when the pattern fails, the value is
    ''' left unchanged.
    ''' </summary>
    Private Sub FixOverlapRight(ByVal Key As SimpleMatch, ByVal Value As SimpleMatch, ByVal valPos As EKVS_Position, ByVal FixOverlapRegExp As String)
        ' All three Right bits must be present, which is what CheckValuePosOnSameLine returns for
        ' a value on the right (131).
        If (valPos And EKVS_Position.Right) = EKVS_Position.Right Then
            If Key.BoundingBox.Right - Value.BoundingBox.Left > 2 Then
                For i As Integer = 1 To (Value.Value.Length - 1) Step 1
                    If (Key.RawText.Length - i) < 0 Then Exit For
                    ' Example: key raw text "Total:" and value raw text ":123.45" match at i = 1
                    ' on ":", leaving "123.45" for the pattern.
                    If Value.RawText.StartsWith(Key.RawText.Substring(Key.RawText.Length - i, i)) Then
                        Dim newValue As String = Value.RawText.Substring(i)
                        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(newValue, FixOverlapRegExp, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                        If m Is Nothing OrElse Not m.Success Then Exit For
                        Value.BoundingBox = Drawing.Rectangle.FromLTRB(Key.BoundingBox.Right, Value.BoundingBox.Top, Value.BoundingBox.Right, Value.BoundingBox.Bottom)
                        Value.Value = m.Value
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks whether the value box lies in the allowed area around the key. Each selected
    ''' direction gets a rectangle next to the key, reaching out to coordinate 0 or 10000, and the
    ''' value's four corners are tested against it. The result is the Or of all directions that hold
    ''' any corner, returned only when every corner landed in at least one of them; otherwise None.
    ''' </summary>
    Private Function IsValueInsidePosition(ByVal Key As SimpleMatch, ByVal Value As SimpleMatch, ByVal ValuePos As EKVS_Position) As EKVS_Position
        ' Despite their names the four flags track corners: top-left, top-right, bottom-left and
        ' bottom-right of the value box.
        Dim valLeftEdgeInside As Boolean = False
        Dim valRightEdgeInside As Boolean = False
        Dim valTopEdgeInside As Boolean = False
        Dim valBottomEdgeInside As Boolean = False
        Dim returnRetVal As EKVS_Position = EKVS_Position.None

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.RightCenter) = EKVS_Position.RightCenter Then
            ' Rectangle.Contains includes the left and top edges and excludes the right and bottom
            ' ones. Example: key (100,50)-(200,70) gives the area (200,50)-(10000,70); a value
            ' (250,52)-(300,68) has all four corners inside, so the method returns RightCenter.
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(Key.BoundingBox.Right, Key.BoundingBox.Top, 10000, Key.BoundingBox.Bottom)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.RightCenter
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.RightCenter
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.RightCenter
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.RightCenter
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.UpperRight) = EKVS_Position.UpperRight Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(Key.BoundingBox.Right, 0, 10000, Key.BoundingBox.Top)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperRight
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperRight
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperRight
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperRight
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.UpperMiddle) = EKVS_Position.UpperMiddle Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(Key.BoundingBox.Left, 0, Key.BoundingBox.Right, Key.BoundingBox.Top)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperMiddle
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperMiddle
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperMiddle
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperMiddle
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.UpperLeft) = EKVS_Position.UpperLeft Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(0, 0, Key.BoundingBox.Left, Key.BoundingBox.Top)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperLeft
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperLeft
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperLeft
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.UpperLeft
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.LeftCenter) = EKVS_Position.LeftCenter Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(0, Key.BoundingBox.Top, Key.BoundingBox.Left, Key.BoundingBox.Bottom)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LeftCenter
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LeftCenter
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LeftCenter
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LeftCenter
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.LowerLeft) = EKVS_Position.LowerLeft Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(0, Key.BoundingBox.Bottom, Key.BoundingBox.Left, 10000)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerLeft
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerLeft
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerLeft
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerLeft
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.LowerMiddle) = EKVS_Position.LowerMiddle Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(Key.BoundingBox.Left, Key.BoundingBox.Bottom, Key.BoundingBox.Right, 10000)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerMiddle
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerMiddle
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerMiddle
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerMiddle
            End If
        End If

        '------------------------------------------------------------------------------------
        If (ValuePos And EKVS_Position.LowerRight) = EKVS_Position.LowerRight Then
            Dim region As Drawing.Rectangle = Drawing.Rectangle.FromLTRB(Key.BoundingBox.Right, Key.BoundingBox.Bottom, 10000, 10000)
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Top) Then
                valLeftEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerRight
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Top) Then
                valRightEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerRight
            End If
            If region.Contains(Value.BoundingBox.Left, Value.BoundingBox.Bottom) Then
                valTopEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerRight
            End If
            If region.Contains(Value.BoundingBox.Right, Value.BoundingBox.Bottom) Then
                valBottomEdgeInside = True
                returnRetVal = returnRetVal Or EKVS_Position.LowerRight
            End If
        End If

        ' A value straddling two areas, e.g. two corners in UpperRight and two in RightCenter,
        ' passes and returns both bits (3).
        If valLeftEdgeInside And valRightEdgeInside And valTopEdgeInside And valBottomEdgeInside Then
            Return returnRetVal
        Else
            Return EKVS_Position.None
        End If
    End Function

    ''' <summary>
    ''' Classifies one point against the key rectangle by starting from all eight bits and narrowing
    ''' with one x test per edge and one y test per edge; points on an edge keep the directions on
    ''' both sides. The result is returned whole if it shares any bit with AllowedPositions,
    ''' otherwise None.
    ''' </summary>
    Private Function PositionOfPoint(ByVal ReferenceRect As Drawing.Rectangle, ByVal TestPoint As Drawing.Point, Optional ByVal AllowedPositions As EKVS_Position = EKVS_Position.Everywhere) As EKVS_Position
        Dim position As EKVS_Position = EKVS_Position.Everywhere

        'x-coordinate
        If (TestPoint.X < ReferenceRect.Left) Then
            ' Example for key (100,50)-(200,70) and point (250,60): the left test leaves RC, UR,
            ' UM, LM, LR; the right test leaves RC, UR, LR; the top test leaves RC, LR; the bottom
            ' test leaves RC, so the result is RightCenter = 1.
            position = position And EKVS_Position.Left
        ElseIf (TestPoint.X = ReferenceRect.Left) Then
            position = position And (EKVS_Position.UpperMiddle Or EKVS_Position.UpperLeft Or EKVS_Position.LeftCenter Or EKVS_Position.LowerLeft Or EKVS_Position.LowerMiddle)
        Else
            position = position And (EKVS_Position.RightCenter Or EKVS_Position.UpperRight Or EKVS_Position.UpperMiddle Or EKVS_Position.LowerMiddle Or EKVS_Position.LowerRight)
        End If

        ' A point strictly inside the key, e.g. (150,60), is narrowed to UM and LM by the x tests
        ' and then to nothing by the y tests, so inside points always give None.
        If (TestPoint.X > ReferenceRect.Right) Then
            position = position And EKVS_Position.Right
        ElseIf (TestPoint.X = ReferenceRect.Right) Then
            position = position And (EKVS_Position.RightCenter Or EKVS_Position.UpperRight Or EKVS_Position.UpperMiddle Or EKVS_Position.LowerMiddle Or EKVS_Position.LowerRight)
        Else
            position = position And (EKVS_Position.UpperMiddle Or EKVS_Position.UpperLeft Or EKVS_Position.LeftCenter Or EKVS_Position.LowerLeft Or EKVS_Position.LowerMiddle)
        End If

        'y-coordinate
        If (TestPoint.Y < ReferenceRect.Top) Then
            position = position And EKVS_Position.Above
        ElseIf (TestPoint.Y = ReferenceRect.Top) Then
            position = position And (EKVS_Position.RightCenter Or EKVS_Position.UpperRight Or EKVS_Position.UpperMiddle Or EKVS_Position.UpperLeft Or EKVS_Position.LeftCenter)
        Else
            position = position And (EKVS_Position.RightCenter Or EKVS_Position.LeftCenter Or EKVS_Position.LowerLeft Or EKVS_Position.LowerMiddle Or EKVS_Position.LowerRight)
        End If

        If (TestPoint.Y > ReferenceRect.Bottom) Then
            position = position And EKVS_Position.Below
        ElseIf (TestPoint.Y = ReferenceRect.Bottom) Then
            position = position And (EKVS_Position.RightCenter Or EKVS_Position.LeftCenter Or EKVS_Position.LowerLeft Or EKVS_Position.LowerMiddle Or EKVS_Position.LowerRight)
        Else
            position = position And (EKVS_Position.RightCenter Or EKVS_Position.UpperRight Or EKVS_Position.UpperMiddle Or EKVS_Position.UpperLeft Or EKVS_Position.LeftCenter)
        End If

        'check if position is in the allowed position or not
        If (CInt(position) And CInt(AllowedPositions)) > 0 Then
            Return position
        Else
            'point is not in the allowed region
            Return EKVS_Position.None
        End If
    End Function

    ''' <summary>
    ''' Tests each corner of the value box against its own mask, in the order top-left, bottom-left,
    ''' bottom-right, top-right. The first corner that is not allowed ends the check with None;
    ''' otherwise the Or of all four classifications is returned, which callers only compare with 0.
    ''' </summary>
    Private Function CheckValuePosition(ByVal Key As SimpleMatch, ByVal Value As SimpleMatch, ByVal AllowedPosTopLeft As EKVS_Position, ByVal AllowedPosBottomLeft As EKVS_Position, ByVal AllowedPosBottomRight As EKVS_Position, ByVal AllowedPosTopRight As EKVS_Position) As EKVS_Position
        Dim retPos As EKVS_Position = EKVS_Position.None
        Dim pos As EKVS_Position = EKVS_Position.None

        'upper left point of valuerect
        pos = PositionOfPoint(Key.BoundingBox, New Drawing.Point(Value.BoundingBox.Left, Value.BoundingBox.Top), AllowedPosTopLeft)
        If pos > 0 Then
            retPos = retPos Or pos
        Else
            Return EKVS_Position.None
        End If

        'lower left point of valuerect
        pos = PositionOfPoint(Key.BoundingBox, New Drawing.Point(Value.BoundingBox.Left, Value.BoundingBox.Bottom), AllowedPosBottomLeft)
        If pos > 0 Then
            retPos = retPos Or pos
        Else
            Return EKVS_Position.None
        End If

        'lower right point of valuerect
        pos = PositionOfPoint(Key.BoundingBox, New Drawing.Point(Value.BoundingBox.Right, Value.BoundingBox.Bottom), AllowedPosBottomRight)
        If pos > 0 Then
            retPos = retPos Or pos
        Else
            Return EKVS_Position.None
        End If

        'upper right point of valuerect
        pos = PositionOfPoint(Key.BoundingBox, New Drawing.Point(Value.BoundingBox.Right, Value.BoundingBox.Top), AllowedPosTopRight)
        If pos > 0 Then
            retPos = retPos Or pos
        Else
            Return EKVS_Position.None
        End If

        Return retPos
    End Function

    ''' <summary>
    ''' Decides left or right for a value on the same common line: Left (56) when both left-corner
    ''' masks allow LeftCenter and the value's left edge is at or left of the key's left edge, else
    ''' Right (131) when both right-corner masks allow RightCenter and the value's right edge is at
    ''' or right of the key's. The left test runs first and wins.
    ''' </summary>
    Private Function CheckValuePosOnSameLine(ByVal Key As SimpleMatch, ByVal Value As SimpleMatch, ByVal AllowedPosTopLeft As EKVS_Position, ByVal AllowedPosBottomLeft As EKVS_Position, ByVal AllowedPosBottomRight As EKVS_Position, ByVal AllowedPosTopRight As EKVS_Position) As EKVS_Position
        Dim retPos As EKVS_Position = EKVS_Position.None

        If Key.CommonLineIndex <> Value.CommonLineIndex Then Return EKVS_Position.None

        'if left center is allowed, return that the value is in the left direction
        If ((AllowedPosBottomLeft And EKVS_Position.LeftCenter) = EKVS_Position.LeftCenter) And ((AllowedPosTopLeft And EKVS_Position.LeftCenter) = EKVS_Position.LeftCenter) Then
            If Value.BoundingBox.Left <= Key.BoundingBox.Left Then
                Return EKVS_Position.Left
            End If
        End If

        'if right center is allowed, return that the value is in the right direction
        If ((AllowedPosBottomRight And EKVS_Position.RightCenter) = EKVS_Position.RightCenter) And ((AllowedPosTopRight And EKVS_Position.RightCenter) = EKVS_Position.RightCenter) Then
            ' Overlapping boxes pass too: key 100-200 and value 150-250 give Right, which is the
            ' case FixOverlapRight then repairs.
            If Value.BoundingBox.Right >= Key.BoundingBox.Right Then
                Return EKVS_Position.Right
            End If
        End If

        Return retPos
    End Function
#End Region

#Region "Receiver search"
    ''' <summary>
    ''' Master switch for the receiver part of FindReceiverOrCompanyCode; the company code is still
    ''' copied from the batch or document when it is False.
    ''' </summary>
    Public Property FindReceiver As Boolean = True
    ''' <summary>
    ''' Selects the target field: ReceiverSimple when True, CompanyCode when False. It also decides
    ''' which addressee column supplies the found value.
    ''' </summary>
    Public Property ReceiverSearchSimpleMode As Boolean = False
    ''' <summary>
    ''' Exact filter value for the addressee simple column when the address search collects
    ''' candidate rows.
    ''' </summary>
    Public Property ReceiverSearchSimpleValue As String = "J"
    ''' <summary>
    ''' Pipe-separated list of search names, tried left to right; "DPRO" and "DRE" are built in, any
    ''' other name goes to Project_CustomDebitorSearchEvent.
    ''' </summary>
    Public Property ReceiverSearchOrder As String = "DPRO|DRE"
    ''' <summary>
    ''' Name of the search configuration run for "DPRO"; when it is empty no search runs at all.
    ''' </summary>
    Public Property ReceiverSearchSF2CompanyCode As String = ""
    Public Event Project_CustomDebitorSearchEvent As Project_CustomDebitorSearchEventHandler

    ''' <summary>
    ''' Fills the company code from the document or batch value, then, if enabled, searches for a
    ''' receiver or company code. The search is skipped when the target already has a value, when a
    ''' batch or document code was given in company-code mode, or when the target region is designed
    ''' for the document class; otherwise each configured search runs until one produces a value.
    ''' </summary>
    Public Sub FindReceiverOrCompanyCode(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal BatchCompanyCode As String, ByVal DocumentCompanyCode As String)
        Try
            Dim Target As DRID.Field = Nothing
            Dim Sf2Config As String = ""
            If Result.Regions.ItemExists(FieldMapping.CompanyCode) Then
                ' The document's code takes priority over the batch code; with both empty the
                ' field is left as it is.
                If DocumentCompanyCode <> "" Then
                    Result.Regions(FieldMapping.CompanyCode).ToField.Value.Text = DocumentCompanyCode
                ElseIf BatchCompanyCode <> "" Then
                    Result.Regions(FieldMapping.CompanyCode).ToField.Value.Text = BatchCompanyCode
                End If
            End If

            If FindReceiver Then
                Sf2Config = ReceiverSearchSF2CompanyCode
                If ReceiverSearchSimpleMode Then
                    If Result.Regions.ItemExists(FieldMapping.ReceiverSimple) Then
                        ' In simple mode an already filled receiver field ends the method, which
                        ' also skips all later searches.
                        If Result.Regions(FieldMapping.ReceiverSimple).ToField.Value.Text <> "" Then Exit Sub
                        Target = Result.Regions(FieldMapping.ReceiverSimple).ToField
                    End If
                Else
                    If Result.Regions.ItemExists(FieldMapping.CompanyCode) Then
                        ' Existing text or any alternatives in the company-code field count as
                        ' already resolved.
                        If Not Result.Regions(FieldMapping.CompanyCode).ToField.Value.Text = "" Or Result.Regions(FieldMapping.CompanyCode).ToField.Alternatives.Count > 0 Then Exit Sub
                        Target = Result.Regions(FieldMapping.CompanyCode).ToField
                    End If
                    If BatchCompanyCode <> "" OrElse DocumentCompanyCode <> "" Then Exit Sub
                End If

                ' A designed region is extracted by the template, so no automatic search is run
                ' for it.
                If Target IsNot Nothing AndAlso IsRegionDesigned(Target.Name, Result) Then Exit Sub

                If Target IsNot Nothing AndAlso Not String.IsNullOrEmpty(Sf2Config) AndAlso ReceiverSearchOrder <> "" Then
                    Dim SearchOrder() As String
                    If InStr(ReceiverSearchOrder, "|") > 0 Then
                        SearchOrder = Split(ReceiverSearchOrder, "|")
                    Else
                        SearchOrder = Split(ReceiverSearchOrder, "|")
                    End If

                    ' Example: with "DPRO|DRE" the configured search runs first, and address
                    ' matching runs only if it left the target empty.
                    For i As Integer = LBound(SearchOrder) To UBound(SearchOrder)
                        Dim SearchName As String = UCase(SearchOrder(i))
                        If SearchName = "DRE" Then
                            log_debug("FindDebitor", "German address search filtered with RE method")
                            ' Failures of address extraction or matching are logged and swallowed,
                            ' so the loop goes on with the next search name.
                            Try
                                gContextEngine.ExtractAddress(SuperDoc, Result)
                                FindBukrsViaAdressSearch(SuperDoc, Result, Target)
                            Catch exAddress As Exception
                                log_debug("FindReceiverOrCompanyCode", "ExtractAddress raised error " & exAddress.Message)
                            End Try
                        ElseIf SearchName = "DPRO" Then
                            log_debug("FindDebitor", "Custom search for DPRO columns, configured in SearchField2 configuration")
                            FindCompanyCodeViaCustomSearch(SuperDoc, Result, Sf2Config, Target)
                        ElseIf FireProject_CustomDebitorSearchEvent(SuperDoc, Result, UCase(SearchOrder(i))) Then
                            log_debug("FindDebitor", "Custom search with custom event")
                        Else
                            log_error("FindDebitor", "Unknown command " & UCase(SearchOrder(i)))
                        End If

                        ' Checked after every search, including failed or unknown ones, so a value
                        ' produced by any step ends the loop.
                        If FoundDebitor(SuperDoc, Result, Target, UCase(SearchOrder(i))) Then Exit Sub
                    Next
                End If
            End If
        Catch ex As Exception
            ' A bare Throw keeps the original exception and stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A search counts as successful when the target field has text or at least one alternative;
    ''' each success is logged with the alternative count.
    ''' </summary>
    Private Function FoundDebitor(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal target As DRID.Field, ByVal SearchAlgoName As String) As Boolean
        Try
            If target IsNot Nothing AndAlso (Not target.Value.Text = "" Or target.Alternatives.Count > 0) Then
                log_debug("FoundDebitor", SearchAlgoName & " has found one (" & target.Value.Text & ") or several debitors, " & CStr(target.Alternatives.Count) & " alternatives")
                Return True
            End If
            Return False

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the search configuration named by Sf2Config and applies its main value and alternatives
    ''' to the target. In simple mode each hit's value is first replaced by the addressee simple
    ''' column of that hit's row. When no region template of that name exists, only an error is
    ''' logged.
    ''' </summary>
    Private Sub FindCompanyCodeViaCustomSearch(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal Sf2Config As String, ByVal Target As DRID.Field)
        If App.Config.CID.RegionTemplates.ItemExists(Sf2Config) Then
            Dim searchRes As SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Sf2Config)
            If searchRes IsNot Nothing Then
                If ReceiverSearchSimpleMode Then
                    If Not searchRes.BoundingBox.IsEmpty Then
                        ' The row id from the search result is increased by 1 before being passed
                        ' to Select.
                        searchRes.Value = App.Utilities.CATDatabase.Select(DatabaseMapping.TableAddressee.Name, DatabaseMapping.TableAddressee.ColumnSimple, searchRes.RowId + 1)
                    End If
                    For Each match As SimpleMatch In searchRes.Alternatives
                        match.Value = App.Utilities.CATDatabase.Select(DatabaseMapping.TableAddressee.Name, DatabaseMapping.TableAddressee.ColumnSimple, match.RowId + 1)
                    Next
                End If
                ' onlyAlts is False, so a non-empty main hit is written as the field value
                ' alongside the alternatives.
                ApplySearchResultToField(searchRes, Result, Target.Name, False)
            End If
        Else
            log_error("FindCompanyCodeViaCustomSearch", String.Format("Search field 2 configuration {0} is not available!", Sf2Config))
        End If
    End Sub

    ''' <summary>
    ''' Matches addresses from the front side of the first sheet against per-row patterns of the
    ''' addressee table. Rows with more than three filled columns become candidates; their texts are
    ''' joined and normalized, and each pattern row whose simple column equals
    ''' ReceiverSearchSimpleValue is tried as a case-insensitive expression. The first hit writes
    ''' the simple or company-code column into the target, with the candidate's combined box on
    ''' sheet 0.
    ''' </summary>
    Private Sub FindBukrsViaAdressSearch(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal Target As DRID.Field)
        Dim RegExpResult As String = ""
        If Result.Sheets.Count = 0 Then Exit Sub

        Dim FrontResult As RID = Result.Sheets(0).Front
        ' Both the extracted address table and an AddressSelection region must exist; otherwise
        ' nothing is searched.
        If FrontResult.Regions.ItemExists("cxdAddressTable") AndAlso Result.Regions.ItemExists("AddressSelection") Then
            Dim AddressTable As DRID.Table = FrontResult.Regions("cxdAddressTable").ToTable
            Dim AddressSelection As DRID.Field = Result.Regions("AddressSelection").ToField
            Dim ColumnNames() As String = New String() {"cxdAddressCompany", "cxdAddressCompany2", "cxdAddressName", "cxdAddressName2", "cxdAddressStreet", "cxdAddressZipCode", "cxdAddressCity", "cxdAddressDoubt"}
            Dim Candidates As New Dictionary(Of String, DRID.Field())

            For Each AddressRow As DRID.Row In AddressTable.Rows
                Dim AddressFields(UBound(ColumnNames)) As DRID.Field
                Dim FilledCount As Integer = 0
                For i As Integer = 0 To UBound(ColumnNames)
                    Dim AddressField As DRID.Field = AddressRow.Regions(ColumnNames(i)).ToField
                    ' An empty street is replaced by the PO box text field, extended with the PO
                    ' box number and widened to its right edge. This edits the PO box text field
                    ' in the table itself.
                    If AddressField.Name = "cxdAddressStreet" And AddressField.Value.Text = "" Then
                        Dim POBox As DRID.Field = AddressRow.Regions("cxdAddressPOBox").ToField
                        AddressField = AddressRow.Regions("cxdAddressPOBoxText").ToField
                        If POBox.Value.Text <> "" Then
                            AddressField.Value.Text = AddressField.Value.Text & " " & POBox.Value.Text
                            AddressField.Value.BoundingBox.Right = POBox.Value.BoundingBox.Right
                            AddressField.BoundingBox.Right = POBox.BoundingBox.Right
                        End If
                    End If
                    AddressFields(i) = AddressField
                    If Len(Trim(AddressField.Value.Text)) > 0 Then
                        FilledCount += 1
                    End If
                Next

                Dim SkipRow As Boolean = False
                ' Example: 3 filled columns skip the row, 4 keep it.
                If FilledCount <= 3 Then
                    SkipRow = True
                End If
                If Not SkipRow Then
                    ' The table row index, as text, is the dictionary key.
                    Candidates.Add(CStr(AddressRow.Index), AddressFields)
                End If
            Next

            Dim SelectedIndex As Integer = -1
            If Candidates.Count = 1 Then
                SelectedIndex = 0
            End If

            Dim CandidateIndex As Integer = 0
            For Each CandidateKey As String In Candidates.Keys
                Dim MinTop As Integer = 1000000
                Dim MinLeft As Integer = 1000000
                Dim MaxBottom As Integer = 0
                Dim MaxRight As Integer = 0
                Dim CandidateFields As DRID.Field() = Candidates(CandidateKey)
                Dim AddressText As String = ""
                For i As Integer = 0 To UBound(CandidateFields) - 1
                    Dim AddressField As DRID.Field = CandidateFields(i)
                    AddressText &= AddressField.Value.Text
                    ' Only fields with a box widen the union box that later becomes the target's
                    ' box.
                    If Not AddressField.Value.BoundingBox.IsEmpty Then
                        MinTop = Math.Min(MinTop, AddressField.Value.BoundingBox.Top)
                        MinLeft = Math.Min(MinLeft, AddressField.Value.BoundingBox.Left)
                        MaxBottom = Math.Max(MaxBottom, AddressField.Value.BoundingBox.Bottom)
                        MaxRight = Math.Max(MaxRight, AddressField.Value.BoundingBox.Right)
                    End If
                Next

                Dim Norm As New CNorm
                ' The extra character is added to the normalizer's Dust before preformatting the
                ' joined address text.
                Norm.Dust = "•" & Norm.Dust
                AddressText = Norm.PreFormatFunc(AddressText)
                log_debug("FindBukrsViaAdressSearch", "Found candidate: " & AddressText)

                ' Fetches the addressee rows whose simple column exactly equals
                ' ReceiverSearchSimpleValue; 100 is passed as the last argument.
                Dim RowIds As Integer() = gCatDB.FullMatch(DatabaseMapping.TableAddressee.Name, New String() {DatabaseMapping.TableAddressee.ColumnSimple}, New String() {ReceiverSearchSimpleValue}, New EDBSearchMode() {EDBSearchMode.eExact}, 100)
                ' Sorting makes lower row ids be tried first, so the earliest matching pattern row
                ' wins.
                Array.Sort(RowIds)
                For Each RowId As Integer In RowIds
                    Dim Pattern As String = LCase(gCatDB.Select(DatabaseMapping.TableAddressee.Name, DatabaseMapping.TableAddressee.ColumnDRE, RowId))
                    If Pattern <> "" Then
                        ' The pattern is lower-cased and wrapped in a group before being matched
                        ' against the address text.
                        Pattern = "(" & LCase(Pattern) & ")"
                        SearchRegExp2(Pattern, AddressText, RegExpResult, True, "", False)
                        ' A non-empty RegExpResult is taken as a match and ends the whole search
                        ' for all candidates.
                        If RegExpResult <> "" Then
                            If ReceiverSearchSimpleMode Then
                                Target.Value.Text = gCatDB.Select(DatabaseMapping.TableAddressee.Name, DatabaseMapping.TableAddressee.ColumnSimple, RowId)
                            Else
                                Target.Value.Text = gCatDB.Select(DatabaseMapping.TableAddressee.Name, DatabaseMapping.TableAddressee.ColumnCompanyCode, RowId)
                            End If
                            Target.BoundingBox.SetCoordinates(MinLeft, MinTop, MaxRight, MaxBottom)
                            Target.SetSheetRef(0, DRID.ESheetSide.eUndefined)
                            log_debug("FindBukrsViaAdressSearch", "Found match, setting value: " & Target.Value.Text)
                            Exit Sub
                        End If
                    End If
                Next
                CandidateIndex += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Thin wrapper that passes the shared App to e_SearchRegExp2 and rethrows failures as
    ''' ApplicationException.
    ''' </summary>
    Friend Function SearchRegExp2(ByVal Instruction As String, ByVal InputValue As String, ByRef OutputValue As String, ByVal bReplaceIfFailed As Boolean, ByVal ReplaceText As String, ByVal CaseSensitive As Boolean) As Boolean
        Try
            Return e_SearchRegExp2(App, Instruction, InputValue, OutputValue, bReplaceIfFailed, ReplaceText, CaseSensitive)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Raises Project_CustomDebitorSearchEvent with the search name and returns True whenever a
    ''' handler is attached, whether or not it found anything; False lets the caller log the name as
    ''' unknown.
    ''' </summary>
    Friend Function FireProject_CustomDebitorSearchEvent(ByVal superdoc As SuperDoc, ByVal Result As DRID.RID, ByVal searchname As String) As Boolean
        Try
            If Not IsNothing(Project_CustomDebitorSearchEventEvent) Then
                Dim e As New Project_CustomSearchArgs(superdoc, Result, searchname)
                RaiseEvent Project_CustomDebitorSearchEvent(Nothing, e)
                Return True
            End If
            Return False

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function
#End Region

#Region "X4D.SPCore Initialization"
    ''' <summary>
    ''' Interop form of App.Config.CID, built on first access and then cached, so later changes to
    ''' App.Config.CID are not seen here.
    ''' </summary>
    Private mCID As Zendelor.DCID.Interop.CID
    Friend ReadOnly Property CID As Zendelor.DCID.Interop.CID
        Get
            If mCID Is Nothing Then
                mCID = SPConfig.Utils.ConvertCIDToInterop(App.Config.CID)
            End If

            Return mCID
        End Get
    End Property

    ''' <summary>
    ''' Built once from CID and the CID_LanguageNode node on first access; later changes to that
    ''' node name have no effect.
    ''' </summary>
    Dim mlangConfig As LanguageConfig
    <CLSCompliant(False)> _
    Public ReadOnly Property LanguageConfig As LanguageConfig
        Get
            If mlangConfig Is Nothing Then
                mlangConfig = New LanguageConfig()
                mlangConfig.LoadFromCID(CID, CID_LanguageNode)
            End If

            Return mlangConfig
        End Get
    End Property

    ''' <summary>
    ''' Returns the configured header for the region, or the region name itself when none is
    ''' configured.
    ''' </summary>
    Public Function GetRegionName(RegionName As String) As String
        Return LanguageConfig.RegionHeaders.GetString(RegionName, RegionName)
    End Function

    ''' <summary>
    ''' Looks up an error text by key, falling back to defaultValue, and hands the parameters to the
    ''' language configuration for formatting.
    ''' </summary>
    Public Function GetErrorPattern(key As String, defaultValue As String, ParamArray parameters As Object()) As String
        Return LanguageConfig.ErrorPatterns.GetString(key, defaultValue, parameters)
    End Function

    Public Function GetCustomPattern(key As String, defaultValue As String, ParamArray parameters As Object()) As String
        Return LanguageConfig.CustomPatterns.GetString(key, defaultValue, parameters)
    End Function

    ''' <summary>
    ''' Built once from CID and CID_ConfigNode on first access and shared by all the typed getters
    ''' below.
    ''' </summary>
    Dim mparamConfig As ParameterConfig
    <CLSCompliant(False)> _
    Public ReadOnly Property ParameterConfig As ParameterConfig
        Get
            If mparamConfig Is Nothing Then
                mparamConfig = New ParameterConfig(CID, CID_ConfigNode)
            End If

            Return mparamConfig
        End Get
    End Property

    ''' <summary>
    ''' Builds a new, uncached parameter configuration from the given CID, still reading the
    ''' CID_ConfigNode node; ParameterConfig is not affected.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Function GetParameterConfig(CID As DCID.CID) As ParameterConfig
        Dim localparamConfig As New ParameterConfig(SPConfig.Utils.ConvertCIDToInterop(CID), CID_ConfigNode)

        Return localparamConfig
    End Function

    ''' <summary>
    ''' When GetConfigParam returns Nothing for the name and type, the getter returns False.
    ''' </summary>
    Public Function GetParameterValueBoolean(paramName As String) As Boolean
        Dim param As ConfigParamBoolean = ParameterConfig.GetConfigParam(Of ConfigParamBoolean)(paramName)

        If param Is Nothing Then Return False

        Return param.Value
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty string, when GetConfigParam returns Nothing for the name and
    ''' type.
    ''' </summary>
    Public Function GetParameterValueString(paramName As String) As String
        Dim param As ConfigParamString = ParameterConfig.GetConfigParam(Of ConfigParamString)(paramName)

        If param Is Nothing Then Return Nothing

        Return param.Value
    End Function

    ''' <summary>
    ''' Returns 0 when GetConfigParam returns Nothing, so a missing parameter cannot be told apart
    ''' from a configured 0.
    ''' </summary>
    Public Function GetParameterValueInteger(paramName As String) As Integer
        Dim param As ConfigParamInteger = ParameterConfig.GetConfigParam(Of ConfigParamInteger)(paramName)

        If param Is Nothing Then Return 0

        Return param.Value
    End Function

    ''' <summary>
    ''' Returns 0 when GetConfigParam returns Nothing, just like the integer getter.
    ''' </summary>
    Public Function GetParameterValueDouble(paramName As String) As Double
        Dim param As ConfigParamDouble = ParameterConfig.GetConfigParam(Of ConfigParamDouble)(paramName)

        If param Is Nothing Then Return 0

        Return param.Value
    End Function

    ''' <summary>
    ''' The list parameter's value is returned as a single string; Nothing when GetConfigParam
    ''' returns Nothing.
    ''' </summary>
    Public Function GetParameterValueStringList(paramName As String) As String
        Dim param As ConfigParamStringList = ParameterConfig.GetConfigParam(Of ConfigParamStringList)(paramName)

        If param Is Nothing Then Return Nothing

        Return param.Value
    End Function

    ''' <summary>
    ''' Returns the expression text as stored, or Nothing when GetConfigParam returns Nothing.
    ''' </summary>
    Public Function GetParameterValueRegExp(paramName As String) As String
        Dim param As ConfigParamRegExp = ParameterConfig.GetConfigParam(Of ConfigParamRegExp)(paramName)

        If param Is Nothing Then Return Nothing

        Return param.Value
    End Function

    ''' <summary>
    ''' The mask comes back as a plain integer; 0, meaning no bits set, when GetConfigParam returns
    ''' Nothing.
    ''' </summary>
    Public Function GetParameterValueBitMask(paramName As String) As Integer
        Dim param As ConfigParamBitMask = ParameterConfig.GetConfigParam(Of ConfigParamBitMask)(paramName)

        If param Is Nothing Then Return 0

        Return param.Value
    End Function

    ''' <summary>
    ''' Returns the configured search configuration name, e.g. a candidate for
    ''' ReceiverSearchSF2CompanyCode, or Nothing when GetConfigParam returns Nothing.
    ''' </summary>
    Public Function GetParameterValueSF2Config(paramName As String) As String
        Dim Param As ConfigParamSF2Config = ParameterConfig.GetConfigParam(Of ConfigParamSF2Config)(paramName)

        If Param Is Nothing Then
            Return Nothing
        End If

        Return Param.Value
    End Function
#End Region

End Class
End Namespace
