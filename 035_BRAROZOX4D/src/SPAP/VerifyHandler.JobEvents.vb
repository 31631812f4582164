' Answers events from the verification client for the partial VerifyHandler class. It builds
' completion lists for fields, decides which region headers get an empty display name, and sets
' completion and read-only flags on fields when a group is created. Job handlers build the menu on
' load, show a stored batch comment that the user can clear, and reset booster events on cancel or
' commit. The leave handlers decide whether an incomplete document or job may be left, based on
' the component role and the SplitOut user property. Several handlers first call
' CVerifyCorePointer.GetComponent to fill doc, SD and _walker, and they stop when it returns
' False.
Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP
Partial Class VerifyHandler

    Friend Function Verify_OnFieldGetCompletions(ByVal Field As Zendelor.AddIn.DRID.Field) As String()
        Dim doc As Zendelor.AddIn.DCore.Document = Nothing
        Dim _walker As Zendelor.AddIn.DRID.RID = Nothing
        Dim SD As Zendelor.AddIn.DCore.SuperDoc = Nothing

        ' Starts as an empty array with upper bound -1, so any path that finds nothing returns
        ' zero entries rather than Nothing. This includes a failed GetComponent.
        Verify_OnFieldGetCompletions = New String(-1) {}


        'Komplementäre Formularfelder

        If CVerifyCorePointer.GetComponent(doc, SD, _walker) = False Then Exit Function
        ' The lock indicator offers a fixed two-value list.
        If Field.Name = gFieldMapping.LockIndicator Then
            Verify_OnFieldGetCompletions = New String() {"J", "N"}
        ElseIf Field.Name = gFieldMapping.TaxRate1 Or Field.Name = gFieldMapping.TaxRate2 Or Field.Name = gFieldMapping.TaxRate3 Or _
            Field.Name = gFieldMapping.TaxRate4 Then
            ' All four tax rate fields share one list from Utils.Document.DeterminTaxRates.
            Verify_OnFieldGetCompletions = Utils.Document.DeterminTaxRates
        ElseIf Field.Name = gFieldMapping.OrderNumber Or Field.Name = gFieldMapping.PosOrderNumber Then
            Dim creditorIdField As Zendelor.AddIn.DRID.Field = Nothing
            Dim ridcreditor As Zendelor.AddIn.DRID.RID

            ' The order field is either a direct child of a RID (header field) or sits inside a
            ' table whose parent is a RID (position column). In both cases the creditor ID field
            ' is looked up by name in that RID. If neither shape matches, or the RID has no
            ' creditor region, creditorIdField stays Nothing and no completions are returned.
            If Field.Parent.RegionType = Zendelor.AddIn.DRID.ERegionType.ertRID Then 'Hier Bestellnummer noch was doppelt so groß.. siehe Vendor..
                ridcreditor = Field.Parent.ToRID()
                If ridcreditor.Regions.ItemExists(gFieldMapping.CreditorId) Then
                    creditorIdField = ridcreditor.Regions(gFieldMapping.CreditorId).ToField
                End If
            ElseIf Field.Parent.Parent.RegionType = Zendelor.AddIn.DRID.ERegionType.ertRID Then
                ' For the table case, Field.Parent is the table and its Parent is the RID checked
                ' on the ElseIf line.
                Dim TableField As Zendelor.AddIn.DRID.Table = Field.Parent.ToTable
                ridcreditor = TableField.Parent.ToRID()
                If ridcreditor.Regions.ItemExists(gFieldMapping.CreditorId) Then
                    creditorIdField = ridcreditor.Regions(gFieldMapping.CreditorId).ToField
                End If
            End If

            If Not creditorIdField Is Nothing Then
                Dim CreditorId As String = creditorIdField.Value.Text()
                ' The database is queried only when the creditor field has no error and holds
                ' text, so a missing or unverified creditor yields no order suggestions.
                If creditorIdField.ErrorState = Zendelor.AddIn.DRID.EError.rErrNone AndAlso Len(CreditorId) > 0 Then
                    ' Matches position records by the creditor ID and the order number typed so
                    ' far. The numeric arguments are passed through unchanged, and the result is
                    ' an array of record numbers.
                    Dim PositionRecords() As Integer = gBooster.FullMatch(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, gDatabaseMapping.PositionData.ColumnOrderNumber, CreditorId, Field.Value.Text, 3, 7, 200)
                    If UBound(PositionRecords) >= 0 Then
                        ' Several position records can carry the same order number, so a
                        ' dictionary keyed by the value removes duplicates. For example, records
                        ' whose order numbers read A, B, A give the entries A and B.
                        Dim dicFullList As New Dictionary(Of String, String)
                        Dim recNr As Integer
                        For Each recNr In PositionRecords
                            Dim TheValue As String = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, recNr)
                            If Not dicFullList.ContainsKey(TheValue) Then
                                dicFullList.Add(TheValue, TheValue)
                            End If
                        Next

                        If dicFullList.Count > 0 Then
                            ' The array is sized to the distinct count and filled in the
                            ' dictionary's enumeration order. Key and value are the same string.
                            Dim aryCompl(dicFullList.Count - 1) As String
                            Dim Key As String
                            Dim i As Integer = 0
                            For Each Key In dicFullList.Keys
                                aryCompl(i) = dicFullList.Item(Key)
                                i += 1
                            Next

                            Verify_OnFieldGetCompletions = aryCompl
                        End If
                    End If
                End If
            End If
        ElseIf Field.Name = gFieldMapping.DocumentType Then
            ' The document type list comes from four configured invoice type values.
            Verify_OnFieldGetCompletions = New String() {Globals.SPAP.Config.gl_Invoice_RMB, Globals.SPAP.Config.gl_Invoice_ROB, Globals.SPAP.Config.gl_Invoice_GMB, Globals.SPAP.Config.gl_Invoice_GOB}
        ElseIf AlternativesExists(Field) Then
            Dim arr(Field.Alternatives.Count - 1) As String
            Dim i As Integer = 0
            Dim alt As Zendelor.AddIn.DRID.Value
            For Each alt In Field.Alternatives
                arr(i) = alt.Text
                If Field.Name = gFieldMapping.DocumentDate Then
                    'Datumsvermeidung der Bindestriche
                    Dim TheDate As Date = CoreApplication.Utilities.VariantFromDate(arr(i))
                    ' Rebuilds each date alternative as day.month.year with dots and no zero
                    ' padding, so hyphenated date texts are not offered.
                    arr(i) = DateAndTime.Day(TheDate) & "." & Month(TheDate) & "." & Year(TheDate)
                ElseIf Field.Name = gFieldMapping.CreditorId Then
                    ' Only alternatives whose start matches the typed text, ignoring case, are
                    ' enriched. For example, typed "ab1" matches "AB123", which is looked up with
                    ' the pattern "*AB123". If the first hit has a name, the entry becomes "AB123
                    ' # name". An empty field text matches every alternative.
                    If UCase(Left(alt.Text, Len(Field.Value.Text))) = UCase(Field.Value.Text) Then
                        Dim sSearchPattern As String = "*" & arr(i)
                        Dim CreditorIds() As Integer = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sSearchPattern, 11, 100)
                        If UBound(CreditorIds) >= 0 Then arr(i) = arr(i) & " # " & gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnName, CreditorIds(0))
                    End If
                End If
                i += 1
            Next
            If i = 0 Then
                ReDim arr(0)
            Else
                ' Trims arr to the i entries written in the loop.
                ReDim Preserve arr(i - 1)
            End If
            ' Copies the trimmed entries into a fresh array of i elements, which becomes the
            ' result.
            Dim newArr(i - 1) As String
            For j As Integer = LBound(arr) To UBound(arr)
                newArr(j) = arr(j)
            Next

            Verify_OnFieldGetCompletions = newArr
        End If

    End Function


    ''' <summary>
    ''' Paired regions are shown in complementary cases. ConText_Without regions get an empty name
    ''' when the layout is not simple or table search is on. ConText_With regions get an empty name
    ''' when the layout is simple and table search is not on. VideoCoding_Barcode always gets an
    ''' empty name, and every other region gets its configured header.
    ''' </summary>
    Friend Function Verify_OnGetFieldDisplayName(ByVal RegionName As String) As String
        If RegionName.StartsWith("ConText_Without") Then
            If Globals.SPAP.PageHandler.UseSimpleVerifyLayout = False Or Globals.SPAP.Config.TableSearchMode.GetMode() = SPAPTableSarchMode.Mode.TS_On Then
                Return String.Empty
            End If
        ElseIf RegionName.StartsWith("ConText_With") Then
            If Globals.SPAP.PageHandler.UseSimpleVerifyLayout = True And Globals.SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On Then
                Return String.Empty
            End If
        ElseIf RegionName = "VideoCoding_Barcode" Then
            Return String.Empty
        End If
        Return GetRegionHeader(RegionName)
    End Function

    ''' <summary>
    ''' The fields enabled here for script completions are the same ones that get fixed lists in
    ''' Verify_OnFieldGetCompletions.
    ''' </summary>
    Friend Sub Verify_OnGroupCreated()
        'Wird aufgerufen, wenn ein Job geladen wird
        Dim doc As Zendelor.AddIn.DCore.Document = Nothing
        Dim _walker As Zendelor.AddIn.DRID.RID = Nothing
        Dim SD As Zendelor.AddIn.DCore.SuperDoc = Nothing

        If CVerifyCorePointer.GetComponent(doc, SD, _walker) = False Then Exit Sub

        SetScriptCompletionsEnabled(gFieldMapping.TaxRate1, True)
        SetScriptCompletionsEnabled(gFieldMapping.TaxRate2, True)
        SetScriptCompletionsEnabled(gFieldMapping.TaxRate3, True)
        SetScriptCompletionsEnabled(gFieldMapping.TaxRate4, True)

        SetScriptCompletionsEnabled(gFieldMapping.LockIndicator, True)

        If Globals.SPAP.Config.gl_Databaseless = False Then
            ' When a database is used and the creditor ID is enabled, the creditor ID is looked up
            ' through the custom DB. The creditor detail fields become read-only.
            If Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then
                SetCustomDBEnabled(gFieldMapping.CreditorId, True)
                SetReadOnly(gFieldMapping.CreditorName, True)
                ' Account and bank numbers stay editable when only name, zip, city and country are
                ' set from creditor data.
                If Globals.SPAP.Config.gl_SetCreditorInformationOnlyNameZipCityCountry = False Then
                    SetReadOnly(gFieldMapping.CreditorAccountNumber, True)
                    SetReadOnly(gFieldMapping.CreditorBankNumber, True)
                End If
                SetReadOnly(gFieldMapping.CreditorZip, True)
                SetReadOnly(gFieldMapping.CreditorCity, True)
                SetReadOnly(gFieldMapping.CreditorCountry, True)
                SetReadOnly(gFieldMapping.CreditorIBAN, True)
            End If

            ' Exactly one of company code and addressee is made read-only, depending on whether
            ' the company code is found via the receiver.
            If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver = False Then
                SetReadOnly(gFieldMapping.CompanyCode, True)
            Else
                SetReadOnly(gFieldMapping.Addressee, True)
            End If
        End If

        ' Both dactylogram fields are read-only in every configuration.
        SetReadOnly(gFieldMapping.Dactylogram, True)
        SetReadOnly(gFieldMapping.DactylogramSafeguard, True)

        'CreditorTaxId nicht editierbar machen
        If Globals.SPAP.Config.gl_OnlyVatIdCheck Then SetReadOnly(gFieldMapping.CreditorTaxId, True)
    End Sub

    ''' <summary>
    ''' Cancel and commit run the same cleanup: booster events are reset and the support dialog is
    ''' hidden.
    ''' </summary>
    Friend Sub Verify_OnJobCancel()
        gBooster.ResetEvents()
        gBooster.HideSupportDialog()
    End Sub

    ''' <summary>
    ''' Takes no action for any choose reason.
    ''' </summary>
    Friend Sub Verify_OnJobChoosing(ByVal JobChooseReason As Zendelor.AddIn.Verify.EJobChooseReturn)
    End Sub

    Friend Sub Verify_OnJobCommit()
        gBooster.ResetEvents()
        gBooster.HideSupportDialog()
    End Sub

    ''' <summary>
    ''' Each column gets a key, a header text taken from a numbered error pattern with a default
    ''' text, and a width. The CID column is added only in debug mode. All columns are added before
    ''' OnJobListPrepare(dg) runs, and Using disposes the helper afterwards.
    ''' </summary>
    Friend Sub Verify_OnJobListPrepare(ByVal dg As Zendelor.AddIn.LibDGraph2.DGraph)
        Using jListPrep As New CVerify_OnJobListPrepare
            jListPrep.AddColumn("BatchId", Config.GetErrorPattern(82, "BatchId", "").Text, 140)
            jListPrep.AddColumn("DocId", Config.GetErrorPattern(83, "DocId", "").Text, 60)
            If gBooster.DebugModus Then
                jListPrep.AddColumn("CID", Config.GetErrorPattern(84, "CID", "").Text, 60)
            End If
            jListPrep.AddColumn("VerifyDate", Config.GetErrorPattern(85, "Datum", "").Text, 140)
            jListPrep.AddColumn("VerifyUser", Config.GetErrorPattern(86, "Benutzer", "").Text, 100)
            jListPrep.AddColumn("VerifyComment", gBooster.GetErrorPattern(87, "Kommentar", "").Text, 150)
            jListPrep.AddColumn("Id", gBooster.GetErrorPattern(88, "JobId", "").Text, 120)
            jListPrep.OnJobListPrepare(dg)
        End Using
    End Sub

    Friend Sub Verify_OnJobLoad()

        ' An InStr result of 0 means the component role does not contain the doc separator value,
        ' so the standard menu is built. Otherwise the doc separator menu is built. Both need
        ' GetComponent to succeed.
        If InStr(CoreApplication.ComponentRole, Globals.SPAP.Config.gl_Env_DocSeparator) = 0 Then
            If CVerifyCorePointer.GetComponent Then
                VerInt_CreateMenuStructur()

                OutputDebugString("SPAPCore::Verify_OnJobLoad - Createing menu structure")
            End If
        Else
            If CVerifyCorePointer.GetComponent Then
                VerInt_CreateMenuStructur_DocSeparator()

            End If
        End If


        ' A non-blank VerifyComment on the batch is shown in a two-button box. When the dialog
        ' returns False, the property is set to an empty string, so later loads skip it because of
        ' the Trim check.
        If Not CoreApplication.CurrentJob Is Nothing Then
            If Not IsNothing(CoreApplication.CurrentJob.SuperDoc.UserProperty("VerifyComment")) Then
                If Not Trim(CoreApplication.CurrentJob.SuperDoc.UserProperty("VerifyComment")) = "" Then
                    If Not ShowBoosterMessageBoxYesNo(CoreApplication.CurrentJob.SuperDoc.UserProperty("VerifyComment"), Config.GetErrorPattern(400, "Ok", ""), Config.GetErrorPattern(401, "Löschen", ""), Config.GetErrorPattern(165, "Stapel Statusmeldung", "")) Then
                        CoreApplication.CurrentJob.SuperDoc.UserProperty("VerifyComment") = ""
                    End If
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Returns True when the component role contains the text "Supervisor".
    ''' </summary>
    Private Function VerInt_IsSupervisor() As Boolean
        If InStr(CoreApplication.ComponentRole, "Supervisor") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' In the standard role, leaving an incomplete document returns rYes only when the SplitOut
    ''' property is configured and the current super document has SplitOut set. In every other
    ''' standard-role case it returns rCancel. The doc separator role always returns rYes.
    ''' </summary>
    Friend Function Verify_OnLeaveIncompleteDoc() As Zendelor.AddIn.Verify.EReturnValue
        Dim doc As Zendelor.AddIn.DCore.Document = Nothing
        Dim _walker As Zendelor.AddIn.DRID.RID = Nothing
        Dim SD As Zendelor.AddIn.DCore.SuperDoc = Nothing

        If InStr(CoreApplication.ComponentRole, Globals.SPAP.Config.gl_Env_DocSeparator) = 0 Then
            If CVerifyCorePointer.GetComponent(doc, SD, _walker) = False Then Exit Function

            If CoreApplication.Config.DocPropertyExists(1, "SplitOut") Then
                ' When doc is Nothing, control jumps past both Return statements, so the function
                ' ends without an explicit result.
                If doc Is Nothing Then GoTo No_Check
                If CBool(SD.UserProperty("SplitOut")) Then
                    Return Zendelor.AddIn.Verify.EReturnValue.rYes
                End If
            End If
            Return Zendelor.AddIn.Verify.EReturnValue.rCancel

        Else
            ' DocSeparator
            Return Zendelor.AddIn.Verify.EReturnValue.rYes
        End If
No_Check:

    End Function

    ''' <summary>
    ''' In the standard role, leaving is refused with rCancel when GetComponent fails or the last
    ''' job result is a registered batch.
    ''' </summary>
    Friend Function Verify_OnLeaveIncompleteJob() As Zendelor.AddIn.Verify.EReturnValue

        Dim doc As Zendelor.AddIn.DCore.Document = Nothing
        Dim _walker As Zendelor.AddIn.DRID.RID = Nothing
        Dim SD As Zendelor.AddIn.DCore.SuperDoc = Nothing

        If InStr(CoreApplication.ComponentRole, Globals.SPAP.Config.gl_Env_DocSeparator) = 0 Then


            If CVerifyCorePointer.GetComponent(doc, SD, _walker) = False Then Return Zendelor.AddIn.Verify.EReturnValue.rCancel

            If CVerifyCorePointer.VerifyCore.LastJobResult = Zendelor.AddIn.DCore.EJobResult.jrBatchRegistered Then Return Zendelor.AddIn.Verify.EReturnValue.rCancel
            If Not CoreApplication.CurrentJob.SuperDoc Is Nothing Then
                ' SD is replaced with the current job's super document, and its grandchildren are
                ' checked two levels deep.
                SD = CoreApplication.CurrentJob.SuperDoc
                If CoreApplication.Config.DocPropertyExists(1, "SplitOut") Then
                    For Each sub_SD As Zendelor.AddIn.DCore.SuperDoc In SD.Children
                        For Each doc_SD As Zendelor.AddIn.DCore.SuperDoc In sub_SD.Children
                            ' Any grandchild that is below tsDone, not in the stapling error state
                            ' and not split out blocks leaving. For example, one done document
                            ' plus one open, unsplit document gives rCancel. Because And does not
                            ' short-circuit, all three tests run for every document. Without the
                            ' SplitOut property the loop is skipped and rYes is returned.
                            If doc_SD.State < Zendelor.AddIn.DCore.ESuperDocState.tsDone And Not doc_SD.ErrorState = Zendelor.AddIn.DCore.EErrorState.esStapling And Not CBool(doc_SD.UserProperty("SplitOut")) Then
                                Return Zendelor.AddIn.Verify.EReturnValue.rCancel
                            End If
                        Next
                    Next
                End If
            End If
            Return Zendelor.AddIn.Verify.EReturnValue.rYes
        Else
            ' DocSeparator
            Return Zendelor.AddIn.Verify.EReturnValue.rYes
        End If


    End Function

    ''' <summary>
    ''' Leaving a super document is refused for every super document.
    ''' </summary>
    Friend Function Verify_OnLeaveSuperDoc(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc) As Zendelor.AddIn.Verify.EReturnValue
        Return Zendelor.AddIn.Verify.EReturnValue.rCancel
    End Function

    Friend Sub Verify_OnMouseClickEx(ByVal x As Integer, ByVal y As Integer, ByVal flags As Zendelor.AddIn.Verify.EKeyShift)

        Dim doc As Zendelor.AddIn.DCore.Document = Nothing
        Dim _walker As Zendelor.AddIn.DRID.RID = Nothing
        Dim SD As Zendelor.AddIn.DCore.SuperDoc = Nothing

        If CVerifyCorePointer.GetComponent(doc, SD, _walker) = False Then Exit Sub

        ' Sends the click coordinates as a message before delegating the click to
        ' VerInt_myOnMouseClickEx.
        CVerifyCorePointer.VerifyCore.SendStringMessage(" x=" & x & " y=" & y, 0, Zendelor.AddIn.Verify.EMessageType.mtError)
        Try
            VerInt_myOnMouseClickEx(doc, SD, _walker, x, y, flags)
        Catch ex As Exception
            ' Any exception from the handler is reported as a message with the error number in hex
            ' and its description, instead of propagating to the caller.
            CVerifyCorePointer.VerifyCore.SendStringMessage("OnMouseClick: Error #" & Hex(Err.Number) & " - " & Err.Description, 0, Zendelor.AddIn.Verify.EMessageType.mtError)
        End Try
    End Sub


End Class
End Namespace
