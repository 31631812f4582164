Imports BRAROZO.X4D.SPAP

''' <summary>Page extracted: the pages of a batch, in batch order, get the document split toggle of their document.</summary>
Public Class PageTests

    <Fact>
    Public Sub EachDocumentsPagesShareTheirSplitToggleAndTheNextDocumentFlipsIt()
        Dim App = BehindTheCheck.App()
        ' a batch with one folder, an invoice of two sheets and one of a single sheet
        Dim Top = App.CreateSuperDoc()
        Dim Folder = Top.CreateChild()
        For Each Sheets As Integer In {2, 1}
            Dim Doc = Folder.CreateChild()
            For i As Integer = 1 To Sheets
                Doc.CreateChild().ClassData.ToSheet().FrontPage.Result = NewRid()
            Next
        Next
        Dim Job = Host.LoadJob("Server", Top)
        Try
            AccPayGlobals.Globals.SPAP.PageHandler = New PageHandler ' a new batch
            Dim Toggles As New List(Of String)
            For Each Doc As Zendelor.AddIn.DCore.SuperDoc In Job.CurrentJob.SuperDoc.Children(0).Children
                For Each Sheet As Zendelor.AddIn.DCore.SuperDoc In Doc.Children
                    Dim Page = Sheet.ClassData.ToSheet().FrontPage
                    Assert.False(AccPayGlobals.Globals.SPAP.OnPageExtracted(Page, 0, 1)) ' the page type stays
                    Toggles.Add(Page.Result.Regions(AccPayGlobals.gFieldMapping.DocSplitId).ToField().Value.Text)
                Next
            Next
            Assert.Equal({"1", "1", "0"}, Toggles)
        Finally
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub APageWithoutRecognitionResultIsPassedOver()
        Dim App = BehindTheCheck.App()
        ' a batch with one invoice of one sheet that the recognition left without a result
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild().CreateChild()
        Dim Job = Host.LoadJob("Server", Top)
        Try
            AccPayGlobals.Globals.SPAP.PageHandler = New PageHandler ' a new batch
            Dim Page = Job.CurrentJob.SuperDoc.Children(0).Children(0).Children(0).ClassData.ToSheet().FrontPage
            Assert.Null(Page.Result)
            Assert.False(AccPayGlobals.Globals.SPAP.OnPageExtracted(Page, 0, 1)) ' the page type stays
        Finally
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub APageWithoutRecognitionResultIsPassedOverWithStaticAttachments()
        Dim App = BehindTheCheck.App()
        ' a batch with one invoice of one sheet that the recognition left without a result
        Dim Top = App.CreateSuperDoc()
        Top.CreateChild().CreateChild().CreateChild().UserProperty("Type") = "Sheet"
        Dim Cfg = AccPayGlobals.Globals.SPAP.Config
        Dim Was = Cfg.gl_StaticAttachments
        Cfg.gl_StaticAttachments = True
        Dim Job = Host.LoadJob("Server", Top)
        Try
            AccPayGlobals.Globals.SPAP.PageHandler = New PageHandler ' a new batch
            Dim Page = Job.CurrentJob.SuperDoc.Children(0).Children(0).Children(0).ClassData.ToSheet().FrontPage
            Assert.False(AccPayGlobals.Globals.SPAP.OnPageExtracted(Page, 0, 1)) ' the page type stays
        Finally
            Cfg.gl_StaticAttachments = Was
            Host.CommitJob(Job)
        End Try
    End Sub

End Class
