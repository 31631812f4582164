Imports BRAROZO.X4D.SPAP

Public Class RemoteCommandTests

    ''' <summary>The custom data of a remote command: a batch with one folder and one invoice whose result is the RID.</summary>
    Private Shared Function Batch(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal Rid As Zendelor.AddIn.DRID.RID) As String
        Dim Top = App.CreateSuperDoc()
        Dim Doc = Top.CreateChild().CreateChild()
        Doc.ClassData.ToDocument().Result = Rid
        ' Serializes the batch from its top node to an XML buffer and turns the UTF-8 bytes into
        ' the custom-data string that OnExecuteCommand takes.
        Return App.Utilities.UTF8ToString(App.SerializeDocument(Top, True, Nothing).SaveToXMLBuffer())
    End Function

    <Fact>
    Public Sub AnUnknownCommandIsAnsweredWithAnInvalidParamsReply()
        Dim App = BehindTheCheck.App()
        ' RENAME_CREDITOR is not a known command. The reply is still well-formed XML, with
        ' ERRORCODE -1 and an error string ending in the command's name.
        Dim Reply = New DocumentHandler().OnExecuteCommand("RENAME_CREDITOR", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", Batch(App, NewRid(AccPayGlobals.gFieldMapping.CreditorId, "4711")))
        Dim Xml As New Xml.XmlDocument
        Xml.LoadXml(Reply)
        Assert.Equal("-1", Xml.SelectSingleNode("XML/PARAMS/ERRORCODE").InnerText)
        Assert.EndsWith("Unknown command RENAME_CREDITOR", Xml.SelectSingleNode("XML/PARAMS/ERRORSTRING").InnerText)
    End Sub

    <Fact>
    Public Sub DactylogramCountIsAnsweredForTheCreditorOfTheDocument()
        Dim App = BehindTheCheck.App()
        ' the project's dactylogram table with two fingerprints of creditor 4711 and one of another creditor
        Dim Tables As String = IO.Path.Combine(Host.Root, "Config", "UserTables")
        IO.Directory.CreateDirectory(Tables)
        IO.File.WriteAllText(IO.Path.Combine(Tables, "Dactylogram.xml"), "<UserTable><Column Name=""CLIENT_ID"" VarType=""3""/><Column Name=""CRED_ID""/></UserTable>")
        For Each Creditor As String In {"4711", "4711", "0815"}
            Dim Row As New Zendelor.AddIn.DCore.RowElements
            Row.AddNewItem("CLIENT_ID", App.Config.ClientId)
            Row.AddNewItem("CRED_ID", Creditor)
            App.Config.AddUserParameterTableRow("Dactylogram", Row)
        Next
        Dim M = AccPayGlobals.gFieldMapping
        ' The document result holds the creditor and dactylogram fields, both empty. The creditor
        ' to count comes from CREDITORID in the parameters, which gives 2 of the 3 rows.
        Dim Reply = New DocumentHandler().OnExecuteCommand("GET_DACTYLOGRAM_COUNT", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", Batch(App, NewRid(M.CreditorId, "", SPCore.SPCore.FieldMapping.Dactylogram, "")))
        Dim Xml As New Xml.XmlDocument
        Xml.LoadXml(Reply)
        ' The reply is passed as the assertion message, so a failing error code shows the whole
        ' reply.
        Assert.True("0" = Xml.SelectSingleNode("XML/PARAMS/ERRORCODE").InnerText, Reply)
        Assert.Equal("2", Xml.SelectSingleNode("XML/PARAMS/DACTYLOGRAM_COUNT").InnerText)
    End Sub

    <Fact>
    Public Sub ACommandWithoutItsDocumentIsAnsweredWithAnInvalidParamsReply()
        BehindTheCheck.App()
        ' Empty custom data leaves no document to act on; instead of throwing, the reply names the
        ' empty xmlCustomData.
        Dim Reply = New DocumentHandler().OnExecuteCommand("GET_DACTYLOGRAM_COUNT", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", "")
        Assert.Contains("Empty xmlCustomData", Reply)
    End Sub

    <Fact>
    Public Sub DeletingAllDactylogramsRemovesMoreThanAHundred()
        Dim App = BehindTheCheck.App()
        Dim Tables As String = IO.Path.Combine(Host.Root, "Config", "UserTables")
        IO.Directory.CreateDirectory(Tables)
        IO.File.WriteAllText(IO.Path.Combine(Tables, "Dactylogram.xml"), "<UserTable><Column Name=""CLIENT_ID"" VarType=""3""/><Column Name=""CRED_ID""/></UserTable>")
        ' 101 rows are one more than a hundred, and the table must end up empty, so the row past
        ' the hundredth must be removed too.
        For i As Integer = 1 To 101
            Dim Row As New Zendelor.AddIn.DCore.RowElements
            Row.AddNewItem("CLIENT_ID", App.Config.ClientId)
            Row.AddNewItem("CRED_ID", CStr(i))
            App.Config.AddUserParameterTableRow("Dactylogram", Row)
        Next
        Dim Rid = NewRid(SPCore.SPCore.FieldMapping.Dactylogram, "")
        Dim Doc = App.CreateSuperDoc().CreateChild().CreateChild()
        Doc.ClassData.ToDocument().Result = Rid
        ' DeleteDactylograms is called directly on the document and its result, not through a
        ' remote command. With both flags False it must return True and leave no rows.
        Assert.True(AccPayGlobals.gSPCore.DeleteDactylograms(Doc, Rid, False, False))
        Assert.Empty(App.Config.GetUserParameterRowList("Dactylogram"))
    End Sub

    <Fact>
    Public Sub ATrainingCommandsErrorReplyKeepsAnAmpersandOfItsMessage()
        Dim App = BehindTheCheck.App()
        Dim M = AccPayGlobals.gFieldMapping
        ' The field name arrives escaped as R&amp;D. Once the reply is parsed it must read R&D, so
        ' the ampersand is escaped exactly once in the reply, neither dropped nor doubled.
        Dim Reply = New DocumentHandler().OnExecuteCommand("IS_TRAINED", "<XML><PARAMS><CREDITORID>4711</CREDITORID><FIELDNAME>R&amp;D</FIELDNAME></PARAMS></XML>", Batch(App, NewRid(M.CreditorId, "")))
        Dim Xml As New Xml.XmlDocument
        Xml.LoadXml(Reply)
        ' A field missing from the result gives -2, which sets it apart from the -1 of an unknown
        ' command.
        Assert.Equal("-2", Xml.SelectSingleNode("XML/PARAMS/ERRORCODE").InnerText)
        Assert.Equal("Field R&D is missing in the result", Xml.SelectSingleNode("XML/PARAMS/ERRORSTRING").InnerText)
    End Sub

    <Fact>
    Public Sub RemovingACreditorsDactylogramsRemovesMoreThanAHundred()
        Dim App = BehindTheCheck.App()
        Dim Tables As String = IO.Path.Combine(Host.Root, "Config", "UserTables")
        IO.Directory.CreateDirectory(Tables)
        IO.File.WriteAllText(IO.Path.Combine(Tables, "Dactylogram.xml"), "<UserTable><Column Name=""CLIENT_ID"" VarType=""3""/><Column Name=""CRED_ID""/></UserTable>")
        ' Counting 0 to 101 gives 102 rows: one for creditor 0815 and 101 for 4711.
        For i As Integer = 0 To 101
            Dim Row As New Zendelor.AddIn.DCore.RowElements
            Row.AddNewItem("CLIENT_ID", App.Config.ClientId)
            Row.AddNewItem("CRED_ID", If(i = 0, "0815", "4711"))
            App.Config.AddUserParameterTableRow("Dactylogram", Row)
        Next
        Dim M = AccPayGlobals.gFieldMapping
        Dim Reply = New DocumentHandler().OnExecuteCommand("REMOVE_DACTYLOGRAMS", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", Batch(App, NewRid(M.CreditorId, "", SPCore.SPCore.FieldMapping.Dactylogram, "")))
        ' Success is checked on the raw reply text, as the literal element
        ' <ERRORCODE>0</ERRORCODE>.
        Assert.Contains("<ERRORCODE>0</ERRORCODE>", Reply)
        ' only the other creditor's fingerprint is left
        Assert.Single(App.Config.GetUserParameterRowList("Dactylogram"))
    End Sub

    <Fact>
    Public Sub DactylogramCountCountsMoreThanAHundred()
        Dim App = BehindTheCheck.App()
        Dim Tables As String = IO.Path.Combine(Host.Root, "Config", "UserTables")
        IO.Directory.CreateDirectory(Tables)
        IO.File.WriteAllText(IO.Path.Combine(Tables, "Dactylogram.xml"), "<UserTable><Column Name=""CLIENT_ID"" VarType=""3""/><Column Name=""CRED_ID""/></UserTable>")
        For i As Integer = 1 To 101
            Dim Row As New Zendelor.AddIn.DCore.RowElements
            Row.AddNewItem("CLIENT_ID", App.Config.ClientId)
            Row.AddNewItem("CRED_ID", "4711")
            App.Config.AddUserParameterTableRow("Dactylogram", Row)
        Next
        Dim M = AccPayGlobals.gFieldMapping
        Dim Reply = New DocumentHandler().OnExecuteCommand("GET_DACTYLOGRAM_COUNT", "<XML><PARAMS><CREDITORID>4711</CREDITORID></PARAMS></XML>", Batch(App, NewRid(M.CreditorId, "", SPCore.SPCore.FieldMapping.Dactylogram, "")))
        Dim Xml As New Xml.XmlDocument
        Xml.LoadXml(Reply)
        ' All 101 rows of creditor 4711 are counted, with none cut off at a hundred.
        Assert.Equal("101", Xml.SelectSingleNode("XML/PARAMS/DACTYLOGRAM_COUNT").InnerText)
    End Sub

End Class
