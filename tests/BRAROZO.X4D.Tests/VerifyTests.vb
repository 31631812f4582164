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
        GetType(Context_AccPay).GetField("_verifyHandler", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(SPAP, New VerifyHandler)
        SPAP.PageHandler = New PageHandler
        Return SPAP
    End Function

    ''' <summary>The verifier as the package asks it: its version and its current document.</summary>
    Private NotInheritable Class Verifier
        Inherits RealProxy
        Private ReadOnly m_Document As New Zendelor.DCore.Interop.DocumentClass
        Sub New(ByVal Result As Zendelor.DRID.Interop.RID)
            MyBase.New(GetType(Zendelor.Verify.Interop.IVerifyCore))
            m_Document.Result = Result
        End Sub
        Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
            Dim c = DirectCast(msg, IMethodCallMessage)
            Dim r As Object = If(c.MethodName = "get_Version", "4.0.0.0", If(c.MethodName = "get_CurrentDocument", CObj(m_Document), Nothing))
            Return New ReturnMessage(r, Nothing, 0, c.LogicalCallContext, c)
        End Function
    End Class

    <Fact>
    Public Sub TheVerifierShowsOnlyTheHeadersOfTheLayoutInUse()
        Dim SPAP = Package()
        ' without the simple layout (no table search switch), the layout with positions is the one in use
        SPAP.Config.gl_SimpleVerifyIfNoTableSearch = False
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
        DirectCast(Rid.Regions.Create(M.CreditorId, Zendelor.DRID.Interop.ERegionType.riField), Zendelor.DRID.Interop.IField).Value.Text = "4711"
        Dim Verify = Host.Component("Verify", New Verifier(Rid).GetTransparentProxy())
        ' the object factory the Verify host hands to the add-in: the host's, behind its contract
        Dim HostItems = Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(VerifyTests).Assembly.CodeBase).LocalPath), "DVSTAHostItems.dll"))
        Dim HostFactory = Activator.CreateInstance(HostItems.GetType("Zendelor.AddIn.ObjectFactory"))
        Dim Types As New TypeInfrastructureManager
        Types.CanonicalNameToTypeMap("Zendelor.AddIn.Verify.DBDialogConfig") = GetType(Zendelor.AddIn.Verify.DBDialogConfig)
        Dim Factory = DXBooster.ObjectFactory
        Dim Cfg = SPAP.Config
        Dim Was = {Cfg.gl_Databaseless, Cfg.gl_PrepareDBSearch_Copy_CreditorId}
        Try
            DXBooster.ObjectFactory = New Zendelor.AddIn.ObjectFactory(New RemoteObjectAdapter(HostFactory.GetType(), HostFactory, Types), Types)
            AccPayGlobals.CoreApplication = Verify
            modBooster.App = Verify
            Cfg.gl_Databaseless = False
            Cfg.gl_PrepareDBSearch_Copy_CreditorId = True
            Dim Dialog = SPAP.Verify_OnPrepareDBSearch(NewRid(M.CreditorId, "").Regions(M.CreditorId).ToField())
            Assert.Equal(AccPayGlobals.gDatabaseMapping.CreditorData.Name, Dialog.TableName)
            ' the dialogue the host shows: one column per creditor column, the creditor id column starts with the document's id
            Dim Shown As Object = DirectCast(DirectCast(Dialog, IProxy).Contract, RemoteObjectAdapter).Target
            Dim Starts As New Dictionary(Of String, String)
            For i As Integer = 0 To Shown.Columns.Count - 1
                Starts(Shown.Columns(i).DBColumn) = Shown.Columns(i).StartValue
            Next
            Assert.Equal(Dialog.Columns.Count, Starts.Count)
            Assert.Equal("4711", Starts(AccPayGlobals.gDatabaseMapping.CreditorData.ColumnId))
        Finally
            Cfg.gl_Databaseless = Was(0)
            Cfg.gl_PrepareDBSearch_Copy_CreditorId = Was(1)
            DXBooster.ObjectFactory = Factory
            AccPayGlobals.CoreApplication = Host.App()
            modBooster.App = Host.App()
            BRAROZO.ALRITO.SPAP.CVerifyCorePointer.ReleaseComponent()
        End Try
    End Sub

End Class
