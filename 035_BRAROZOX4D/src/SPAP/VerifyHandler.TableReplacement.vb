' Three verification handlers that fill the position table and creditor field of a verification
' result from the position-data catalog, using the shared globals gSPCore, gCatDB, gBooster,
' gFieldMapping and gDatabaseMapping. The first gathers the document's order numbers, checks the
' creditor and rewrites the table with one row per matching catalog record. The second collapses
' the table to a single summary row built from the header order number and the value of goods. The
' third sets the creditor id from the first catalog record whose order number matches. The two
' table handlers work only between GetActiveControl and the ReleaseActiveControl in their Finally
' blocks, and they revalidate and re-evaluate the document after editing.
Option Strict Off
Option Explicit On

Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore.Interop
Imports Zendelor.AddIn.DRID.Interop
Imports Zendelor.LibDGraph2.Interop
Imports System.IO
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID
Imports DVSTAProxyLib
Imports Zendelor.Scripting.Interop
Imports BRAROZO.X4D.DOCText
Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP
    Partial Friend Class VerifyHandler

        ''' <summary>
        ''' Requires the table, order number and creditor regions in Result. Order numbers come from
        ''' the header field and from each row, deduplicated by text. Each catalog record they match
        ''' overwrites an existing row, or is appended as a new row, in sequence.
        ''' </summary>
        Private Sub VerInt_FunctionReplaceTableWithPositionInformation(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID)
            Dim pTargetPosTable As DRID.Table = Nothing
            Dim pTargetCreditorIdField As DRID.Field = Nothing
            Dim pTargetOrderNoField As DRID.Field = Nothing
            Dim pSourcePosOrderNumberField As Field = Nothing

            ' Each region lookup returns False when the region is missing; the method then exits
            ' silently, without a message and before any change.
            If Not gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, pTargetPosTable) Then
                Exit Sub
            End If
            If Not gSPCore.Result_GetRegion(Result, gFieldMapping.OrderNumber, pTargetOrderNoField) Then
                Exit Sub
            End If
            ' ###
            ' Ermittle das gesamten Lieferanten am Bestelltext
            ' ###
            If Not gSPCore.Result_GetRegion(Result, gFieldMapping.CreditorId, pTargetCreditorIdField) Then
                Exit Sub
            End If

            'Predeclaration
            Dim pFieldDictionary As Dictionary(Of String, Field)
            Dim pQueryRID As RID
            Dim pField As DRID.Field
            Dim RowIterator As Zendelor.AddIn.DRID.Row

            ' Keyed by order-number text, so an order number already present is never queried
            ' twice. The header number is added first, into an empty dictionary, so it needs no
            ' ContainsKey check.
            pFieldDictionary = New Dictionary(Of String, Zendelor.AddIn.DRID.Field)
            ' EState is compared by order, so any state below FoundInDB counts as an undetermined
            ' creditor. Error 311 then stops the method before the table is touched.
            If pTargetCreditorIdField.State < EState.FoundInDB Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(311, "Lieferant ist nicht bestimmt!", ""))
                Exit Sub
            End If

            'Showing
            pQueryRID = DXBooster.ObjectFactory.CreateRID
            If Len(pTargetOrderNoField.Value.Text) > 0 And pTargetOrderNoField.State >= EState.FoundInDB Then
                ' The new region is named after the order-number text, and AssignEx copies the
                ' header field into it; the copy's text becomes the dictionary key.
                pField = pQueryRID.Regions.Create(pTargetOrderNoField.Value.Text, DRID.ERegionType.RT_FIELD).ToField
                pField.AssignEx(pTargetOrderNoField)
                pFieldDictionary.Add(pField.Value.Text, pField)
            End If

            For Each RowIterator In pTargetPosTable.Rows
                ' Rows that have no PosOrderNumber region contribute no order number.
                If Not gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosOrderNumber, pSourcePosOrderNumberField) Then Continue For

                If Len(pSourcePosOrderNumberField.Value.Text) > 0 And pSourcePosOrderNumberField.State >= EState.FoundInDB Then
                    If Not pFieldDictionary.ContainsKey(pSourcePosOrderNumberField.Value.Text) Then
                        pField = pQueryRID.Regions.Create(pSourcePosOrderNumberField.Value.Text, DRID.ERegionType.RT_FIELD).ToField
                        pField.AssignEx(pSourcePosOrderNumberField)
                        pFieldDictionary.Add(pField.Value.Text, pField)
                    End If
                End If
            Next

            ' An empty dictionary means neither the header nor any row held a nonempty order
            ' number found in the DB, so error 312 is shown and nothing is queried.
            If pFieldDictionary.Count = 0 Then
                ShowMessageBoxError(Utils.Config.GetErrorPattern(312, "Bitte mindestens eine gültige Bestellnummer angeben!", ""))
                Exit Sub
            End If

            ' If GetActiveControl fails, nothing happens. The Finally block releases the control
            ' on every path, including the early exit for a non-first row.
            Try
                If CVerifyCorePointer.GetActiveControl() Then
                    Dim pActiveRegion As DRID.Field

                    ' Only a field can be the active region; when the cursor is on any other
                    ' region type, the whole replacement is skipped.
                    If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = DRID.ERegionType.RT_FIELD Then
                        pActiveRegion = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
                    Else
                        pActiveRegion = Nothing
                    End If
                    If Not pActiveRegion Is Nothing Then

                        ' A field inside the position table must be on the first row (RowIndex 0).
                        ' An active field outside the table passes this check.
                        If pActiveRegion.Parent.Name = gFieldMapping.TableOfPositionData Then
                            If pActiveRegion.RowIndex > 0 Then
                                ShowMessageBoxError(Utils.Config.GetErrorPattern(309, "Funktion nur in der ersten Positionszeile möglich!", ""))
                                CVerifyCorePointer.EditView.Update()
                                Exit Sub
                            End If
                        End If

                        ' The flag's value selects the match mode: when leading zeros are not
                        ' accepted, the creditor is matched ignoring them; otherwise it is matched
                        ' with them.
                        Dim creditorId As String = Microsoft.VisualBasic.Trim(pTargetCreditorIdField.Value.Text)
                        Dim idx() As Integer
                        If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                            idx = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, creditorId)
                        Else
                            idx = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, creditorId)
                        End If
                        ' When the creditor matches no catalog record, the table is left as it is
                        ' and no message is shown.
                        If UBound(idx) >= 0 Then
                            ' Replaces the typed creditor with the catalog's own spelling from the
                            ' first match, so the combined creditor and order-number match below
                            ' compares like with like.
                            creditorId = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, idx(0))
                            ' rowIndex is not reset per order number, so rows of later order
                            ' numbers continue after earlier ones. For example, with 5 rows, order
                            ' A matching 2 records and order B matching 1: A fills rows 0–1 and
                            ' rows 2–4 are removed, then B appends row 2, leaving 3 rows.
                            Dim rowIndex As Integer = 0
                            For Each OrderNo_key As String In pFieldDictionary.Keys
                                pTargetOrderNoField = pFieldDictionary(OrderNo_key)

                                ' With the flag set, a catalog record must match both creditor and
                                ' order number; otherwise the order number alone decides.
                                If Globals.SPAP.Config.gl_CheckCreditorOdernumber Then
                                    idx = gBooster.FullMatch(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, gDatabaseMapping.PositionData.ColumnOrderNumber, creditorId, pTargetOrderNoField.Value.Text, 3, 3, 400)
                                Else : idx = gBooster.FullMatch(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, pTargetOrderNoField.Value.Text, 3, 1000)
                                End If

                                ' An order number with no catalog match leaves the table and
                                ' rowIndex unchanged.
                                If UBound(idx) >= 0 Then
                                    ' These values feed the computed total and are assigned only
                                    ' when the row has the matching region. Otherwise they keep a
                                    ' value from an earlier catalog record, or 0.
                                    Dim vQuantity As Double
                                    Dim vSinglePrice As Double
                                    Dim vPricingUnit As Double


                                    For Each iLoopIndex As Integer In idx
                                        Dim vExistingRow As Boolean
                                        ' Existing rows are reused in order and cleared first, so
                                        ' values in regions the catalog does not fill are removed.
                                        ' Once the existing rows run out, rows are appended and
                                        ' the validator is told of each one.
                                        If rowIndex < pTargetPosTable.Rows.Count Then
                                            RowIterator = pTargetPosTable.Rows(rowIndex)
                                            vExistingRow = True
                                            'clear all regions
                                            gSPCore.ClearRowRegions(RowIterator)
                                        Else
                                            RowIterator = pTargetPosTable.Rows.Create(-1)
                                            CoreApplication.Validator.NotifyTableRowAdded(pTargetPosTable)
                                            vExistingRow = False
                                        End If

                                        Dim pFoundField As DRID.Field = Nothing

                                        ' Each target region, if present, receives the column
                                        ' value of catalog record iLoopIndex. Quantity, single
                                        ' price and pricing unit are also parsed to numbers for
                                        ' the total.
                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosQuantity, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnQuantity, iLoopIndex)
                                            vQuantity = CoreApplication.Utilities.VariantFromDecimal(pFoundField.Value.Text)
                                        End If
                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosQuantityUnit, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnQuantityUnit, iLoopIndex)
                                        End If

                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosSinglePrice, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnSinglePrice, iLoopIndex)
                                            vSinglePrice = CoreApplication.Utilities.VariantFromDecimal(pFoundField.Value.Text)
                                        End If
                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosPricingUnit, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnPricingUnit, iLoopIndex)
                                            vPricingUnit = CoreApplication.Utilities.VariantFromDecimal(pFoundField.Value.Text)
                                        End If


                                        ' Discount, discount rate and extra charge have no catalog
                                        ' column here, so they are blanked.
                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosDiscount, pFoundField) Then
                                            pFoundField.Value.Text = ""
                                        End If
                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosDiscountRate, pFoundField) Then
                                            pFoundField.Value.Text = ""
                                        End If

                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosExtraCharge, pFoundField) Then
                                            pFoundField.Value.Text = ""
                                        End If

                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosArticleText, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnText, iLoopIndex)
                                        End If

                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosOrderNumber, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, iLoopIndex)
                                        End If

                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosOrderItem, pFoundField) Then
                                            pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderItem, iLoopIndex)
                                        End If

                                        ' When no total-net-amount column is mapped, the total is
                                        ' quantity / pricing unit × single price, and a pricing
                                        ' unit of 0 counts as 1. For example, 10 / 100 × 25 = 2.5.
                                        ' The result passes through Decimal before it is formatted
                                        ' as an amount.
                                        If gSPCore.Row_GetRegion(RowIterator, gFieldMapping.PosTotalNetAmount, pFoundField) Then
                                            If gDatabaseMapping.PositionData.ColumnTotalNetAmount = "" Then
                                                If vPricingUnit = 0 Then vPricingUnit = 1.0#
                                                Dim total As Double = vQuantity / vPricingUnit * vSinglePrice
                                                pFoundField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDbl(CDec(total)))
                                            Else : pFoundField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnTotalNetAmount, iLoopIndex)
                                            End If
                                        End If

                                        ' A newly appended row causes the whole table to be
                                        ' revalidated; a reused row only has its own regions
                                        ' revalidated.
                                        If Not vExistingRow Then
                                            CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)
                                        Else
                                            Dim RegionList As DCore.RevalidateRegionList = DXBooster.ObjectFactory.CreateRevalidateRegionList
                                            For Each iRegion As DRID.Region In RowIterator.Regions
                                                RegionList.Add(iRegion)
                                            Next
                                            CoreApplication.Validator.RevalidateRegions(RegionList)
                                        End If
                                        rowIndex += 1
                                    Next

                                    'Remove all the other rows
                                    RowIterator = Nothing
                                    ' Rows beyond the last filled index are removed from the end,
                                    ' one at a time, and each deletion is reported to the
                                    ' validator.
                                    While rowIndex < pTargetPosTable.Rows.Count
                                        pTargetPosTable.Rows.Remove(pTargetPosTable.Rows.Count - 1)
                                        CoreApplication.Validator.NotifyTableRowDeleted(pTargetPosTable)
                                    End While

                                    ' This runs once per matched order number, not once overall:
                                    ' the table is revalidated, the result state is translated
                                    ' into the SuperDoc and the tree is evaluated.
                                    CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)
                                    CoreApplication.DocHandler.TranslateResultState(Result, SuperDoc)
                                    CoreApplication.Validator.EvaluateAscendingTree(SuperDoc)
                                End If
                            Next

                            ' rowIndex 0 here means no order number matched any catalog record, so
                            ' every row is removed.
                            If rowIndex = 0 Then
                                pTargetPosTable.Rows.Clear()
                                CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)
                                CVerifyCorePointer.ImageView.Update()
                            End If
                        End If
                    End If
                End If

            Catch vException As Exception
                ' Any exception is shown as message pattern 0, and the table is revalidated to
                ' reflect any partial edits.
                ShowMessageBoxError(Utils.Config.GetErrorPattern(0, vException.Message, ""))
                CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)
            Finally : CVerifyCorePointer.ReleaseActiveControl()
            End Try

            ' These cleanup lines run only when the Try block completes or an exception is caught;
            ' the early exit for a non-first row skips them.
            pFieldDictionary.Clear()
            pQueryRID.Regions.Clear()

        End Sub

        ' ermittelt aus dem Preis im Block "Warenwert" eine Position im Positionsblock. Wird 
        ' keine Bestellnummer angegeben, weil z.B. der Rechnungstext keine Bestellnummern enthält, nimmt
        ' man die Bestellnummer (und ggf. Auftragsposition), die am Kopf der Rechnung angegeben sind
        ' und baut hiermit eine Position auf.
        Private Sub VerInt_FunctionReplaceTableFromValueOfGoods(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID)
            Dim ActiveRegion As DRID.Field
            Dim pTargetPosTable As DRID.Table = Nothing
            Dim pTargetOrderNoField As DRID.Field = Nothing
            Dim pTargetValueOfGoodsField As DRID.Field = Nothing

            ' The control handshake wraps all region lookups, so each Exit Sub below still
            ' releases the control in Finally.
            Try

                If CVerifyCorePointer.GetActiveControl() Then

                    If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = DRID.ERegionType.RT_FIELD Then
                        ActiveRegion = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
                    Else
                        ActiveRegion = Nothing
                    End If
                    ' Nothing happens unless the current region is a field.
                    If Not ActiveRegion Is Nothing Then
                        '### 
                        'manage table region
                        '###
                        If Not gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, pTargetPosTable) Then
                            Exit Sub
                        End If
                        '### 
                        'Ermittle das gesamten Bestellnummer Region am Beleg
                        '###
                        If Not gSPCore.Result_GetRegion(Result, gFieldMapping.OrderNumber, pTargetOrderNoField) Then
                            Exit Sub
                        End If

                        ' Table existiert nicht, also füge eine leere Zeile hinzu!
                        If pTargetPosTable.Rows.Count = 0 Then
                            pTargetPosTable.Rows.Create(-1)
                            CoreApplication.Validator.NotifyTableRowAdded(pTargetPosTable)
                            CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)
                        End If

                        ' Row 0 is taken before the value-of-goods check. If that region is
                        ' missing, the method exits and leaves an added blank row in place.
                        Dim pRowPositionData As DRID.Row = pTargetPosTable.Rows(0)

                        '### 
                        'Ermittle das gesamten Warenwert vom Beleg
                        '###
                        If Not gSPCore.Result_GetRegion(Result, gFieldMapping.ValueOfGoods, pTargetValueOfGoodsField) Then
                            Exit Sub
                        End If

                        ' Unlike the catalog replacement, here the active field must be inside the
                        ' position table and on its first row; anything else gives error 309.
                        If ActiveRegion.Parent.Name = gFieldMapping.TableOfPositionData Then
                            If ActiveRegion.RowIndex > 0 Then
                                ShowMessageBoxError(Utils.Config.GetErrorPattern(309, "Funktion nur in der ersten Positionszeile möglich!", ""))
                                CVerifyCorePointer.EditView.Update()
                                Exit Sub
                            End If
                        Else
                            ShowMessageBoxError(Utils.Config.GetErrorPattern(309, "Funktion nur in der ersten Positionszeile möglich!", ""))
                            CVerifyCorePointer.EditView.Update()
                            Exit Sub
                        End If

                        Dim vRowIndex As Integer

                        ' Removing from the last index down to 1 keeps the remaining indices
                        ' stable and always keeps row 0. With 4 rows, rows 3, 2 and 1 are removed
                        ' in that order.
                        For vRowIndex = pTargetPosTable.Rows.Count - 1 To 1 Step -1
                            pTargetPosTable.Rows.Remove(vRowIndex)
                            CoreApplication.Validator.NotifyTableRowDeleted(pTargetPosTable)
                        Next

                        CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)


                        ' The kept row is emptied and its sheet reference is set to page 0, front
                        ' side, before the new values are written.
                        gSPCore.ClearRowRegions(pRowPositionData)
                        gSPCore.SetRowSheetRef(pRowPositionData, 0, Zendelor.AddIn.DRID.ESheetSide.SS_FRONTPAGE)

                        Dim pFoundField As DRID.Field = Nothing


                        ' The header order number is copied into the row with AssignEx rather than
                        ' as text.
                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosOrderNumber, pFoundField) Then
                            pFoundField.AssignEx(pTargetOrderNoField)
                        End If

                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosQuantity, pFoundField) Then
                            pFoundField.Value.Text = "1"
                        End If

                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosQuantityUnit, pFoundField) Then
                            pFoundField.Value.Text = Globals.SPAP.Config.gl_Default_PosQuantityUnit
                        End If

                        ' Quantity 1, pricing unit 1 and single price equal to the value of goods
                        ' make the row consistent with its total, since 1 / 1 × value = value.
                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosSinglePrice, pFoundField) Then
                            '### 
                            'Ermittle das gesamten Warenwert vom Beleg
                            '###
                            pFoundField.AssignEx(pTargetValueOfGoodsField)


                        End If
                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosTotalNetAmount, pFoundField) Then
                            pFoundField.AssignEx(pTargetValueOfGoodsField)
                        End If

                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosPricingUnit, pFoundField) Then
                            pFoundField.Value.Text = "1"
                        End If

                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosDiscount, pFoundField) Then
                            pFoundField.Value.Text = ""
                        End If
                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosDiscountRate, pFoundField) Then
                            pFoundField.Value.Text = ""
                        End If
                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosExtraCharge, pFoundField) Then
                            pFoundField.Value.Text = ""
                        End If

                        ' The article text is the text of message pattern 310, with its fallback
                        ' given here.
                        If gSPCore.Row_GetRegion(pRowPositionData, gFieldMapping.PosArticleText, pFoundField) Then

                            pFoundField.Value.Text = Utils.Config.GetErrorPattern(310, "Sammelposition für Beleg", "").Text

                        End If

                        ' The row's regions are revalidated first and then the table, followed by
                        ' result-state translation and tree evaluation, in the same order as the
                        ' catalog replacement.
                        Dim RegionList As DCore.RevalidateRegionList = DXBooster.ObjectFactory.CreateRevalidateRegionList
                        For Each iRegion As DRID.Region In pRowPositionData.Regions
                            RegionList.Add(iRegion)
                        Next
                        CoreApplication.Validator.RevalidateRegions(RegionList)
                        CoreApplication.Validator.RevalidateRegion(pTargetPosTable.ToRegion)

                        CoreApplication.DocHandler.TranslateResultState(Result, SuperDoc)
                        CoreApplication.Validator.EvaluateAscendingTree(SuperDoc)

                        ' Focus moves to the new row's order-number field when that region exists;
                        ' otherwise only the image view is refreshed.
                        If pRowPositionData.Regions.ItemExists(gFieldMapping.PosOrderNumber) Then
                            CVerifyCorePointer.Navigator.SetActiveField(pRowPositionData.Regions(gFieldMapping.PosOrderNumber))
                        Else : CVerifyCorePointer.ImageView.Update()
                        End If

                    End If

                End If

            Catch vException As Exception
                ' the error is shown to the user
                ShowMessageBoxError(Utils.Config.GetErrorPattern(0, vException.Message, ""))
                ' Finally still runs after this Exit Sub and releases the control.
                Exit Sub
            Finally
                ' This runs on every path, including each Exit Sub and a caught exception.
                CVerifyCorePointer.ReleaseActiveControl()
            End Try

        End Sub


        ''' <summary>
        ''' Fills the creditor field from the catalog record that matches the header order number.
        ''' It uses no active-control handshake, and it exits without change when Result, either
        ''' region or the order-number text is missing.
        ''' </summary>
        Private Sub VerInt_FunctionCredIdFromOrdernumber(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID)
            If Result Is Nothing Then Exit Sub
            Dim ActiveField, ActiveField2 As DRID.Field
            ActiveField = GetOutputRegion(Result, gFieldMapping.OrderNumber)
            ActiveField2 = GetOutputRegion(Result, gFieldMapping.CreditorId)
            If ActiveField Is Nothing Or ActiveField2 Is Nothing Then Exit Sub
            If ActiveField.Value.Text = "" Then Exit Sub

            Dim idx() As Integer
            ' The order number is always matched ignoring leading zeros, whatever the creditor
            ' leading-zero setting is.
            idx = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, ActiveField.Value.Text)
            If UBound(idx) >= 0 Then
                Dim ClearedNr As String
                ' Only the first matching record is used, even if the order number appears under
                ' several creditors.
                ClearedNr = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, idx(0))




                ' When leading zeros are not accepted, the catalog creditor passes through
                ' String_DeleteLeadingZeros before it is set. Either way, the field is set with
                ' state ES_READ and error ER_READ.
                If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                    gRegionMessages.Region_Set_Always(ActiveField2, String_DeleteLeadingZeros(ClearedNr), EState.ES_READ, EError.ER_READ, Nothing)
                Else : gRegionMessages.Region_Set_Always(ActiveField2, ClearedNr, EState.ES_READ, EError.ER_READ, Nothing)
                End If

                ' Revalidating only the creditor field updates its checks without re-evaluating
                ' the rest of the document.
                CoreApplication.Validator.RevalidateRegion(ActiveField2.ToRegion)
            End If
        End Sub


    End Class

End Namespace
