' Decides, when a job is committed, how the current job's documents are split into separate
' batches and which workflow queue they go to. It also reports creditor ids during export. Both
' handlers walk the same tree: the job's root SuperDoc holds batches, each batch holds documents,
' and each document holds pages. Routing is expressed only through the user properties SplitOut,
' SplitTag and WFParam3. These are written either on individual documents or, when the job stays
' whole, on the root. The component role string decides which branch runs.
Namespace SPAP

Friend Class SuperDocHandler
    Public Sub New()
        Reset()
    End Sub
    ''' <summary>
    ''' The class keeps no fields, so Reset has nothing to clear and both handlers read everything
    ''' from the current job at call time.
    ''' </summary>
    Public Sub Reset()
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    ' OnJobCommit()
    '----------------------------------------------------------------------------------------------------------------------------
    Public Sub OnJobCommit_SetDocSplittingAndRouting(ByVal Reason As Zendelor.AddIn.DCore.EJobCompletionReason, ByVal Message As String)
        ' Runs only for a successful commit. In roles containing Analyze, Verify or Supervisor it
        ' first marks special documents. It then either routes the whole job through the root's
        ' WFParam3 or gives individual documents split tags.
        modDebug.log_debug("SP_AccPay", "sd_2_OnJobCommit --- enter ---")
        ' Total documents across all batches, counted before any are marked or disposed. More than
        ' one leads to per-document tags; exactly one leads to routing through the root.
        Dim l_Doc_counter As Integer = 0
        If Reason <> Zendelor.AddIn.DCore.EJobCompletionReason.eJobCompletionReasonOK Then Exit Sub
        Dim l_boolSeparateEveryDoc As Boolean = False
        ' All three user properties must be defined in the document configuration because they are
        ' written below; VB's And evaluates all three checks even when the first fails.
        If Not (AccPayGlobals.CoreApplication.Config.DocPropertyExists(1, "SplitOut") = True And AccPayGlobals.CoreApplication.Config.DocPropertyExists(1, "SplitTag") = True And AccPayGlobals.CoreApplication.Config.DocPropertyExists(1, "WFParam3") = True) Then
            modDebug.log_debug("SP_AccPay", "sd_2_OnJobCommit -- No splitting because of lacking DocProperties")
            Exit Sub
        End If

        If AccPayGlobals.CoreApplication.CurrentJob Is Nothing Then Exit Sub
        If AccPayGlobals.CoreApplication.CurrentJob.SuperDoc Is Nothing Then Exit Sub
        With AccPayGlobals.CoreApplication.CurrentJob.SuperDoc
            'If we are not in the export component do the old splitting procedure
            If InStr(AccPayGlobals.CoreApplication.ComponentRole, AccPayGlobals.Globals.SPAP.Config.gl_Env_DocSeparator) = 0 Then
                ' Any other role without Analyze, Verify or Supervisor in its name leaves the job
                ' untouched.
                If InStr(AccPayGlobals.CoreApplication.ComponentRole, "Analyze") > 0 Or InStr(AccPayGlobals.CoreApplication.ComponentRole, "Verify") > 0 Or InStr(AccPayGlobals.CoreApplication.ComponentRole, "Supervisor") > 0 Then

                    If .Children.Count = 0 Then Exit Sub
                    'A batch is always represented by a multidocument or a singledocument in a simple workflow
                    Dim l_bat As Zendelor.AddIn.DCore.SuperDoc = .Children(0)
                    'Count all documents that are
                    For Each bat As Zendelor.AddIn.DCore.SuperDoc In .Children
                        l_Doc_counter += bat.Children.Count
                    Next
                    ' In Analyze, with ZUGFeRD import active and verification skipped, documents
                    ' whose messages region carries HasZUGFeRD = "1" are forced into a finished
                    ' state and tagged for export.
                    If InStr(AccPayGlobals.CoreApplication.ComponentRole, "Analyze") > 0 And AccPayGlobals.Globals.SPAP.Config.gl_ZUGFeRD_Import_Activate And AccPayGlobals.Globals.SPAP.Config.gl_ZUGFeRD_Import_SkipVerify Then
                        For Each bat As Zendelor.AddIn.DCore.SuperDoc In .Children
                            For Each D As Zendelor.AddIn.DCore.SuperDoc In bat.Children
                                If D.ClassData.ToDocument.Result.Regions.ItemExists(AccPayGlobals.Globals.SPAP.Config.gl_RegionNameMessages) Then
                                    Dim l_region As Zendelor.AddIn.DRID.Field
                                    l_region = D.ClassData.ToDocument.Result.Regions.Item(AccPayGlobals.Globals.SPAP.Config.gl_RegionNameMessages).ToField
                                    If l_region.Attributes.ItemExists("BRAROZO.SPAP.HasZUGFeRD") Then
                                        If l_region.Attributes.Item("BRAROZO.SPAP.HasZUGFeRD") = "1" Then
                                            Dim d_rid As Zendelor.AddIn.DRID.RID
                                            d_rid = D.ClassData.ToDocument.Result
                                            ' Each top-level region, and every region inside each
                                            ' table row, is set Ready with no error before the
                                            ' document itself is marked Checked.
                                            For Each r_r As Zendelor.AddIn.DRID.Region In d_rid.Regions
                                                If r_r.RegionType = Zendelor.AddIn.DRID.ERegionType.eTable Then
                                                    For Each row As Zendelor.AddIn.DRID.Row In r_r.ToTable.Rows
                                                        For Each reg As Zendelor.AddIn.DRID.Region In row.Regions
                                                            reg.State = Zendelor.AddIn.DRID.EState.eStateReady
                                                            reg.ErrorState = Zendelor.AddIn.DRID.EError.riNoError
                                                        Next
                                                    Next
                                                End If
                                                r_r.State = Zendelor.AddIn.DRID.EState.eStateReady
                                                r_r.ErrorState = Zendelor.AddIn.DRID.EError.riNoError
                                            Next
                                            D.State = Zendelor.AddIn.DCore.EDocState.eDocStateChecked
                                            D.ErrorState = 0
                                            ' Called only after all region and document states
                                            ' have been forced, so it sees the final values.
                                            modBooster.App.Validator.EvaluateAscendingTree(D)
                                            ' These values make the document count as already
                                            ' split out: the same-tag test below treats it as
                                            ' split, and the tagging loop skips it.
                                            D.UserProperty("SplitOut") = True 'Mark this document as separated
                                            D.UserProperty("SplitTag") = "ZUGFeRD"
                                            D.UserProperty("WFParam3") = "QExport"
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    End If
                    'Clear Separator DocTypes
                    Dim HasnotFinishedDoc As Boolean = True
                    ' Despite its name, HasnotFinishedDoc turns False as soon as any document is
                    ' below Checked, so False means at least one document is unfinished.
                    For Each bat As Zendelor.AddIn.DCore.SuperDoc In .Children
                        For Each D As Zendelor.AddIn.DCore.SuperDoc In bat.Children
                            ' A missing document ends the whole handler with no routing written.
                            If D Is Nothing Then Exit Sub
                            If AccPayGlobals.Globals.SPAP.Config.gl_DeleteAttachmentSeparator = True Then
                                For Each doc As Zendelor.AddIn.DCore.SuperDoc In D.Children
                                    ' Only pages whose model property IsAttachmentPageIndicator
                                    ' (default "0") equals "1" are marked Reported; the Dispose
                                    ' call follows for each page.
                                    Dim l_IsAttachmentPageIndicator As String = AccPayGlobals.gSPCore.LoadDocModelSPAPProperty(doc, "IsAttachmentPageIndicator", "0")
                                    If l_IsAttachmentPageIndicator = "1" Then
                                        doc.State = Zendelor.AddIn.DCore.EDocState.eDocStateReported
                                    End If
                                    doc.Dispose()
                                Next
                            End If
                            If AccPayGlobals.Globals.SPAP.Config.gl_MarkDoctypeOtherAsDelete Then
                                If Not D.ClassData.ToDocument.Result Is Nothing Then
                                    ' Documents classified as the Other base page type are marked
                                    ' Reported and disposed, yet their state is still tested
                                    ' below.
                                    If D.ClassData.ToDocument.Result.Name = AccPayGlobals.Globals.SPAP.FingerprintMapping.Other_BasePageType Then
                                        modDebug.log_debug("OnJobCommit", "Mark doctype 'Other' as delete; DocId = " & D.Id)
                                        D.State = Zendelor.AddIn.DCore.EDocState.eDocStateReported
                                        D.Dispose()
                                    End If
                                End If
                            End If
                            If D.State < Zendelor.AddIn.DCore.EDocState.eDocStateChecked Then
                                HasnotFinishedDoc = False
                                ' Without attachment cleanup, the scan of a batch stops at its
                                ' first unfinished document; REPEAT_ONCE sits before the outer
                                ' Next, so scanning continues with the next batch. With cleanup
                                ' on, the loop keeps going so every document's pages are
                                ' processed.
                                If Not AccPayGlobals.Globals.SPAP.Config.gl_DeleteAttachmentSeparator Then GoTo REPEAT_ONCE
                            End If
                        Next
REPEAT_ONCE:
                    Next

                    ' l_one_SplitTag becomes True when the job should move as one unit: either a
                    ' single document, or every document already split out with identical SplitTag
                    ' and WFParam3.
                    Dim l_one_SplitTag As Boolean = False
                    Dim l_splittag As String = ""
                    Dim l_splitOut As String = ""
                    Dim l_ReturnGroup As String = ""
                    'Single document test
                    If .Children.Count = 1 Then
                        ' One batch holding one document counts as one unit. Its WFParam3 becomes
                        ' the return group only if it was already split out; otherwise the group
                        ' stays empty.
                        If l_bat.Children.Count = 1 Then
                            l_one_SplitTag = True
                            If CBool(l_bat.Children(0).UserProperty("SplitOut")) Then
                                l_ReturnGroup = CStr(l_bat.Children(0).UserProperty("WFParam3"))
                            End If
                            GoTo IS_ONE_SINGLEDOC
                        End If
                    End If

                    'Check if the documents have the same split tag
                    For Each bat As Zendelor.AddIn.DCore.SuperDoc In .Children
                        For Each D As Zendelor.AddIn.DCore.SuperDoc In bat.Children
                            If D Is Nothing Then Exit Sub
                            ' l_ReturnGroup always holds the WFParam3 of the last document
                            ' examined, which is the shared value when all of them agree.
                            Dim l_DocSplitOut As Boolean = D.UserProperty("SplitOut")
                            Dim l_DocSplitTag As String = D.UserProperty("SplitTag")
                            l_ReturnGroup = D.UserProperty("WFParam3")
                            If l_DocSplitOut Then
                                ' The first split-out document sets the reference pair. For
                                ' example, two documents both (ZUGFeRD, QExport) give True, but a
                                ' second one with (ZUGFeRD, QTrash) gives False. Batches with no
                                ' documents at all leave the flag False.
                                If l_splittag = "" And l_splitOut = "" Then
                                    l_splittag = l_DocSplitTag
                                    l_splitOut = l_ReturnGroup
                                    l_one_SplitTag = True
                                Else
                                    If l_splittag = l_DocSplitTag And l_splitOut = l_ReturnGroup Then
                                        l_one_SplitTag = True
                                    Else
                                        l_one_SplitTag = False
                                        ' This jump ends the check for all batches.
                                        GoTo IS_ONE_SINGLEDOC
                                    End If
                                End If
                            Else
                                ' A single document that is not split out rules out routing the
                                ' job as one unit.
                                l_one_SplitTag = False
                                GoTo IS_ONE_SINGLEDOC
                            End If
                        Next
                    Next

IS_ONE_SINGLEDOC:
                    'The old behavior should only be used if there is no setting for the new behavior
                    If AccPayGlobals.Globals.SPAP.Config.gl_SplitEveryDocumentToSingleBatch Or AccPayGlobals.Globals.SPAP.Config.gl_RouteDocSplitter2Trash Then
                        ' Splitting every document or trashing splitter documents always
                        ' separates. Routing approved documents to export separates only when some
                        ' document is unfinished. With none of these settings, separation stays
                        ' off.
                        l_boolSeparateEveryDoc = True
                    ElseIf AccPayGlobals.Globals.SPAP.Config.gl_RouteApprovedDocumentsToExport Then
                        If Not HasnotFinishedDoc Then
                            l_boolSeparateEveryDoc = True
                        Else
                            l_boolSeparateEveryDoc = False
                        End If
                    End If

                    ' In Analyze, gl_DoNotSplitAfterAnalyze suppresses separation whenever some
                    ' document is still unfinished.
                    If l_boolSeparateEveryDoc = True And InStr(AccPayGlobals.CoreApplication.ComponentRole, "Analyze") > 0 And AccPayGlobals.Globals.SPAP.Config.gl_DoNotSplitAfterAnalyze And HasnotFinishedDoc = False Then l_boolSeparateEveryDoc = False

                    'Assign doc_splitter_tags
                    If l_boolSeparateEveryDoc = True And Not l_one_SplitTag = True Then
                        ' Only documents not yet split out and at least Checked are tagged;
                        ' unfinished ones keep their properties unchanged.
                        For Each bat As Zendelor.AddIn.DCore.SuperDoc In .Children
                            For Each D As Zendelor.AddIn.DCore.SuperDoc In bat.Children
                                If D Is Nothing Then Exit Sub
                                If Not CBool(D.UserProperty("SplitOut")) Then  'Don't reinitiate already split out documents!
                                    If D.State >= Zendelor.AddIn.DCore.EDocState.eDocStateChecked Then
                                        modDebug.log_debug("SP_AccPay", "sd_2_OnJobCommit -- Split out approved doc: " & D.Id)
                                        ' Route doctype splitter docs to trash
                                        Dim l_DocSplitter As Boolean = False
                                        ' A document counts as a splitter only when trash routing
                                        ' is on and its classification result names
                                        ' DocSplitterBasePagetype.
                                        If AccPayGlobals.Globals.SPAP.Config.gl_RouteDocSplitter2Trash Then
                                            If Not D.ClassData Is Nothing Then
                                                Dim l_tmpDoc As Zendelor.AddIn.DCore.Document = D.ClassData.ToDocument()
                                                If Not l_tmpDoc.Result Is Nothing Then
                                                    If l_tmpDoc.Result.Name = AccPayGlobals.Globals.SPAP.FingerprintMapping.DocSplitterBasePagetype Then
                                                        l_DocSplitter = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' With several documents, the first matching branch wins.
                                        ' A splitter goes to QTrash with its own Id as tag.
                                        ' Otherwise, splitting every document gives one tag per
                                        ' Id, with QExport only if gl_SplitedDocumentToExport.
                                        ' Otherwise, approved documents share the tag KeepTogether
                                        ' with QExport.
                                        If l_Doc_counter > 1 Then
                                            If AccPayGlobals.Globals.SPAP.Config.gl_RouteDocSplitter2Trash And l_DocSplitter Then
                                                D.UserProperty("SplitTag") = D.Id
                                                D.UserProperty("WFParam3") = "QTrash"
                                                D.UserProperty("SplitOut") = True
                                            ElseIf AccPayGlobals.Globals.SPAP.Config.gl_SplitEveryDocumentToSingleBatch Then  'Document belongs to a batch that it has to be splited in single batches
                                                'Write in Split Tag Zendelor_id.
                                                D.UserProperty("SplitOut") = True  'Mark this document as separated
                                                D.UserProperty("SplitTag") = D.Id  'Write in Split Tag ZendelorId
                                                If AccPayGlobals.Globals.SPAP.Config.gl_SplitedDocumentToExport Then
                                                    D.UserProperty("WFParam3") = "QExport"  'Write in batch for Export
                                                End If
                                            ElseIf AccPayGlobals.Globals.SPAP.Config.gl_RouteApprovedDocumentsToExport And HasnotFinishedDoc = False Then  'Erledigte Belege HasnotFinishedDoc=FALSE
                                                ' Every qualifying document gets the same literal
                                                ' tag, unlike the Id-based tags above.
                                                D.UserProperty("SplitOut") = True  'Mark this document as separated
                                                D.UserProperty("SplitTag") = "KeepTogether"
                                                D.UserProperty("WFParam3") = "QExport"  'Write in batch for Export
                                            End If
                                        Else 'l_Doc_counter=1
                                            ' With exactly one document there is nothing to split
                                            ' off: its split properties are cleared and the return
                                            ' group is written on the job's root SuperDoc, the
                                            ' same object as the With target.
                                            Dim d_batch As Zendelor.AddIn.DCore.SuperDoc = AccPayGlobals.CoreApplication.CurrentJob.SuperDoc
                                            D.UserProperty("SplitOut") = False
                                            D.UserProperty("SplitTag") = Nothing
                                            ' The document's previous WFParam3 is kept as the
                                            ' default; if none of the branches below applies, that
                                            ' value is copied to the root unchanged.
                                            l_ReturnGroup = D.UserProperty("WFParam3")
                                            D.UserProperty("WFParam3") = Nothing 'Following code solves problem it has to be empty after modifikation returngroup of the element
                                            If AccPayGlobals.Globals.SPAP.Config.gl_RouteDocSplitter2Trash And l_DocSplitter Then
                                                l_ReturnGroup = "QTrash"
                                            ElseIf AccPayGlobals.Globals.SPAP.Config.gl_SplitEveryDocumentToSingleBatch Then  'Document belongs to a batch that it has to be splited in single batches
                                                'Write in batch for Export
                                                If AccPayGlobals.Globals.SPAP.Config.gl_SplitedDocumentToExport Then
                                                    l_ReturnGroup = "QExport"  'Write in batch for Export
                                                End If
                                            ElseIf AccPayGlobals.Globals.SPAP.Config.gl_RouteApprovedDocumentsToExport And HasnotFinishedDoc = False Then  'Erledigte Belege HasnotFinishedDoc=FALSE
                                                l_ReturnGroup = "QExport"
                                            End If
                                            d_batch.UserProperty("WFParam3") = l_ReturnGroup
                                        End If
                                    End If
                                End If
                                ' Each visited document is disposed, whether or not it was tagged.
                                D.Dispose()
                            Next
                        Next
                    ElseIf l_one_SplitTag = True Then
                        ' The job moves as one unit: per-document split properties are cleared and
                        ' the shared group goes on the root. For example, two documents both
                        ' tagged ZUGFeRD with QExport leave the root with WFParam3 = QExport.
                        For Each bat As Zendelor.AddIn.DCore.SuperDoc In .Children
                            For Each D As Zendelor.AddIn.DCore.SuperDoc In bat.Children
                                D.UserProperty("SplitOut") = False
                                D.UserProperty("SplitTag") = Nothing
                                D.UserProperty("WFParam3") = Nothing
                                D.Dispose()
                            Next
                        Next
                        .UserProperty("WFParam3") = l_ReturnGroup
                    End If
                End If
            Else
                ' In the separator role no split decision is made and the whole root is routed to
                ' QAnalyze.
                .UserProperty("WFParam3") = "QAnalyze"
                modDebug.log_debug("SP_AccPay", "OnJobCommit -- documents are separated now, send to Analyze ")
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reports each document's creditor id during export, only when that field is enabled;
    ''' documents without a classification result or without the creditor region are skipped.
    ''' </summary>
    Public Sub OnJobCommit_WriteCreditorIdToPDB(ByVal Reason As Zendelor.AddIn.DCore.EJobCompletionReason, ByVal Message As String)
        If Reason <> Zendelor.AddIn.DCore.EJobCompletionReason.eJobCompletionReasonOK Then Exit Sub

        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then Exit Sub

        ' The role check lowercases the role first, so any role containing "export" in any letter
        ' case qualifies.
        If Not AccPayGlobals.CoreApplication.ComponentRole.ToLower.Contains("export") Then Exit Sub

        If AccPayGlobals.CoreApplication.CurrentJob Is Nothing Then Exit Sub
        If AccPayGlobals.CoreApplication.CurrentJob.SuperDoc Is Nothing Then Exit Sub
        With AccPayGlobals.CoreApplication.CurrentJob.SuperDoc
            For Each batch As Zendelor.AddIn.DCore.SuperDoc In .Children
                For Each D As Zendelor.AddIn.DCore.SuperDoc In batch.Children
                    If D.ClassData Is Nothing OrElse D.ClassData.ToDocument.Result Is Nothing Then
                        Continue For
                    End If
                    Dim d_rid As Zendelor.AddIn.DRID.RID = D.ClassData.ToDocument.Result
                    If d_rid.Regions.ItemExists(AccPayGlobals.gFieldMapping.CreditorId) Then
                        ' The report is wrapped in StartProcessing and FinishProcessing. Only the
                        ' name CreditorId and the field's text vary; the other arguments are fixed
                        ' or omitted.
                        D.StartProcessing()
                        D.ReportStateChange( _
                          -1, _
                          False, _
                          0, _
                          0, _
                          , , , , _
                          New String() {"CreditorId"}, _
                          New String() {d_rid.Regions(AccPayGlobals.gFieldMapping.CreditorId).ToField.Value.Text})

                        D.FinishProcessing()
                    End If
                Next
            Next

        End With
    End Sub

End Class

End Namespace
