' Handles the training side of verification: reloading trained fields, reporting which fields are
' trained, filling the current field from a click or a dragged rectangle on the image, training or
' deleting training for the current field, and showing yes/no dialogs. The click and rectangle
' handlers follow the same path. They run guard checks, obtain the active control, peek recognized
' text at the position, then merge it into or replace the current field's value and box. After
' that they reformat, update row sheet references, revalidate and refresh the image, and they
' release the active control in a Finally block. Both training entry points pass through
' VerInt_CheckIfTrainingIdIsFoundAndContinue, which reads the shared flag bTrainingIdFound and
' asks the user before going on. Reference and dactylogram fields are sent to the dactylogram add
' and delete routines instead of normal field training.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.Verify
Imports System.ComponentModel
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports System.Windows.Forms

Namespace SPAP

    Partial Class VerifyHandler

        ''' <summary>
        ''' The three reload handlers differ only in the ETrainingReloadMode value they pass to
        ''' VerInt_ReloadTrainedFields, which does all the work.
        ''' </summary>
        Private Sub VerInt_OnReloadTrainedFieldsToday()
            VerInt_ReloadTrainedFields(DContext.Context.ETrainingReloadMode.TrainingReloadMode_CompleteDay)
        End Sub

        Private Sub VerInt_OnReloadTrainedFieldsSinceBatchCreation()
            VerInt_ReloadTrainedFields(DContext.Context.ETrainingReloadMode.TrainingReloadMode_SinceLastStatistic)
        End Sub

        Private Sub VerInt_OnReloadTrainedFieldsSinceLastVerify()
            VerInt_ReloadTrainedFields(DContext.Context.ETrainingReloadMode.TrainingReloadMode_SinceLastVerify)
        End Sub

        ''' <summary>
        ''' Builds a multi-line text naming each trained field for the current training id. It
        ''' returns an empty string when the verify components cannot be obtained. When no valid
        ''' training id exists it returns lTrainingId's text, or an empty string if lTrainingId is
        ''' Nothing. Otherwise it wraps the collected lines in error pattern 153 when nothing is
        ''' trained, or in pattern 154 with the id and the lines.
        ''' </summary>
        Private Function VerInt_GetTrainedInformation(lTrainingId As CLanguageTransformer) As String
            Dim sResult As String = ""
            Dim currentDocument As Document = Nothing
            Dim rid As RID = Nothing
            Dim superDoc As SuperDoc = Nothing
            ' GetComponent fills the three locals; only rid is read afterwards, as the source of
            ' the regions to inspect.
            If CVerifyCorePointer.GetComponent(currentDocument, superDoc, rid) Then
                Dim sMsg As String = ""
                Dim sIDInfo = gBooster.GetTrainingIdIfValid()
                ' An empty id means there is nothing to look up, so the caller's fallback text is
                ' returned without walking any regions.
                If sIDInfo = "" Then
                    If IsNothing(lTrainingId) Then
                        VerInt_GetTrainedInformation = ""
                    Else
                        VerInt_GetTrainedInformation = lTrainingId.Text
                    End If
                    Exit Function
                End If

                ' Field regions add at most one line each. Table regions add lines only from their
                ' first row, each suffixed with the table name. For example, a trained column
                ' "Qty=[0-9]+" in table "Pos" gives "Qty=[0-9]+ in Pos".
                For Each region As Region In rid.Regions
                    Dim sRegionMsg As String = ""
                    If region.RegionType = ERegionType.Field Then
                        sRegionMsg = VerInt_GetTrainedInformation_SUB(region.ToField())
                    ElseIf region.RegionType = ERegionType.Table Then
                        Dim table = region.ToTable()
                        If table.Rows IsNot Nothing Then
                            For Each row As DRID.Row In table.Rows
                                For Each rowregion As DRID.Region In row.Regions
                                    Dim sTrainedInfo = VerInt_GetTrainedInformation_SUB(rowregion.ToField())
                                    If sTrainedInfo <> "" Then
                                        If sRegionMsg <> "" Then
                                            sRegionMsg = sRegionMsg & vbNewLine & sTrainedInfo & " in " & region.Name
                                        Else
                                            sRegionMsg = sTrainedInfo & " in " & region.Name
                                        End If
                                    End If
                                Next
                                Exit For 'Only need to check each row once. When the region names are different, we already know that it's a table
                            Next
                        End If
                    End If

                    ' Region blocks are joined with vbNewLine, and untrained regions (empty
                    ' strings) are skipped so no blank lines appear.
                    If sRegionMsg <> "" Then
                        If sMsg <> "" Then
                            sMsg = sMsg & vbNewLine & sRegionMsg
                        Else
                            sMsg = sRegionMsg
                        End If
                    End If
                Next

                If sMsg = "" Then
                    VerInt_GetTrainedInformation = gBooster.GetErrorPattern(153, "Kein Training für |1~S", sIDInfo).Text
                Else
                    VerInt_GetTrainedInformation = gBooster.GetErrorPattern(154, "Training für |1~S", sIDInfo & vbNewLine & sMsg).Text
                End If
            Else
                VerInt_GetTrainedInformation = sResult
            End If
        End Function

        ''' <summary>
        ''' Formats one field's training state from the string that gTraining.IsFieldTrained
        ''' returns. An empty string means the field is not trained and yields "". The value "[]"
        ''' yields "Name []". Any other value yields "Name=value".
        ''' </summary>
        Private Function VerInt_GetTrainedInformation_SUB(Region As Field) As String
            Dim sResult = ""

            Dim plugin As String
            ' An exception while querying turns into an empty result, so one failing field only
            ' drops out of the summary instead of aborting it.
            Try
                plugin = gTraining.IsFieldTrained(Region, False, Nothing)
            Catch ex As Exception
                VerInt_GetTrainedInformation_SUB = ""
                Exit Function
            End Try

            If plugin <> "" Then
                If plugin <> "[]" Then
                    VerInt_GetTrainedInformation_SUB = Region.Name & "=" & plugin
                Else
                    VerInt_GetTrainedInformation_SUB = Region.Name & " []"
                End If
            Else
                VerInt_GetTrainedInformation_SUB = sResult
            End If

        End Function


        Private Function VerInt_IsAtLeastVerifyVersion(major As Integer, minor As Integer, mini As Integer, build As Integer) As Boolean
            VerInt_IsAtLeastVerifyVersion = False
            If IsNothing(CVerifyCorePointer.VerifyCore) Then Exit Function
            Dim verParts = Split(CVerifyCorePointer.VerifyCore.Version, ".")

            If CLng(verParts(0)) > major Then
                VerInt_IsAtLeastVerifyVersion = True
            ElseIf CLng(verParts(0)) = major Then
                If CLng(verParts(1)) > minor Then
                    VerInt_IsAtLeastVerifyVersion = True
                ElseIf CLng(verParts(1)) = minor Then
                    If CLng(verParts(2)) > mini Then
                        VerInt_IsAtLeastVerifyVersion = True
                    ElseIf CLng(verParts(2)) = mini Then
                        If CLng(verParts(3)) >= build Then
                            VerInt_IsAtLeastVerifyVersion = True
                        End If
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' The three-argument PeekField overload is only called after the host reports that
        ''' feature, so hosts without it never reach this call.
        ''' </summary>
        Private Function VerInt_PeekFieldWithWriteResultParam(x As Integer, y As Integer, WriteResult As Boolean) As IRecoItem
            Return gContextEngine.ForVerifyOnly.PeekField(x, y, WriteResult)
        End Function

        ''' <summary>
        ''' Used for hosts that do not report the three-argument feature; it calls the two-argument
        ''' overload.
        ''' </summary>
        Private Function VerInt_PeekFieldWithoutWriteResultParam(x As Integer, y As Integer) As IRecoItem
            Return gContextEngine.ForVerifyOnly.PeekField(x, y)
        End Function

        ''' <summary>
        ''' Fills the current field with the recognized item under the click at (x, y). With Shift
        ''' held and a non-empty value, the item is appended and the box is widened; otherwise text
        ''' and box are replaced. Exceptions are rethrown, and the Finally block calls
        ''' ReleaseActiveControl on every exit, including the early guard exits.
        ''' </summary>
        Private Sub VerInt_myOnMouseClickEx(document As Document, superDoc As SuperDoc, Result As RID, x As Integer, y As Integer, flags As Zendelor.AddIn.Verify.EKeyShift)

            Try
                ' Each guard exits without changing anything: no document or result, no current
                ' region or edit view, an active control that cannot be obtained or has no region,
                ' or a read-only field.
                If document Is Nothing Then Exit Sub
                If Result Is Nothing Then Exit Sub

                If CVerifyCorePointer.VerifyCore.CurrentRegion Is Nothing Then Exit Sub
                If CVerifyCorePointer.EditView Is Nothing Then Exit Sub
                If CVerifyCorePointer.GetActiveControl() = False Then Exit Sub
                If IsNothing(CVerifyCorePointer.ActiveControl.Region) Then Exit Sub
                If CVerifyCorePointer.ActiveControl.Region.RegionType = ERegionType.Field AndAlso CVerifyCorePointer.ActiveControl.ReadOnly Then Exit Sub

                Dim CurrentSuperdoc As SuperDoc = CVerifyCorePointer.VerifyCore.CurrentPage.Sheet.SuperDoc
                Dim NewSuperdoc As SuperDoc = document.SuperDoc

                ' The click is only accepted when the clicked document's SuperDoc id equals the
                ' parent of the current page's SuperDoc, so clicks on other documents do not
                ' change the field.
                If CurrentSuperdoc.Parent.Id <> NewSuperdoc.Id Then Exit Sub

                ' The current page's SuperDoc index becomes the sheet reference recorded on the
                ' field below.
                Dim nSheetIndex = CurrentSuperdoc.Index
                Dim SheetResult = Result.Sheets.Item(nSheetIndex).Front
                Dim BFTRegion = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()

                ' The region template found by field name decides the separator when appending,
                ' and its type is passed to ReFormatRegion.
                Dim rt = CoreApplication.Config.CID.RegionTemplates.Item(BFTRegion.Name)

                Dim item As IRecoItem = Nothing

                'included to maintain compability with previous Addins dll's
                If App.Config.IsFeatureSupported("Context::ForVerifyOnly::IRecoItem PeekFieldText(int,int,bool)") Then
                    item = VerInt_PeekFieldWithWriteResultParam(x, y, False)
                Else
                    item = VerInt_PeekFieldWithoutWriteResultParam(x, y)
                End If
                ' If nothing is recognized under the click, the field keeps its value.
                If item Is Nothing Then Exit Sub

                ' Append mode: a Field-type template adds a space between parts, while other types
                ' join the parts directly. For example, "Main" plus a click on "Street" gives
                ' "Main Street" for a Field template and "MainStreet" otherwise.
                If Len(BFTRegion.Value.Text) > 0 And CBool(flags And Zendelor.AddIn.Verify.EKeyShift.KeyShift_SHIFT) = True Then
                    If rt.RegionType = DCID.ERegionType.Field Then
                        BFTRegion.Value.Text = BFTRegion.Value.Text & " " & item.Value
                    Else
                        BFTRegion.Value.Text = BFTRegion.Value.Text & item.Value
                    End If
                    ' The new box is the union of both boxes. For example, an existing box
                    ' (100,50,180,70) and an item at (190,52,230,68) give (100,50,230,70). An
                    ' empty existing box simply takes the item's box.
                    If BFTRegion.BoundingBox.IsEmpty Then
                        BFTRegion.Value.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom)
                    Else
                        BFTRegion.Value.BoundingBox.SetCoordinates(System.Math.Min(BFTRegion.Value.BoundingBox.Left, item.Left), System.Math.Min(BFTRegion.Value.BoundingBox.Top, item.Top), System.Math.Max(BFTRegion.Value.BoundingBox.Right, item.Right), System.Math.Max(BFTRegion.Value.BoundingBox.Bottom, item.Bottom))
                    End If
                    BFTRegion.SetSheetRef(nSheetIndex, Zendelor.AddIn.DRID.ESheetSide.Sheet_Front)
                Else
                    BFTRegion.Value.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom)
                    BFTRegion.Value.Text = item.Value
                    BFTRegion.SetSheetRef(nSheetIndex, Zendelor.AddIn.DRID.ESheetSide.Sheet_Front)
                End If

                ' The text is reformatted before revalidation, so validation runs on the formatted
                ' value, and the image is refreshed last so it shows the final state.
                ReFormatRegion(BFTRegion, rt.RegionType)
                UpdateRowSheetReferences(BFTRegion)
                CoreApplication.Validator.RevalidateRegion(BFTRegion.ToRegion())
                CVerifyCorePointer.ImageView.Update()

            Catch ex As Exception
                Throw
            Finally
                ' Errors from the release are swallowed so they cannot replace an exception that
                ' is already being rethrown.
                Try
                    CVerifyCorePointer.ReleaseActiveControl()
                Catch ex As Exception
                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Same flow as the click handler, but the text comes from the dragged rectangle through
        ''' gContextEngine.PeekArea. The result is set to True before the guards, so every path that
        ''' does not throw returns True, including the early exits.
        ''' </summary>
        Private Function VerInt_myOnSelectImageRectEx(Document As Document, superDoc As SuperDoc, Result As RID, X1 As Integer, X2 As Integer, Y1 As Integer, Y2 As Integer, flags As Zendelor.AddIn.Verify.EKeyShift) As Boolean
            Dim pic As Field

            Try
                pic = Nothing
                VerInt_myOnSelectImageRectEx = True

                If Document Is Nothing Then Exit Function
                If Result Is Nothing Then Exit Function

                If CVerifyCorePointer.VerifyCore.CurrentRegion Is Nothing Then Exit Function
                If CVerifyCorePointer.EditView Is Nothing Then Exit Function
                If CVerifyCorePointer.GetActiveControl() = False Then Exit Function
                If IsNothing(CVerifyCorePointer.ActiveControl.Region) Then Exit Function
                If CVerifyCorePointer.ActiveControl.Region.RegionType = ERegionType.Field AndAlso CVerifyCorePointer.ActiveControl.ReadOnly Then Exit Function

                superDoc = CVerifyCorePointer.VerifyCore.CurrentPage.Sheet.SuperDoc
                Dim NewSuperdoc As SuperDoc = Document.SuperDoc

                If superDoc.Parent.Id <> NewSuperdoc.Id Then Exit Function

                Dim nSheetIndex = superDoc.Index

                Dim SheetResult = Result.Sheets.Item(nSheetIndex).Front

                Dim BFTRegion = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
                Dim rt = CoreApplication.Config.CID.RegionTemplates.Item(BFTRegion.Name)

                ' R starts as a copy of the field's bounding box and then takes the dragged
                ' coordinates. Any error here or in PeekArea leaves pic as Nothing, and the
                ' handler then exits without changing the field.
                Dim R As Zendelor.AddIn.DRID.Rect = Nothing
                Try
                    R = BFTRegion.BoundingBox.Copy()
                    R.Top = Y1
                    R.Bottom = Y2
                    R.Left = X1
                    R.Right = X2

                    pic = gContextEngine.PeekArea(Document.SuperDoc, nSheetIndex, R, 1, rt.RegionType, 2)
                Catch ex As Exception
                End Try

                If pic Is Nothing Then Exit Function

                ' For the PosArticleText field, or when Shift is held without Ctrl, pic's bounding
                ' box is forced to exactly the dragged rectangle.
                If BFTRegion.Name = gFieldMapping.PosArticleText Or _
                    (CBool(flags And Zendelor.AddIn.Verify.EKeyShift.KeyShift_SHIFT) = True And _
                     CBool(flags And Zendelor.AddIn.Verify.EKeyShift.KeyShift_CONTROL) = False) Then
                    pic.BoundingBox.Top = Y1
                    pic.BoundingBox.Bottom = Y2
                    pic.BoundingBox.Left = X1
                    pic.BoundingBox.Right = X2
                End If

                ' Append mode works as in the click handler: a space separator for Field
                ' templates, direct joining otherwise, and a union of the boxes.
                If Len(BFTRegion.Value.Text) > 0 And CBool(flags And Zendelor.AddIn.Verify.EKeyShift.KeyShift_SHIFT) = True Then
                    Dim strAdd = " "
                    If rt.RegionType = DCID.ERegionType.Field Then
                        BFTRegion.Value.Text = BFTRegion.Value.Text & strAdd & pic.Value.Text
                    Else
                        BFTRegion.Value.Text = BFTRegion.Value.Text & pic.Value.Text
                    End If
                    If BFTRegion.BoundingBox.IsEmpty Then
                        BFTRegion.Value.BoundingBox.SetCoordinates(pic.Value.BoundingBox.Left, pic.Value.BoundingBox.Top, pic.Value.BoundingBox.Right, pic.Value.BoundingBox.Bottom)
                    Else
                        BFTRegion.Value.BoundingBox.SetCoordinates(System.Math.Min(BFTRegion.Value.BoundingBox.Left, pic.Value.BoundingBox.Left), System.Math.Min(BFTRegion.Value.BoundingBox.Top, pic.Value.BoundingBox.Top), System.Math.Max(BFTRegion.Value.BoundingBox.Right, pic.Value.BoundingBox.Right), System.Math.Max(BFTRegion.Value.BoundingBox.Bottom, pic.Value.BoundingBox.Bottom))
                    End If
                    BFTRegion.SetSheetRef(nSheetIndex, Zendelor.AddIn.DRID.ESheetSide.Sheet_Front)
                Else
                    ' Replace mode takes the whole peeked value through Assign, not just its text
                    ' and box.
                    BFTRegion.Value.Assign(pic.Value)
                    BFTRegion.SetSheetRef(nSheetIndex, Zendelor.AddIn.DRID.ESheetSide.Sheet_Front)
                End If

                ReFormatRegion(BFTRegion, rt.RegionType)
                UpdateRowSheetReferences(BFTRegion)
                CoreApplication.Validator.RevalidateRegion(BFTRegion.ToRegion())
                CVerifyCorePointer.ImageView.Update()

            Catch ex As Exception
                Throw
            Finally
                Try
                    CVerifyCorePointer.ReleaseActiveControl()
                Catch ex As Exception
                End Try
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Returns False for a missing document. It returns True when bTrainingIdFound is set.
        ''' Otherwise it asks with pattern 180 and continues only on Yes; ShowMessageBoxYesNo maps
        ''' any other answer to No.
        ''' </summary>
        Private Function VerInt_CheckIfTrainingIdIsFoundAndContinue(Document As Document) As Boolean
            If Document Is Nothing Then Return False

            VerInt_CheckIfTrainingIdIsFoundAndContinue = True
            If bTrainingIdFound = False Then
                Dim res As MsgBoxResult = ShowMessageBoxYesNo(gBooster.GetErrorPattern(180, "Kreditor wurde nicht automatisch bestimmt, wollen Sie wirklich fortfahren?", ""))
                If res <> MsgBoxResult.Yes Then
                    VerInt_CheckIfTrainingIdIsFoundAndContinue = False
                End If
            End If
        End Function

        ''' <summary>
        ''' Picks the field to check: the active control's region when it is a Field, or the current
        ''' region when the active control is a Table and the current region is a Field (a cell).
        ''' Any other combination returns False without a message. After that, an empty value, a
        ''' reference or dactylogram field, or an empty box each shows an error and returns False,
        ''' and the training-id prompt can still refuse.
        ''' </summary>
        Private Function VerInt_TrainCheckConditions() As Boolean
            Dim BFTField As Field
            ' OK, we want to train a spot
            If CVerifyCorePointer.ActiveControl.Region.RegionType = ERegionType.Field Then
                BFTField = CVerifyCorePointer.ActiveControl.Region.ToField()
            ElseIf CVerifyCorePointer.ActiveControl.Region.RegionType = ERegionType.Table Then
                If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.Field Then
                    BFTField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField
                Else
                    Return False
                End If
            Else
                Return False
            End If

            If BFTField.Value.Text = "" Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(248, "1~R| ist leer! Training ist nicht möglich", gBooster.RegionNames(BFTField.Name, BFTField.Name)))
                Return False
            End If

            If BFTField.Name = gTraining.referenceField Or BFTField.Name = gFieldMapping.Dactylogram Or BFTField.Name = gFieldMapping.DactylogramSafeguard Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(189, "1~R| kann nicht trainiert werden", gBooster.RegionNames(BFTField.Name, BFTField.Name)))
                Return False
            End If

            If BFTField.BoundingBox.IsEmpty Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(188, "Region ohne Boundigbox kann nicht trainiert werden", ""))
                Return False
            End If

            If VerInt_CheckIfTrainingIdIsFoundAndContinue(CVerifyCorePointer.VerifyCore.CurrentDocument) = False Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Trains the current region and returns True only when training produced a non-empty
        ''' result. NoFormatCheck, or the article text and search fields, make TrainField run
        ''' without its format check. ShowOnlyErrors hides the success messages only; failure
        ''' messages always appear.
        ''' </summary>
        Private Function VerInt_TrainField(Optional NoFormatCheck As Boolean = False, Optional ShowOnlyErrors As Boolean = False) As Boolean
            VerInt_TrainField = False
            Dim sPlugin As String = ""

            Dim document As Document = CVerifyCorePointer.VerifyCore.CurrentDocument
            If document Is Nothing Then Exit Function

            Dim Region As Region = CVerifyCorePointer.VerifyCore.CurrentRegion
            If Region Is Nothing Then Exit Function

            ' The reference field adds a dactylogram only when that feature is enabled; in either
            ' case the function returns False, because training never runs for it.
            If Region.Name = gTraining.referenceField Then
                If Not Globals.SPAP.Config.EnabledFields.Dactylogram.isEnabled Then
                    ShowMessageBoxError(Utils.Config.GetErrorPattern(189, "1~S| kann nicht trainiert werden", GetRegionHeader(gTraining.referenceField)))
                Else
                    VerInt_Dactylogram_Add()
                End If
                Exit Function
            ElseIf Region.Name = gFieldMapping.Dactylogram Or Region.Name = gFieldMapping.DactylogramSafeguard Then
                VerInt_Dactylogram_Add()
                Exit Function
            End If

            'check if the BFT is correct
            If Region.BoundingBox.IsEmpty Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(188, "Region ohne Boundigbox kann nicht trainiert werden", ""))
                Exit Function
            End If

            ' The empty-text check applies only to Field regions; other region types go on to
            ' training even with no text.
            If Region.RegionType = ERegionType.Field Then
                Dim field = Region.ToField
                If field.Value.Text = "" Then
                    ShowMessageBoxError(Utils.Config.GetErrorPattern(248, "1~S| ist leer! Training ist nicht möglich", GetRegionHeader(Region.Name)))
                    Return False
                End If
            End If

            Dim currentSuperDoc = CVerifyCorePointer.VerifyCore.CurrentDocument.SuperDoc

            Dim Result = CVerifyCorePointer.VerifyCore.CurrentDocument.Result

            ' Without a training id in the result nothing can be trained, so the failure message
            ' appears before any confirmation prompt.
            If gTraining.GetTrainingId(Result) = "" Then
                ShowMessageBoxInformation(Utils.Config.GetErrorPattern(185, "Feld |1~R| konnte nicht trainiert werden", gBooster.RegionNames(Region.Name, Region.Name)), Nothing)
                Exit Function
            End If

            If VerInt_CheckIfTrainingIdIsFoundAndContinue(document) = False Then
                Exit Function
            End If

            Try
                ' The child SuperDoc at the field's sheet index is handed to TrainField together
                ' with the configured table reference field.
                Dim sd = currentSuperDoc.Children(Region.ToField.SheetIndex)
                If NoFormatCheck Or Region.Name = gFieldMapping.PosArticleText Or Region.Name = gFieldMapping.Search1 Or Region.Name = gFieldMapping.Search2 Then
                    sPlugin = gTraining.TrainField(Region.ToField(), False, Globals.SPAP.Config.gl_Training_TableReferenceField, sd)
                Else
                    sPlugin = gTraining.TrainField(Region.ToField(), True, Globals.SPAP.Config.gl_Training_TableReferenceField, sd)
                End If
            Catch ex As Exception
                ShowMessageBoxError(Utils.Config.GetErrorPattern(182, "Fehler beim Training von Feld |1~R|: |2~S", gBooster.RegionNames(Region.Name, Region.Name) & "|" & ex.Message))
                Exit Function
            End Try

            ' An empty result means training failed. "[]", or the quantity, single price or net
            ' amount position fields, get the short success message; any other result is shown
            ' inside the message as the trained expression.
            If sPlugin <> "" Then
                If sPlugin <> "[]" And Region.Name <> gFieldMapping.PosQuantity And Region.Name <> gFieldMapping.PosSinglePrice And Region.Name <> gFieldMapping.PosTotalNetAmount Then
                    Dim msgarg = New String() {gBooster.RegionNames(Region.Name, Region.Name), sPlugin}
                    If Not ShowOnlyErrors Then ShowMessageBoxInformation(Utils.Config.GetErrorPattern(183, "Feld |1~R| wurde trainiert (RegExp: |2~S|)", msgarg), Nothing)
                ElseIf Not ShowOnlyErrors Then
                    ShowMessageBoxInformation(Utils.Config.GetErrorPattern(184, "Feld |1~R| wurde trainiert", gBooster.RegionNames(Region.Name, Region.Name)), Nothing)
                End If
                Return True
            Else
                ShowMessageBoxInformation(Utils.Config.GetErrorPattern(185, "Feld |1~R| konnte nicht trainiert werden", gBooster.RegionNames(Region.Name, Region.Name)), Nothing)
                Return False
            End If
        End Function

        ''' <summary>
        ''' A reference field is handed to VerInt_Dactylogram_Delete only when a dactylogram mapping
        ''' name is set; otherwise it is treated like any other field. Training is deleted only when
        ''' IsFieldTrained returns a non-empty string. The image refreshes after both the delete and
        ''' the not-trained error.
        ''' </summary>
        Private Sub VerInt_DeleteFieldTraining()
            If CVerifyCorePointer.VerifyCore.CurrentDocument Is Nothing Then Exit Sub

            Dim sPlugin = ""

            Dim Region As Region = CVerifyCorePointer.VerifyCore.CurrentRegion
            If Region Is Nothing Then Exit Sub

            If Region.Name = gTraining.referenceField AndAlso gFieldMapping.Dactylogram <> "" Then
                VerInt_Dactylogram_Delete(False)
                Exit Sub
            End If

            Try
                sPlugin = gTraining.IsFieldTrained(Region.ToField, False, Nothing)
            Catch ex As Exception
                ShowMessageBoxError(Utils.Config.GetErrorPattern(191, "Fehler beim Löschen des Trainings von Feld |1~R|: |2~S", gBooster.RegionNames(Region.Name, Region.Name) & "|" & ex.Message))
                Exit Sub
            End Try
            If sPlugin = "" Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(192, "Fehler: Feld |1~R| ist nicht trainiert", gBooster.RegionNames(Region.Name, Region.Name)))
            Else
                gTraining.DeleteFieldTraining(Region.ToField, Nothing)
                ShowMessageBoxInformation(Utils.Config.GetErrorPattern(193, "Training für Feld |1~R| wurde stoniert", gBooster.RegionNames(Region.Name, Region.Name)), Nothing)
            End If
            CVerifyCorePointer.ImageView.Update()
        End Sub

        ''' <summary>
        ''' Passes the current region, as a field, to DeleteFieldTrainings and shows the
        ''' confirmation without checking whether anything was deleted.
        ''' </summary>
        Private Sub VerInt_DeleteAllFieldTraining()
            If CVerifyCorePointer.VerifyCore.CurrentDocument Is Nothing Then Exit Sub

            Dim sPlugin = ""

            If CVerifyCorePointer.VerifyCore.CurrentRegion Is Nothing Then Exit Sub
            Dim Region As Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
            If Region Is Nothing Then Exit Sub

            gTraining.DeleteFieldTrainings(Region)
            ShowMessageBoxInformation(Utils.Config.GetErrorPattern(194, "Alle Trainings wurden stoniert", ""), Nothing)
            CVerifyCorePointer.ImageView.Update()
        End Sub

        Private Function GetRegionHeader(RegionName As String) As String
            Return gBooster.RegionNames(RegionName, RegionName)
        End Function

        ''' <summary>
        ''' Returns True only when the text of the clicked button equals OkButton's text; any other
        ''' outcome is False. When no header is given, the localized default from pattern 187 is
        ''' used.
        ''' </summary>
        Private Function ShowBoosterMessageBoxYesNo(Message As String, OkButton As CLanguageTransformer, CancelButton As CLanguageTransformer, Optional Header As CLanguageTransformer = Nothing) As Boolean
            If Header Is Nothing Then
                Header = Utils.Config.GetErrorPattern(187, "Frage", "")
            End If
            Return (BRAROZO.X4D.SPCore.CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, Message, Header.Text, {OkButton.Text, CancelButton.Text}, BRAROZO.X4D.SPCore.CVerifyGUI.EVerifyMessageBoxOptions.None) = OkButton.Text)
        End Function

        ''' <summary>
        ''' Offers localized yes and no buttons. It returns Yes only when the returned text equals
        ''' the localized yes text (pattern 404), so any other return, such as closing the dialog,
        ''' gives No.
        ''' </summary>
        Private Function ShowMessageBoxYesNo(Message As CLanguageTransformer, Optional Header As CLanguageTransformer = Nothing) As MsgBoxResult
            Dim sRes As String = ""
            If Header Is Nothing Then
                Header = Utils.Config.GetErrorPattern(187, "Frage", "")
            End If

            sRes = (BRAROZO.X4D.SPCore.CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, Message.Text, Header.Text, {Utils.Config.GetErrorPattern(404, "Ja", "").Text, Utils.Config.GetErrorPattern(405, "Nein", "").Text}, BRAROZO.X4D.SPCore.CVerifyGUI.EVerifyMessageBoxOptions.None))
            ' The image is refreshed after the dialog closes, and any error from that refresh is
            ' ignored so the answer is still returned.
            Try
                CVerifyCorePointer.ImageView.Update()
            Catch ex As Exception
            End Try

            If sRes = Utils.Config.GetErrorPattern(404, "Ja", "").Text Then
                Return MsgBoxResult.Yes
            End If

            Return MsgBoxResult.No
        End Function

    End Class
End Namespace
