Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports BRAROZO.X4D.SPAP
Imports Microsoft.VisualStudio.Tools.Applications

''' <summary>Verification events on the verifier's side of the package.</summary>
Public Class VerifyTests

    ''' <summary>The verify handler as Reset makes it behind its licence check.</summary>
    Private Shared Function Package() As Context_AccPay
        BehindTheCheck.App()
        Dim SPAP = AccPayGlobals.Globals.SPAP
        ' The handler field is non-public, so it is set by reflection. GetField returns Nothing
        ' when no instance field has that exact name, and SetValue then throws
        ' NullReferenceException, so renaming the field breaks every test that calls Package.
        GetType(Context_AccPay).GetField("_verifyHandler", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(SPAP, New VerifyHandler)
        SPAP.PageHandler = New PageHandler
        Return SPAP
    End Function

    ''' <summary>The verifier as the package asks it: its version and its current document.</summary>
    Private NotInheritable Class Verifier
        Inherits RealProxy
        ''' <summary>
        ''' Each proxy has one document. Its Result is the RID passed in, so the package reads that
        ''' RID's fields through get_CurrentDocument.
        ''' </summary>
        Private ReadOnly m_Document As New Zendelor.DCore.Interop.DocumentClass
        Sub New(ByVal Result As Zendelor.DRID.Interop.RID)
            MyBase.New(GetType(Zendelor.Verify.Interop.IVerifyCore))
            m_Document.Result = Result
        End Sub
        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim c = DirectCast(msg, IMethodCallMessage)
            ' Only these two property getters are answered; any other member of the interface
            ' returns Nothing.
            Dim r As Object = If(c.MethodName = "get_Version", "4.0.0.0", If(c.MethodName = "get_CurrentDocument", CObj(m_Document), Nothing))
            Return New ReturnMessage(r, Nothing, 0, c.LogicalCallContext, c)
        End Function
    End Class

    ''' <summary>A part of the verifier (the verifier itself, its navigator, edit view or a control) that gives the answers set
    ''' in Answers by member name, else nothing (True to a yes-or-no call), and notes the names of the members called.</summary>
    Private NotInheritable Class Part
        Inherits RealProxy
        ''' <summary>
        ''' Keyed by the message's method name, so a property read is entered under its accessor
        ''' name, for example get_Navigator rather than Navigator. Entries can be added after the
        ''' transparent proxy is handed out, because Invoke reads the dictionary on each call.
        ''' </summary>
        Friend ReadOnly Answers As New Dictionary(Of String, Object)
        Friend ReadOnly Calls As New List(Of String)
        Sub New(ByVal Face As Type)
            MyBase.New(Face)
        End Sub
        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim c = DirectCast(msg, IMethodCallMessage)
            ' Every call is recorded in order, duplicates included, before an answer is looked up.
            ' Tests can therefore assert the exact sequence, as the wait-queue test does with a
            ' single NextDocument.
            Calls.Add(c.MethodName)
            Dim r As Object = Nothing
            ' An entry in Answers wins even for Boolean members. Without one, a Boolean member
            ' returns True and any other member returns Nothing; for example, an unanswered
            ' get_ActiveControl yields Nothing, while an unanswered yes-or-no check passes.
            If Not Answers.TryGetValue(c.MethodName, r) AndAlso DirectCast(c.MethodBase, Reflection.MethodInfo).ReturnType Is GetType(Boolean) Then r = True
            Return New ReturnMessage(r, Nothing, 0, c.LogicalCallContext, c)
        End Function
    End Class

    <Fact>
    Public Sub TheVerifierShowsOnlyTheHeadersOfTheLayoutInUse()
        Dim SPAP = Package()
        ' without the simple layout (no table search switch), the layout with positions is the one in use
        SPAP.Config.gl_SimpleVerifyIfNoTableSearch = False
        ' With the switch off, both fields of the other layout, the one without positions and the
        ' barcode, get an empty display name; the positions field keeps its own name as its
        ' header.
        Assert.Equal("", SPAP.Verify_OnGetFieldDisplayName("ConText_WithoutPositions"))
        Assert.Equal("", SPAP.Verify_OnGetFieldDisplayName("VideoCoding_Barcode"))
        Assert.Equal("ConText_WithPositions", SPAP.Verify_OnGetFieldDisplayName("ConText_WithPositions"))
    End Sub

    <Fact>
    Public Sub TheCreditorSearchDialogOffersTheCreditorTableWithTheDocumentsCreditorId()
        Dim SPAP = Package()
        Dim M = AccPayGlobals.gFieldMapping
        ' the document in the verifier, with the creditor id the extraction found
        Dim Rid As New Zendelor.DRID.Interop.RIDClass With {.Name = "Invoice"}
        ' 4711 is the creditor id the extraction found, and it exists only on the verifier's
        ' current document.
        DirectCast(Rid.Regions.Create(M.CreditorId, Zendelor.DRID.Interop.ERegionType.riField), Zendelor.DRID.Interop.IField).Value.Text = "4711"
        Dim Verify = Host.Component("Verify", New Verifier(Rid).GetTransparentProxy())
        ' the object factory the Verify host hands to the add-in: the host's, behind its contract
        Dim HostItems = Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(VerifyTests).Assembly.CodeBase).LocalPath), "DVSTAHostItems.dll"))
        Dim HostFactory = Activator.CreateInstance(HostItems.GetType("Zendelor.AddIn.ObjectFactory"))
        Dim Types As New TypeInfrastructureManager
        ' The same type map is given to both the remote adapter and the add-in factory below; it
        ' names the contract type for the dialogue config.
        Types.CanonicalNameToTypeMap("Zendelor.AddIn.Verify.DBDialogConfig") = GetType(Zendelor.AddIn.Verify.DBDialogConfig)
        Dim Factory = DXBooster.ObjectFactory
        Dim Cfg = SPAP.Config
        ' The two switches and the factory are saved so the Finally block can restore them,
        ' whatever the assertions do.
        Dim Was = {Cfg.gl_Databaseless, Cfg.gl_PrepareDBSearch_Copy_CreditorId}
        Try
            DXBooster.ObjectFactory = New Zendelor.AddIn.ObjectFactory(New RemoteObjectAdapter(HostFactory.GetType(), HostFactory, Types), Types)
            AccPayGlobals.CoreApplication = Verify
            modBooster.App = Verify
            Cfg.gl_Databaseless = False
            Cfg.gl_PrepareDBSearch_Copy_CreditorId = True
            ' The field handed in comes from a fresh RID whose creditor id is empty. A start value
            ' of 4711 below can therefore only come from the verifier's current document.
            Dim Dialog = SPAP.Verify_OnPrepareDBSearch(NewRid(M.CreditorId, "").Regions(M.CreditorId).ToField())
            Assert.Equal(AccPayGlobals.gDatabaseMapping.CreditorData.Name, Dialog.TableName)
            ' the dialogue the host shows: one column per creditor column, the creditor id column starts with the document's id
            Dim Shown As Object = DirectCast(DirectCast(Dialog, IProxy).Contract, RemoteObjectAdapter).Target
            Dim Starts As New Dictionary(Of String, String)
            For i As Integer = 0 To Shown.Columns.Count - 1
                Starts(Shown.Columns(i).DBColumn) = Shown.Columns(i).StartValue
            Next
            ' The dictionary is keyed by column name, so equal counts show that every dialogue
            ' column reached the host with no two sharing a name.
            Assert.Equal(Dialog.Columns.Count, Starts.Count)
            Assert.Equal("4711", Starts(AccPayGlobals.gDatabaseMapping.CreditorData.ColumnId))
        Finally
            ' Every global changed above is set back here, so later tests start with the host app
            ' as core application and with the saved switches and factory.
            Cfg.gl_Databaseless = Was(0)
            Cfg.gl_PrepareDBSearch_Copy_CreditorId = Was(1)
            DXBooster.ObjectFactory = Factory
            AccPayGlobals.CoreApplication = Host.App()
            modBooster.App = Host.App()
            BRAROZO.ALRITO.SPAP.CVerifyCorePointer.ReleaseComponent()
        End Try
    End Sub

    ''' <summary>The verifier as the menu commands use it, on the given document (a document of a batch, with its result).</summary>
    Private Shared Function VerifierOn(ByVal Document As Zendelor.DCore.Interop.DocumentClass) As Part
        ' Answers the same two getters as Verifier. Being a Part, it also records calls and lets
        ' callers add answers after it is returned.
        Dim Verifier As New Part(GetType(Zendelor.Verify.Interop.IVerifyCore))
        Verifier.Answers("get_Version") = "4.0.0.0"
        Verifier.Answers("get_CurrentDocument") = Document
        ' Both globals point at the same wrapped proxy. Callers undo this in their Finally blocks
        ' by setting both back to Host.App().
        AccPayGlobals.CoreApplication = Host.Component("Verify", Verifier.GetTransparentProxy())
        modBooster.App = AccPayGlobals.CoreApplication
        Return Verifier
    End Function

    <Fact>
    Public Sub TheSecondWaitQueueGetsTheDocumentsTheVerifierPutsThere()
        Dim SPAP = Package()
        ' A level-1 super document. Its ClassData is the document the verifier shows, and the
        ' split-out marks are expected on the super document, not on that document.
        Dim SuperDoc As New Zendelor.DCore.Interop.SuperDocClass With {.Level = 1}
        Dim Document As Zendelor.DCore.Interop.DocumentClass = SuperDoc.ClassData
        Document.Result = New Zendelor.DRID.Interop.RIDClass With {.Name = "Invoice"}
        Dim Cfg = SPAP.Config
        Dim Was = {Cfg.gl_Env_Wait1, Cfg.gl_Env_Wait2}
        Try
            Dim Navigator As New Part(GetType(Zendelor.Verify.Interop.INavigator))
            ' The navigator is added after VerifierOn has returned. This works because Part reads
            ' Answers on each call.
            VerifierOn(Document).Answers("get_Navigator") = Navigator.GetTransparentProxy()
            Cfg.gl_Env_Wait1 = "Verify2"
            ' Wait 2 is mapped to the queue name Verify3. The expected workflow parameter is that
            ' name with a Q in front, QVerify3, and the split tag is KeepTogetherIn followed by
            ' it.
            Cfg.gl_Env_Wait2 = "Verify3"
            ' Workflow > wait 2, as the verifier's menu calls it
            SPAP.Verify_Menu("WorkflowWait2")
            Assert.True(CBool(SuperDoc.get_UserProperty("SplitOut")))
            Assert.Equal("QVerify3", CStr(SuperDoc.get_UserProperty("WFParam3")))
            Assert.Equal("KeepTogetherInQVerify3", CStr(SuperDoc.get_UserProperty("SplitTag")))
            ' Exactly one navigator call is expected: the verifier moves to the next document once
            ' and touches nothing else on the navigator.
            Assert.Equal({"NextDocument"}, Navigator.Calls)
        Finally
            Cfg.gl_Env_Wait1 = Was(0)
            Cfg.gl_Env_Wait2 = Was(1)
            AccPayGlobals.CoreApplication = Host.App()
            modBooster.App = Host.App()
            BRAROZO.ALRITO.SPAP.CVerifyCorePointer.ReleaseComponent()
        End Try
    End Sub

    <Fact>
    Public Sub TheOnlyPositionRowIsNotPutIntoTheExtraChargesHalfway()
        Dim SPAP = Package()
        Dim M = AccPayGlobals.gFieldMapping
        Dim SuperDoc As New Zendelor.DCore.Interop.SuperDocClass With {.Level = 1}
        Dim Document As Zendelor.DCore.Interop.DocumentClass = SuperDoc.ClassData
        Dim Rid As New Zendelor.DRID.Interop.RIDClass With {.Name = "Invoice"}
        Document.Result = Rid
        Dim Amounts As New Dictionary(Of String, Zendelor.DRID.Interop.IField)
        For Each Name In {M.ValueOfGoods, M.ExtraCharges1}
            Amounts(Name) = DirectCast(Rid.Regions.Create(Name, Zendelor.DRID.Interop.ERegionType.riField), Zendelor.DRID.Interop.IField)
        Next
        ' Value of goods 100.00 and extra charges 5.00, both checked for being unchanged after the
        ' menu command.
        Amounts(M.ValueOfGoods).Value.Text = "100.00"
        Amounts(M.ExtraCharges1).Value.Text = "5.00"
        ' the position table with one row, whose net amount the user turns into extra charges
        Dim Positions = DirectCast(Rid.Regions.Create(M.TableOfPositionData, Zendelor.DRID.Interop.ERegionType.riTable), Zendelor.DRID.Interop.ITable)
        Positions.Columns.Create(M.PosTotalNetAmount, Zendelor.DRID.Interop.ERegionType.riField)
        Dim NetAmount = DirectCast(Positions.Rows.Create().Regions(M.PosTotalNetAmount), Zendelor.DRID.Interop.IField)
        NetAmount.Value.Text = "20.00"
        For Each Fld In {Amounts(M.ValueOfGoods), Amounts(M.ExtraCharges1), NetAmount}
            Fld.State = Zendelor.DRID.Interop.EState.riApproved
        Next
        Try
            Dim Verifier = VerifierOn(Document)
            Dim EditView As New Part(GetType(Zendelor.Verify.Interop.IEditView))
            ' The edit view's active control is a Part with no answers: its Boolean members return
            ' True and the rest Nothing.
            EditView.Answers("get_ActiveControl") = New Part(GetType(Zendelor.Verify.Interop.IControl)).GetTransparentProxy()
            Verifier.Answers("get_EditView") = EditView.GetTransparentProxy()
            ' The current region is the row's net amount field, the 20.00 the user asks to move.
            Verifier.Answers("get_CurrentRegion") = NetAmount
            ' Every message box returns OK, whatever it asks.
            Verifier.Answers("ShowMessageBox") = "OK"
            ' Functions > row into extra charges, as the verifier's menu calls it
            SPAP.Verify_Menu("FunctionRowInExtraCharge")
            ' With only one row, the row stays, value of goods stays 100.00 and extra charges stay
            ' 5.00; moving the 20.00 would change these figures.
            Assert.Equal(1, Positions.Rows.Count)
            Assert.Equal("100.00", Amounts(M.ValueOfGoods).Value.Text)
            Assert.Equal("5.00", Amounts(M.ExtraCharges1).Value.Text)
            ' the user is told that the row could not be turned into extra charges
            Assert.Contains("ShowMessageBox", Verifier.Calls)
        Finally
            AccPayGlobals.CoreApplication = Host.App()
            modBooster.App = Host.App()
            BRAROZO.ALRITO.SPAP.CVerifyCorePointer.ReleaseComponent()
        End Try
    End Sub

    <Fact>
    Public Sub TheOnlyUserTableOfAProjectIsFoundInstalled()
        BehindTheCheck.App()
        ' a project of its own whose configuration holds one user table, the table search's CustomSearch
        Dim Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "x4d-tests-" & Guid.NewGuid().ToString("N"))
        ' The last two parts of the profile key, Verify and X4DOneTable, form the name the
        ' controller attaches to below. Root points the project at the temporary folder.
        Using cp As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Zendelor\Jalnevo\DCore\Profiles\Verify\X4DOneTable\ConnectorProfile")
            cp.SetValue("Root", Root)
            cp.SetValue("Queue", "X4DOneTable")
        End Using
        IO.Directory.CreateDirectory(IO.Path.Combine(Root, "Config", "UserTables"))
        ' The file name gives the table name CustomSearch. Its two columns are CLIENT_ID, with
        ' VarType 3, and CRED_ID, with no type.
        IO.File.WriteAllText(IO.Path.Combine(Root, "Config", "UserTables", "CustomSearch.xml"), "<UserTable><Column Name=""CLIENT_ID"" VarType=""3""/><Column Name=""CRED_ID""/></UserTable>")
        Dim Core As New Zendelor.DCore.Interop.ControllerClass()
        Core.Attach("Verify\X4DOneTable", Nothing)
        Core.Connect()
        Try
            ' The installed-table check is run with modBooster.App pointing at this controller,
            ' and App is reset to the host app afterwards.
            modBooster.App = New Zendelor.AddIn.DCore.Controller(Core)
            Assert.True(modUserTables.IsUserTableInstalled("CustomSearch"))
        Finally
            modBooster.App = Host.App()
        End Try
    End Sub

    <Fact>
    Public Sub TheWorkflowMessageStoredOnADocumentIsLoadedBack()
        Dim App = BehindTheCheck.App()
        Dim B = AccPayGlobals.gBooster
        Dim Top = App.CreateSuperDoc()
        ' Top gets a child and a grandchild. The grandchild is the document used below, reached
        ' again through the loaded job.
        Top.CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        Try
            Dim Doc = Job.CurrentJob.SuperDoc.Children(0).Children(0)
            Dim Rid = NewRid()
            ' the reason a document was split out, as the verifier stores it
            Assert.True(B.PatternStore2DocProperty(Doc, Rid, "SPMsg", "SplitOutReason", B.GetErrorPattern(0, "Bitte Bestellnummer klären")))
            Dim Loaded As CLanguageTransformer = Nothing
            Dim Applied As String = ""
            Assert.True(B.PatternLoadFromDocProperty(Doc, Rid, "SPMsg", "SplitOutReason", Loaded, Applied))
            Assert.NotNull(Loaded)
            Assert.Equal("Bitte Bestellnummer klären", Loaded.Text)
            Assert.Equal("Bitte Bestellnummer klären", Applied)
        Finally
            ' The job is committed even when an assertion fails.
            Host.CommitJob(Job)
        End Try
    End Sub

End Class
