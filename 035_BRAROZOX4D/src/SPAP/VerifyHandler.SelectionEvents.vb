' Handles selection, start-up and table-row events from the verification interface for the partial
' class VerifyHandler. Most handlers first fetch the current Document, SuperDoc and RID through
' CVerifyCorePointer.GetComponent and skip their work when that fails. Choosing a row in a
' selection list copies values from gCatDB, using the table and column names in gDatabaseMapping,
' into creditor, tax, header order or position fields. It then asks CoreApplication.Validator to
' revalidate the affected regions. Marking an image rectangle logs its coordinates and passes them
' to VerInt_myOnSelectImageRectEx. Adding a table row resets fields that the configuration does
' not enable.
Imports BRAROZO.X4D.SPCore
Imports BRAROZO.X4D.SPAP

Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DPServer
Imports Zendelor.AddIn.DRID

Namespace SPAP

    Partial Class VerifyHandler

        ' Overwritten
        Friend Sub Verify_OnPrepareDocEnter(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal rebuild As Boolean)
        End Sub

        ' Overwritten
        Friend Function Verify_OnSelectImageRectEx(ByVal X1 As Integer, ByVal X2 As Integer, ByVal Y1 As Integer, ByVal Y2 As Integer, ByVal flags As Zendelor.AddIn.Verify.EKeyShift) As Boolean
            ' bReturn starts as False, so the function returns False when GetComponent fails or
            ' neither flag below is set; only the delegate call can change that.
            Dim bReturn As Boolean

            Dim doc As Zendelor.AddIn.DCore.Document = Nothing
            Dim rid As Zendelor.AddIn.DRID.RID = Nothing
            Dim supdoc As Zendelor.AddIn.DCore.SuperDoc = Nothing

            ' Get all components which could be needed:
            If CVerifyCorePointer.GetComponent(doc, supdoc, rid) Then
                ' Each bit is masked with And and compared on its own, so either flag is enough
                ' whatever other bits are set; for example, flags carrying only
                ' KEY_SHIFT_DOUBLEBOX passes.
                If (((flags And Zendelor.AddIn.Verify.EKeyShift.KEY_SHIFT_UP) = Zendelor.AddIn.Verify.EKeyShift.KEY_SHIFT_UP) Or (((flags And Zendelor.AddIn.Verify.EKeyShift.KEY_SHIFT_DOUBLEBOX) = Zendelor.AddIn.Verify.EKeyShift.KEY_SHIFT_DOUBLEBOX))) Then
                    ' The coordinates are logged as a warning-level text message in the order x1,
                    ' y1, x2, y2, although the parameters arrive as X1, X2, Y1, Y2.
                    CVerifyCorePointer.VerifyCore.SendStringMessage(" x1=" & X1 & " y1=" & Y1 & " x2=" & X2 & " y2=" & Y2, 0, Zendelor.AddIn.Verify.EMessageType.TEXT_WARNING)
                    Try
                        ' The components fetched above and the four coordinates are passed on
                        ' unchanged, in the same parameter order this function received.
                        bReturn = VerInt_myOnSelectImageRectEx(doc, supdoc, rid, X1, X2, Y1, Y2, flags)
                    Catch ex As Exception
                        ' In Visual Basic the Err object is filled from the caught exception, so
                        ' Err.Number and Err.Description describe the failure raised by the
                        ' delegate.
                        CVerifyCorePointer.VerifyCore.SendStringMessage("OnSelectImageRectEx: Error #" & Hex(Err.Number) & " - " & Err.Description, 0, Zendelor.AddIn.Verify.EMessageType.TEXT_WARNING)
                        ' The jump skips the normal return, so a failed delegate call makes the
                        ' function report True, while a successful one returns whatever the
                        ' delegate produced.
                        GoTo Exit_VerInt_OnSelectImageRectEx
                    End Try
                    Return bReturn
Exit_VerInt_OnSelectImageRectEx:
                    Return True
                End If
            End If
            Return bReturn

        End Function


        ' Overwritten
        Friend Sub Verify_OnSelectRow(ByVal drField As Zendelor.AddIn.DRID.Field, ByVal row As Integer, Optional ByVal OverwriteAll As Boolean = False)
            ' The cast treats every field passed in as a Region; its Name selects the branch below
            ' and also drives the training check at the end of the method.
            Dim drRegion As Zendelor.AddIn.DRID.Region = CType(drField, Zendelor.AddIn.DRID.Region)

            ' Temp vars

            Dim rid As Zendelor.AddIn.DRID.RID = Nothing
            Dim doc As Zendelor.AddIn.DCore.Document = Nothing
            Dim supdoc As Zendelor.AddIn.DCore.SuperDoc = Nothing


            ' If the components cannot be fetched, no value is copied, but the training check
            ' after the Select Case still runs.
            If CVerifyCorePointer.GetComponent(doc, supdoc, rid) Then
                ' These holders are filled only in the position branch; the later IsNot Nothing
                ' checks treat a holder that stays Nothing as a column this row does not have.
                Dim ptrNewLiefId As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosOrderNumber As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosOrderItem As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosQuantity As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosQuantityUnit As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosSinglePrice As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosPricingUnit As Zendelor.AddIn.DRID.Field = Nothing
                Dim newPosTotalNetAmount As Zendelor.AddIn.DRID.Field = Nothing

                ' The region name is compared against the mapped field names in order, and the
                ' first matching Case is the only one executed.
                Select Case drRegion.Name
                    Case gFieldMapping.CreditorId

                        ' liefid is chosen. should liefgrp be selected to match?
                        If (gDatabaseMapping.CreditorData.ColumnCompanyCode <> "" AndAlso gFieldMapping.CompanyCode <> "" AndAlso AccPayGlobals.Globals.SPAP.Config.gl_FilterOnCompanyCode = True) Then
                            ' Get new liefgrp

                            Dim newcoGroup As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, row)

                            ' get current liefgrp:
                            If (gSPCore.Result_GetRegion(rid, gFieldMapping.CompanyCode, ptrNewLiefId)) Then
                                ' different liefgrp?
                                If (ptrNewLiefId.Value.Text <> newcoGroup) Then
                                    ' An empty current company code is overwritten without asking;
                                    ' only a non-empty value that differs from the selected
                                    ' creditor's prompts the user.
                                    If (ptrNewLiefId.Value.Text <> "") Then
                                        ' Any answer other than Yes leaves the method at once, so
                                        ' neither the company code nor the creditor id is written,
                                        ' and the training check at the end is skipped.
                                        If (ShowMessageBoxYesNo(Utils.Config.GetErrorPattern(403, "Bei Wahl dieses Lieferanten wird auch der Buchungskreis geändert", ""), Nothing) <> MsgBoxResult.Yes) Then
                                            Exit Sub
                                        End If
                                    End If
                                    ' ptrNewLiefId holds the company code region fetched above,
                                    ' not the creditor id; the creditor's own field is drField.
                                    ptrNewLiefId.Value.Text = newcoGroup
                                End If
                            End If
                        End If

                        ' The creditor id is written only after any company-code change has been
                        ' accepted, so a cancelled prompt leaves both fields as they were.
                        drField.Value.Text = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, row)

                        ' When the configuration rejects leading zeros, the id taken from gCatDB
                        ' passes through String_DeleteLeadingZeros before it is revalidated.
                        If AccPayGlobals.Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros = False Then
                            ' This might be dumb and according to SAP but some just think that you can't have a creditor number starting with 0

                            drField.Value.Text = String_DeleteLeadingZeros(drField.Value.Text)

                        End If

                        ' Only the creditor id region is queued here; a company code changed above
                        ' is not revalidated by this call.
                        CoreApplication.Validator.RevalidateRegion(drField.ToRegion())

                    ' Tax ids follow the simple pattern: copy the value from the selected gCatDB
                    ' row into the field, then revalidate that single region.
                    Case gFieldMapping.CreditorTaxId
                        drField.Value.Text = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnTaxId, row)

                        CoreApplication.Validator.RevalidateRegion(drField.ToRegion())

                    Case gFieldMapping.CreditorSalesTaxId
                        drField.Value.Text = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnSalesTaxId, row)

                        CoreApplication.Validator.RevalidateRegion(drField.ToRegion())

                    ' A selection made in any position column lands here, so the whole row is
                    ' realigned to the same gCatDB record.
                    Case gFieldMapping.PosNumber, gFieldMapping.PosOrderNumber, gFieldMapping.PosOrderItem, gFieldMapping.PosQuantity, gFieldMapping.PosQuantityUnit, gFieldMapping.PosPricingUnit, gFieldMapping.PosSinglePrice, gFieldMapping.PosTotalNetAmount

                        ' Essentially the same: A position was selected. In all cases align columns like PosNo and PosBel1.

                        Dim iRow As Integer = drField.RowIndex
                        ' The table row comes from the field's RowIndex and its parent table,
                        ' whereas the row parameter only indexes the gCatDB result set.
                        Dim ptrTable As Zendelor.AddIn.DRID.Table = drRegion.Parent.ToTable()
                        Dim drRow As Zendelor.AddIn.DRID.Row = ptrTable.Rows(iRow)

                        ' Each lookup fills its holder from the same table row, so every later
                        ' write targets the row the user selected.
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosOrderNumber, newPosOrderNumber)
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosOrderItem, newPosOrderItem)
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosQuantity, newPosQuantity)
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosQuantityUnit, newPosQuantityUnit)
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosSinglePrice, newPosSinglePrice)
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosPricingUnit, newPosPricingUnit)
                        gSPCore.Row_GetRegion(drRow, gFieldMapping.PosTotalNetAmount, newPosTotalNetAmount)

                        ' These two writes store the values with leading zeros removed; the
                        ' matching writes after the OverwriteAll block then replace them with the
                        ' values exactly as gCatDB returns them.
                        gRegionMessages.Region_Set_Always(newPosOrderNumber, String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, row)), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                        gRegionMessages.Region_Set_Always(newPosOrderItem, String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderItem, row)), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)


                        ' Regions that change are collected here and revalidated together in one
                        ' call at the end of the branch.
                        Dim oRevalidate As Zendelor.AddIn.DCore.RevalidateRegionList = DXBooster.ObjectFactory.CreateRevalidateRegionList()

                        If OverwriteAll Then
                            ' If quantity is untouched then don't adjust total netamount (simple check)

                            Dim fJalnevoQuantity As Double = 0
                            Dim fOriginalQuantity As Double = 0
                            ' Check if regions are present in the rid...
                            If newPosQuantity IsNot Nothing Then
                                ' The quantity from gCatDB and the quantity in the field are both
                                ' converted to numbers, so the change test compares values, not
                                ' text.
                                fJalnevoQuantity = gSPCore.GetVariantFromJalnevoFormat(newPosQuantity.Name, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnQuantity, row))
                                fOriginalQuantity = gSPCore.GetVariantFromField(newPosQuantity)
                            End If

                            ' If the row has no quantity region, both values stay 0 and
                            ' quantityChanged is False.
                            Dim quantityChanged As Boolean = (fJalnevoQuantity <> fOriginalQuantity)
                            For Each oRegion As Zendelor.AddIn.DRID.Region In drRow.Regions

                                Dim oField As Zendelor.AddIn.DRID.Field = oRegion.ToField()

                                ' The order number field is not cleared. Its text is emptied and
                                ' the row's bounding box is assigned from the field's box. Every
                                ' other field is cleared, except that the total net amount is kept
                                ' when the quantity is unchanged.
                                If oField.Name <> gFieldMapping.PosOrderNumber Then
                                    ' Or evaluates both sides, but the only effect is that the
                                    ' total net amount survives exactly when quantityChanged is
                                    ' False.
                                    If oField.Name <> gFieldMapping.PosTotalNetAmount Or quantityChanged Then
                                        oField.Clear()
                                    End If
                                Else
                                    oField.Value.Text = ""
                                    drRow.BoundingBox.Assign(oField.BoundingBox)
                                End If

                                ' Every region of the row is queued, whether it was cleared or
                                ' not, so OverwriteAll revalidates the complete row.
                                oRevalidate.Add(oRegion)
                            Next
                        End If


                        ' Set New data to the superDoc:

                        gRegionMessages.Region_Set_Always(newPosOrderNumber, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                        ' Order number and item are written on every position selection, before
                        ' the price rules below decide which other fields to touch.
                        gRegionMessages.Region_Set_Always(newPosOrderItem, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderItem, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)

                        ' Add AutoCorrect Pos Fields to oRevalidate, if necessary

                        If OverwriteAll = False Then
                            ' Without OverwriteAll, only the fields actually written are queued;
                            ' with it, the loop above has already queued the whole row.
                            If (newPosOrderNumber IsNot Nothing) Then
                                oRevalidate.Add(newPosOrderNumber)
                            End If

                            If (newPosOrderItem IsNot Nothing) Then
                                oRevalidate.Add(newPosOrderItem)
                            End If
                        End If

                        ' Price-related fields are refreshed only when a single price is already
                        ' present and the user did not select the single price column itself, or
                        ' when OverwriteAll is set. For example, picking in the quantity column
                        ' with a price of 12.50 already set refreshes unit, price and pricing
                        ' unit.
                        If (newPosSinglePrice IsNot Nothing) Then
                            ' only change quantity and price if a single price is already set
                            ' Else it could mess up the autocorrect
                            If (newPosSinglePrice.Value.Text <> "" AndAlso Not (newPosSinglePrice.Name() = drRegion.Name())) Or OverwriteAll Then
                                ' Quantity unit, single price and pricing unit are always written
                                ' as a group, so they stay consistent with one gCatDB row.
                                gRegionMessages.Region_Set_Always(newPosQuantityUnit, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnQuantityUnit, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                                gRegionMessages.Region_Set_Always(newPosSinglePrice, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnSinglePrice, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                                gRegionMessages.Region_Set_Always(newPosPricingUnit, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnPricingUnit, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)

                                If OverwriteAll = False Then
                                    If (newPosQuantityUnit IsNot Nothing) Then
                                        oRevalidate.Add(newPosQuantityUnit)
                                    End If

                                    If (newPosSinglePrice IsNot Nothing) Then
                                        oRevalidate.Add(newPosSinglePrice)
                                    End If

                                    If (newPosPricingUnit IsNot Nothing) Then
                                        oRevalidate.Add(newPosPricingUnit)
                                    End If
                                End If

                                ' The quantity is filled only when it is empty, so a quantity
                                ' already in the field survives a selection unless OverwriteAll is
                                ' set.
                                If (newPosQuantity IsNot Nothing AndAlso newPosQuantity.Value.Text = "") OrElse OverwriteAll Then
                                    gRegionMessages.Region_Set_Always(newPosQuantity, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnQuantity, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                                    If OverwriteAll = False Then
                                        oRevalidate.Add(newPosQuantity)
                                    End If
                                End If

                                ' An empty ColumnTotalNetAmount mapping means there is no source
                                ' column, so the total net amount is left alone in that case.
                                If gDatabaseMapping.PositionData.ColumnTotalNetAmount <> "" Then
                                    If (newPosTotalNetAmount IsNot Nothing AndAlso newPosTotalNetAmount.Value.Text = "") OrElse OverwriteAll Then
                                        gRegionMessages.Region_Set_Always(newPosTotalNetAmount, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnTotalNetAmount, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                                        If OverwriteAll = False Then
                                            oRevalidate.Add(newPosTotalNetAmount)
                                        End If
                                    End If
                                End If
                            ElseIf (newPosTotalNetAmount IsNot Nothing AndAlso newPosTotalNetAmount.Name = drField.Name AndAlso gDatabaseMapping.PositionData.ColumnTotalNetAmount <> "") Then

                                ' This path runs when the price rule above was not met and the
                                ' user selected the total net amount column itself; the total is
                                ' then written and queued even without OverwriteAll.
                                gRegionMessages.Region_Set_Always(newPosTotalNetAmount, gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnTotalNetAmount, row), Zendelor.AddIn.DRID.EState.STATE_VALID, Zendelor.AddIn.DRID.EError.ERROR_NONE, Nothing)
                                oRevalidate.Add(newPosTotalNetAmount)
                            End If
                        End If

                        ' The validator is called only when at least one region was queued.
                        If oRevalidate.Count > 0 Then
                            CoreApplication.Validator.RevalidateRegions(oRevalidate)
                        End If


                    ' The header order number takes the gCatDB value as is, without the
                    ' leading-zero removal used for the position order number.
                    Case gFieldMapping.OrderNumber
                        ' Set the correct and verbatim ordernumber for verify
                        drField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, row)
                        CoreApplication.Validator.RevalidateRegion(drField.ToRegion())

                End Select

            End If

            ' This check runs whatever happened above, including when GetComponent failed; only
            ' the declined company-code prompt skips it.
            If drRegion.Name = gTraining.referenceField Then
                ' Resetting the flag lets CheckIfNewTrainingExists ask again for the newly
                ' selected reference value.
                Globals.SPAP.CurrentDocState.TrainingExists_Asked = False
                CheckIfNewTrainingExists(Globals.SPAP.Config.gl_TrainingExists_OnNewValidLiefId, True)
            End If

        End Sub

        ' Overwritten
        Friend Sub Verify_OnStart()
            ' A debug trace marks entry, so start-up can be followed even when the version check
            ' below is not reached.
            OutputDebugString("SPAPCore::Verify_OnStart - Enter")

            If CVerifyCorePointer.GetComponent() Then

                ' The running core is compared against a four-part minimum version; an older core
                ' only gets a warning box, and start-up continues.
                If Not CVerifyGUI.IsAtLeastVerifyVersion(CVerifyCorePointer.VerifyCore, 2, 0, 21, 34) Then
                    CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, "Warning: This verify script is intended for usage with Jalnevo 2.2.2 and Verify HF4! Please do not use with older versions, errors will occur!", "Versions not compatible")
                End If


            End If
        End Sub


        ' Format positions to be required or not required, according to xml
        Friend Sub Verify_OnAddTableRow(ByVal RowIndex As Integer)

            ' All four holders stay Nothing unless both lookups in the condition below succeed; if
            ' either fails, the new row is left untouched.
            Dim doc As Zendelor.AddIn.DCore.Document = Nothing
            Dim rid As Zendelor.AddIn.DRID.RID = Nothing
            Dim supdoc As Zendelor.AddIn.DCore.SuperDoc = Nothing
            Dim ptrTable As Zendelor.AddIn.DRID.Table = Nothing

            ' Nothing selected? =^= first row or most abstract way to add a row
            If CVerifyCorePointer.GetComponent(doc, supdoc, rid) AndAlso gSPCore.Result_GetRegion(rid, gFieldMapping.TableOfPositionData, ptrTable) Then

                ' RowIndex is used directly as an index into the position table's Rows, so it must
                ' refer to an existing row.
                For Each oRegion As Zendelor.AddIn.DRID.Region In ptrTable.Rows(RowIndex).Regions
                    ' Fields the configuration does not enable are set to unchecked with no error;
                    ' enabled fields keep whatever state the new row received.
                    If Not Globals.SPAP.Config.EnabledFields.IsEnabled(oRegion.Name) Then
                        oRegion.State = Zendelor.AddIn.DRID.EState.STATE_UNCHECKED
                        oRegion.ErrorState = Zendelor.AddIn.DRID.EError.ERROR_NONE
                    End If
                Next

            End If


        End Sub

        ' Overwritten
        Friend Sub Verify_OnSuperDocSelected(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc)
        End Sub

    End Class

End Namespace
