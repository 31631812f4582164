Imports BRAROZO.X4D.SPAP

''' <summary>Job commit: the analysis component splits the approved documents of a batch out, each to a batch of its own for the export.</summary>
Public Class JobCommitTests

    <Fact>
    Public Sub EveryApprovedDocumentIsSplitOutToTheExport()
        Dim App = BehindTheCheck.App()
        Dim Top = App.CreateSuperDoc()
        Dim Folder = Top.CreateChild()
        For i As Integer = 1 To 2
            Dim Doc = Folder.CreateChild()
            ' Each document gets a fresh result and the checked state, so both documents of the
            ' folder count as approved and are expected to be split out.
            Doc.ClassData.ToDocument().Result = NewRid()
            Doc.State = Zendelor.AddIn.DCore.EDocState.eDocStateChecked
        Next
        Dim Cfg = AccPayGlobals.Globals.SPAP.Config
        ' Config is shared through AccPayGlobals, so both switches are saved before they are set,
        ' and the Finally block puts them back for the other tests.
        Dim Was = {Cfg.gl_SplitEveryDocumentToSingleBatch, Cfg.gl_SplitedDocumentToExport}
        Cfg.gl_SplitEveryDocumentToSingleBatch = True
        Cfg.gl_SplitedDocumentToExport = True
        ' The job is loaded before the handler runs, and the split marks are then read back from
        ' Job.CurrentJob.
        Dim Job = Host.LoadJob("Analyze", Top)
        Try
            Call New SuperDocHandler().OnJobCommit_SetDocSplittingAndRouting(Zendelor.AddIn.DCore.EJobCompletionReason.eJobCompletionReasonOK, "")
            For Each Doc As Zendelor.AddIn.DCore.SuperDoc In Job.CurrentJob.SuperDoc.Children(0).Children
                ' With both switches on, each document is marked SplitOut, tagged with its own Id
                ' so that it lands in a batch of its own, and routed to QExport.
                Assert.True(CBool(Doc.UserProperty("SplitOut")))
                Assert.Equal(Doc.Id, CStr(Doc.UserProperty("SplitTag")))
                Assert.Equal("QExport", CStr(Doc.UserProperty("WFParam3")))
            Next
        Finally
            Cfg.gl_SplitEveryDocumentToSingleBatch = Was(0)
            Cfg.gl_SplitedDocumentToExport = Was(1)
            ' CommitJob sits in Finally so that the loaded job is committed even when an assertion
            ' fails.
            Host.CommitJob(Job)
        End Try
    End Sub

    <Fact>
    Public Sub DocumentsSplitOutUnderDifferentTagsKeepTheirTagsInEveryBatch()
        Dim App = BehindTheCheck.App()
        ' two batches: the first holds approved documents split out under tags A and B, the second one under tag A
        Dim Top = App.CreateSuperDoc()
        For Each Tags As String() In {New String() {"A", "B"}, New String() {"A"}}
            Dim Folder = Top.CreateChild()
            For Each Tag In Tags
                Dim Doc = Folder.CreateChild()
                Doc.ClassData.ToDocument().Result = NewRid()
                Doc.State = Zendelor.AddIn.DCore.EDocState.eDocStateChecked
                Doc.UserProperty("SplitOut") = True
                Doc.UserProperty("SplitTag") = Tag
                ' The route is built from the tag (tag B gives QB), so a route that still fits its
                ' tag shows that the tag was kept.
                Doc.UserProperty("WFParam3") = "Q" & Tag
            Next
        Next
        Dim Cfg = AccPayGlobals.Globals.SPAP.Config
        Dim Was = Cfg.gl_SplitEveryDocumentToSingleBatch
        ' Only the single-batch switch is turned on here and the export switch is left as it was;
        ' the expected routes show that the documents keep their preset queues.
        Cfg.gl_SplitEveryDocumentToSingleBatch = True
        Dim Job = Host.LoadJob("Analyze", Top)
        Try
            Call New SuperDocHandler().OnJobCommit_SetDocSplittingAndRouting(Zendelor.AddIn.DCore.EJobCompletionReason.eJobCompletionReasonOK, "")
            Dim Routes As New List(Of String)
            For Each Folder As Zendelor.AddIn.DCore.SuperDoc In Job.CurrentJob.SuperDoc.Children
                For Each Doc As Zendelor.AddIn.DCore.SuperDoc In Folder.Children
                    Routes.Add(CStr(Doc.UserProperty("SplitTag")) & " " & CStr(Doc.UserProperty("WFParam3")))
                Next
            Next
            ' Routes are gathered folder by folder in child order: A and B from the first batch,
            ' then A from the second. Tag A in both batches stays A, not renumbered per batch.
            Assert.Equal({"A QA", "B QB", "A QA"}, Routes)
        Finally
            Cfg.gl_SplitEveryDocumentToSingleBatch = Was
            Host.CommitJob(Job)
        End Try
    End Sub

End Class
