Imports BRAROZO.X4D.SPAP

Public Class RemoteCommandTests

    ''' <summary>The custom data of a remote command: a batch with one folder and one invoice whose result is the RID.</summary>
    Private Shared Function Batch(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal Rid As Zendelor.AddIn.DRID.RID) As String
        Dim Top = App.CreateSuperDoc()
        Dim Doc = Top.CreateChild().CreateChild()
        Doc.ClassData.ToDocument().Result = Rid
        Return App.Utilities.UTF8ToString(App.SerializeDocument(Top, True, Nothing).SaveToXMLBuffer())
    End Function

    <Fact>
    Public Sub AnUnknownCommandIsAnsweredWithAnInvalidParamsReply()
        Dim App = BehindTheCheck.App()
        Dim Reply = New DocumentHandler().OnExecuteCommand("RENAME_CREDITOR", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", Batch(App, NewRid(AccPayGlobals.gFieldMapping.CreditorId, "4711")))
        Dim Xml As New Xml.XmlDocument
        Xml.LoadXml(Reply)
        Assert.Equal("-1", Xml.SelectSingleNode("XML/PARAMS/ERRORCODE").InnerText)
        Assert.EndsWith("Unknown command RENAME_CREDITOR", Xml.SelectSingleNode("XML/PARAMS/ERRORSTRING").InnerText)
    End Sub

    <Fact>
    Public Sub ACommandWithoutItsDocumentIsAnsweredWithAnInvalidParamsReply()
        BehindTheCheck.App()
        Dim Reply = New DocumentHandler().OnExecuteCommand("GET_DACTYLOGRAM_COUNT", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", "")
        Assert.Contains("Empty xmlCustomData", Reply)
    End Sub

End Class
