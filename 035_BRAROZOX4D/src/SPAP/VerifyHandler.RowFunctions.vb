' Holds the table and amount correction functions that the verification interface runs on the
' current document result. Each function resolves its fields by the names in
' AccPayGlobals.gFieldMapping, gives up quietly when a field lookup fails, and shows error 306
' when an input field's State is below eS_Checked. Amounts are parsed with VariantFromAmount,
' rounded, written back with AmountFromVariant, and then passed to the Validator for revalidation.
' The functions that work on the focused field call GetActiveControl first and
' ReleaseActiveControl in a Finally block. The other functions read the result regions directly.
Option Explicit On

Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DBData
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.Verify
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DDocument
Imports Zendelor.AddIn.DStatistik
Imports Zendelor.AddIn.FileSystem
Imports Zendelor.AddIn.DBase
Imports Zendelor.AddIn.ScanManagement
Imports Zendelor.AddIn.Process
Imports DOCText


Imports Zendelor.AddIn.DRID.EVResultState
Imports Zendelor.AddIn.DCore.ESDBCheckFlag
Imports Zendelor.AddIn.DCore.ESFormatFieldFlag
Imports Zendelor.AddIn.VerifyConst.FltLabels

Namespace SPAP

Partial Friend Class VerifyHandler

#Region "Verify-Interface (Spezielle Prüf-, Vergleichs- und Korrekturfunktionen)"

  ''' <summary>
  ''' Merges the focused position row into the row above it. The row above receives the sum of both
  ''' net amounts and both quantities, and the focused row is removed. Example: the row above has
  ''' net 10.50 and quantity 1, and the focused row has net 4.25 and quantity 2. The row above then
  ''' holds 14.75 and 3, and the focused row is deleted.
  ''' </summary>
  Private Sub VerInt_FunctionAddRow(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID)
    Dim TablePosData As Zendelor.AddIn.DRID.Table = Nothing

    Dim CurrentField As Zendelor.AddIn.DRID.Field
    Dim CurrentFieldRowIndex As Integer
    Dim FirstRow As Zendelor.AddIn.DRID.Row
    Dim SecondRow As Zendelor.AddIn.DRID.Row
    Dim FirstNetAmount As Zendelor.AddIn.DRID.Field = Nothing
    Dim SecondNetAmount As Zendelor.AddIn.DRID.Field = Nothing
    Dim FirstQuantity As Zendelor.AddIn.DRID.Field = Nothing
    Dim SecondQuantity As Zendelor.AddIn.DRID.Field = Nothing
    Dim ActiveRegion As Zendelor.AddIn.DRID.Region

    Dim FirstNetAmountValue As Double
    Dim SecondNetAmountValue As Double
    Dim FirstQuantityValue As Double
    Dim SecondQuantityValue As Double

    ' Exit Sub inside this Try still runs the Finally block, so ReleaseActiveControl is called on
    ' every path out of the method, including the early exits.
    Try

      If CVerifyCorePointer.GetActiveControl() = True Then
        If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = DRID.ERegionType.eRT_Field Then
          CurrentField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
        Else
          CurrentField = Nothing
        End If

        If Not CurrentField Is Nothing Then

          ' Only fields whose parent carries the position table's mapped name are accepted,
          ' because rows are taken from that table by the field's row index.
          If CurrentField.Parent.Name <> AccPayGlobals.gFieldMapping.TableOfPositionData Then
            ' Funktionsaufruf nur in Positions-Tabelle möglich!
            ShowMessageBoxError(Utils.Config.GetErrorPattern(307, "Funktion nur in einer Positionszeile möglich!", ""))

            CVerifyCorePointer.EditView().Update()
            Exit Sub
          End If

          ' A preceding row must exist to merge into, so row index 0 is rejected and only indexes
          ' of 1 or more reach the lookups below.
          If CurrentField.RowIndex() < 1 Then
            ' Funktionsaufruf nur in Positions-Tabelle ab 2. Zeile möglich!
            ShowMessageBoxError(Utils.Config.GetErrorPattern(308, "Funktion nicht in der ersten Positionszeile möglich!", ""))

            CVerifyCorePointer.EditView().Update()
            Exit Sub
          End If

          If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.TableOfPositionData, TablePosData) = False Then Exit Sub
          CurrentFieldRowIndex = CurrentField.RowIndex()

          ' FirstRow is the merge target and SecondRow is the focused row. The same index is later
          ' passed to Rows.Remove, so the focused row is the one deleted.
          FirstRow = TablePosData.Rows(CurrentFieldRowIndex - 1)
          SecondRow = TablePosData.Rows(CurrentFieldRowIndex)

          If AccPayGlobals.gSPCore.Row_GetRegion(FirstRow, AccPayGlobals.gFieldMapping.PosTotalNetAmount, FirstNetAmount) = False Then Exit Sub
          If AccPayGlobals.gSPCore.Row_GetRegion(SecondRow, AccPayGlobals.gFieldMapping.PosTotalNetAmount, SecondNetAmount) = False Then Exit Sub
          If AccPayGlobals.gSPCore.Row_GetRegion(FirstRow, AccPayGlobals.gFieldMapping.PosQuantity, FirstQuantity) = False Then Exit Sub
          If AccPayGlobals.gSPCore.Row_GetRegion(SecondRow, AccPayGlobals.gFieldMapping.PosQuantity, SecondQuantity) = False Then Exit Sub


          ' Fehlerabfrage, ob die Datenbasis nicht NULL ist, z.B. Feld existiert nicht im Datenbestand
          If FirstNetAmount.State < EState.eS_Checked Or SecondNetAmount.State < EState.eS_Checked Or FirstQuantity.State < EState.eS_Checked Or SecondQuantity.State < EState.eS_Checked Then
            ShowMessageBoxError(Utils.Config.GetErrorPattern(306, "Funktion nicht möglich, da Felder ungültig sind!", ""))

            CVerifyCorePointer.EditView().Update()
            Exit Sub
          End If


          ' Net amounts are parsed as locale amounts, while quantities are parsed with tDblVal.
          ' Both end up as Double values.
          FirstNetAmountValue = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(FirstNetAmount.Value.Text)
          SecondNetAmountValue = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(SecondNetAmount.Value.Text)


          FirstQuantityValue = tDblVal(FirstQuantity.Value.Text)
          SecondQuantityValue = tDblVal(SecondQuantity.Value.Text)


          ' The sums are rounded to 2 decimals for the amount and 3 for the quantity, matching the
          ' precision used when writing them back below.
          FirstNetAmountValue = Math.Round(FirstNetAmountValue + SecondNetAmountValue, 2)
          FirstQuantityValue = Math.Round(FirstQuantityValue + SecondQuantityValue, 3)

          FirstNetAmount.Value.Text = AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(CDec(FirstNetAmountValue))
          FirstQuantity.Value.Text = AccPayGlobals.CoreApplication.Utilities.DecimalFromVariant(FirstQuantityValue, 3)


          ' The region with the same column name is looked up in the surviving row before the
          ' removal, so focus can return to the same column of the merged row.
          ActiveRegion = CVerifyCorePointer.VerifyCore.CurrentRegion
          ActiveRegion = FirstRow.Regions.Item(ActiveRegion.Name)

          ' After the row is removed, the table change is reported, then the result state is
          ' translated and the tree is re-evaluated. Focus is set last, after the table has
          ' settled.
          TablePosData.Rows.Remove(CurrentFieldRowIndex)

          ' Tabellen-Revalidierung
          AccPayGlobals.CoreApplication.Validator.NotifyTableRowDeleted(TablePosData)

          AccPayGlobals.CoreApplication.DocHandler.TranslateResultState(Result, SuperDoc)

          AccPayGlobals.CoreApplication.Validator.EvaluateAscendingTree(SuperDoc)

          CVerifyCorePointer.Navigator.SetActiveField(ActiveRegion)
        End If

      End If

    Catch ex As Exception

    Finally
      ' Runs even when GetActiveControl returned False or an exception was swallowed by the empty
      ' Catch.
      CVerifyCorePointer.ReleaseActiveControl()
    End Try
  End Sub

  ' Im Feld ZW-Betrag-Total den Inhalt der Felder +B +C-D revalidieren
  Private Sub VerInt_FunctionAddExtraChargeToValueOfGood(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc,
                                                         ByVal Result As Zendelor.AddIn.DRID.RID)

    ' Recomputes the goods value as the net amounts minus the three extra charges plus the
    ' discount, and stores it in the ValueOfGoods field.
    Dim ValExtQyTotal1 As Field = Nothing
    Dim ValExtQyTotal2 As Field = Nothing
    Dim ValExtQyTotal3 As Field = Nothing
    Dim ValDiscount As Field = Nothing
    Dim ValGoodTotal As Field = Nothing
    Dim ValNetquantTotal1 As Field = Nothing
    Dim ValNetquantTotal2 As Field = Nothing
    Dim ValNetTotal3 As Field = Nothing
    Dim ValNetTotal4 As Field = Nothing

    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ExtraCharges1, ValExtQyTotal1) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ExtraCharges2, ValExtQyTotal2) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ExtraCharges3, ValExtQyTotal3) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.Discount, ValDiscount) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ValueOfGoods, ValGoodTotal) = False Then Exit Sub

    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.NetAmount1, ValNetquantTotal1) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.NetAmount2, ValNetquantTotal2) = False Then Exit Sub
    ' NetAmount3 and NetAmount4 are optional. When their mapping name is empty, no lookup happens,
    ' the field stays Nothing, the state check skips it, and its value counts as 0.
    If String.IsNullOrEmpty(AccPayGlobals.gFieldMapping.NetAmount3) = False Then
      If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.NetAmount3, ValNetTotal3) = False Then Exit Sub
    End If
    If String.IsNullOrEmpty(AccPayGlobals.gFieldMapping.NetAmount4) = False Then
      If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.NetAmount4, ValNetTotal4) = False Then Exit Sub
    End If

    ' Fehlerabfrage, ob die Datenbasis nicht NULL ist, z.B. Feld existiert nicht im Datenbestand
    If ValExtQyTotal1.State < EState.eS_Checked Or ValExtQyTotal2.State < EState.eS_Checked Or _
       ValExtQyTotal3.State < EState.eS_Checked Or ValDiscount.State < EState.eS_Checked Or _
       ValNetquantTotal1.State < EState.eS_Checked Or ValNetquantTotal2.State < EState.eS_Checked Or _
       (Not IsNothing(ValNetTotal3) AndAlso ValNetTotal3.State < EState.eS_Checked) Or _
       (Not IsNothing(ValNetTotal4) AndAlso ValNetTotal4.State < EState.eS_Checked) Then

      ' ValGoodTotal is the output field and is not part of the state check, so an invalid goods
      ' value can still be overwritten.
      ShowMessageBoxError(Utils.Config.GetErrorPattern(306, "Funktion nicht möglich, da Felder ungültig sind!", ""))

      CVerifyCorePointer.EditView().Update()
      Exit Sub
    End If

    Dim DiscValue As Decimal
    Dim ExtQyTotal1Value As Decimal
    Dim ExtQyTotal2Value As Decimal
    Dim ExtQyTotal3Value As Decimal
    Dim NetAmountTotal1Value As Decimal
    Dim NetAmountTotal2Value As Decimal
    Dim NetAmountTotal3Value As Decimal
    Dim NetAmountTotal4Value As Decimal


    ExtQyTotal1Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValExtQyTotal1.Value.Text)
    ExtQyTotal2Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValExtQyTotal2.Value.Text)
    ExtQyTotal3Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValExtQyTotal3.Value.Text)
    DiscValue = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValDiscount.Value.Text)
    NetAmountTotal1Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValNetquantTotal1.Value.Text)
    NetAmountTotal2Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValNetquantTotal2.Value.Text)

    ' A missing optional net field contributes 0, so the formula below keeps the same shape
    ' whatever the mapping.
    If IsNothing(ValNetTotal3) Then
      NetAmountTotal3Value = 0
    Else
      NetAmountTotal3Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValNetTotal3.Value.Text)
    End If

    If IsNothing(ValNetTotal4) Then
      NetAmountTotal4Value = 0
    Else
      NetAmountTotal4Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValNetTotal4.Value.Text)
    End If

    ' Example: net1 100, net2 50, no net3 or net4, charges 10, 0 and 0, discount 5. The
    ' calculation is 100 + 50 − 10 + 5 = 145.00. Math.Round on a Decimal uses banker's rounding,
    ' so a value of 0.125 becomes 0.12.
    Dim RawSum As Decimal = Math.Round(NetAmountTotal1Value + NetAmountTotal2Value + NetAmountTotal3Value +
                                       NetAmountTotal4Value - ExtQyTotal1Value - ExtQyTotal2Value - ExtQyTotal3Value +
                                       DiscValue, 2)

    ValGoodTotal.Value.Text = AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(RawSum)

    ' Only the goods field is revalidated. The input fields keep their current state.
    AccPayGlobals.CoreApplication.Validator.RevalidateRegion(ValGoodTotal.ToRegion)

  End Sub

  ''' <summary>
  ''' Folds extra charges 2 and 3 and the discount into extra charge 1. The result is charge1 +
  ''' charge2 + charge3 − discount, rounded to 2 decimals. Example: 10 + 5 + 2 − 3 gives 14.00 in
  ''' charge 1. The three source fields are then passed to Region_Set_Always with an empty string,
  ''' eS_Verified and eE_None.
  ''' </summary>
  Private Sub VerInt_FunctionSumExtraCharge(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As DRID.RID)

    Dim ValExtraCost1 As Field = Nothing
    Dim ValExtraCost2 As Field = Nothing
    Dim ValExtraCost3 As Field = Nothing
    Dim ValRebate As Field = Nothing

    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ExtraCharges1, ValExtraCost1) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ExtraCharges2, ValExtraCost2) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.ExtraCharges3, ValExtraCost3) = False Then Exit Sub
    If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.Discount, ValRebate) = False Then Exit Sub

    ' Fehlerabfrage, ob die Datenbasis nicht NULL ist, z.B. Feld existiert nicht im Datenbestand
    If ValExtraCost1.State < EState.eS_Checked Or ValExtraCost2.State < EState.eS_Checked Or _
       ValExtraCost3.State < EState.eS_Checked Or ValRebate.State < EState.eS_Checked Then

      ShowMessageBoxError(Utils.Config.GetErrorPattern(306, "Funktion nicht möglich, da Felder ungültig sind!", ""))

      CVerifyCorePointer.EditView().Update()
      Exit Sub
    End If

    Dim ExtraCost1Value As Decimal
    Dim ExtraCost2Value As Decimal
    Dim ExtraCost3Value As Decimal
    Dim DiscountTotValue As Decimal


    ExtraCost1Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValExtraCost1.Value.Text)
    ExtraCost2Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValExtraCost2.Value.Text)
    ExtraCost3Value = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValExtraCost3.Value.Text)
    DiscountTotValue = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValRebate.Value.Text)

    ' The sum is written back into the first charge field, so that field's original value becomes
    ' part of its own result.
    ExtraCost1Value = Math.Round(ExtraCost1Value + ExtraCost2Value + ExtraCost3Value - DiscountTotValue, 2)

    ValExtraCost1.Value.Text = AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(ExtraCost1Value)
    ' The three source fields are not revalidated. Their state is set here directly, and only the
    ' first charge field goes through the Validator below.
    AccPayGlobals.gRegionMessages.Region_Set_Always(ValExtraCost2, "", EState.eS_Verified, EError.eE_None, Nothing)
    AccPayGlobals.gRegionMessages.Region_Set_Always(ValExtraCost3, "", EState.eS_Verified, EError.eE_None, Nothing)
    AccPayGlobals.gRegionMessages.Region_Set_Always(ValRebate, "", EState.eS_Verified, EError.eE_None, Nothing)

    AccPayGlobals.CoreApplication.Validator.RevalidateRegion(ValExtraCost1.ToRegion)

  End Sub

  ' Kopiert den Inhalt von Einzelpreis nach Gesamt-Netto-Betrag
  Private Sub VerInt_FunctionFillPosNetAll(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As DRID.RID)
    ' Sets the focused row's total net amount to its single price with a quantity of 1. AssignEx
    ' copies the single price region into both target fields, and the quantity text is then
    ' replaced with "1".
    Dim PosSingPrice As Field = Nothing
    Dim PosQy As Field = Nothing
    Dim PosTotNetAmn As Field = Nothing

    Dim PosTable As Zendelor.AddIn.DRID.Table = Nothing

    ' Exit Sub inside the Try leaves the method after the Finally block, so the revalidation after
    ' End Try is reached only when the block finishes normally or an exception is caught.
    Try
      If CVerifyCorePointer.GetActiveControl() = True Then

        Dim CurrentField As Field
        If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = DRID.ERegionType.eRT_Field Then
          CurrentField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
        Else
          CurrentField = Nothing
        End If

        If Not CurrentField Is Nothing Then

          If CurrentField.Parent.Name <> AccPayGlobals.gFieldMapping.TableOfPositionData Then

            ShowMessageBoxError(Utils.Config.GetErrorPattern(307, "Funktion nur in einer Positionszeile möglich!", ""))

            CVerifyCorePointer.EditView().Update()
            Exit Sub
          End If

          If AccPayGlobals.gSPCore.Result_GetRegion(Result, AccPayGlobals.gFieldMapping.TableOfPositionData, PosTable) = False Then Exit Sub
          ' The row index comes from the focused field. Unlike the merge function, this one
          ' accepts row 0.
          Dim CurrentRow As Row = PosTable.Rows(CurrentField.RowIndex())

          If AccPayGlobals.gSPCore.Row_GetRegion(CurrentRow, AccPayGlobals.gFieldMapping.PosTotalNetAmount, PosTotNetAmn) = False Then Exit Sub

          If AccPayGlobals.gSPCore.Row_GetRegion(CurrentRow, AccPayGlobals.gFieldMapping.PosQuantity, PosQy) = False Then Exit Sub

          If AccPayGlobals.gSPCore.Row_GetRegion(CurrentRow, AccPayGlobals.gFieldMapping.PosSinglePrice, PosSingPrice) = False Then Exit Sub

          ' Fehlerabfrage, ob die Datenbasis nicht NULL ist, z.B. Feld existiert nicht im Datenbestand
          If PosSingPrice.State < EState.eS_Checked Then

            ' Only the single price state is checked, because it is the only field read here. The
            ' total and quantity fields are overwritten whatever their state.
            ShowMessageBoxError(Utils.Config.GetErrorPattern(306, "Funktion nicht möglich, da Felder ungültig sind!", ""))

            CVerifyCorePointer.EditView().Update()
            Exit Sub
          End If

          ' The quantity field first receives the whole single price region, and then only its
          ' text is overwritten with "1".
          PosTotNetAmn.AssignEx(PosSingPrice)
          PosQy.AssignEx(PosSingPrice)
          PosQy.Value.Text = "1"

        End If
      End If
    Catch ex As Exception

    Finally
      CVerifyCorePointer.ReleaseActiveControl()
    End Try

    ' The fields stay Nothing when there was no active control, no focused field, or a failed
    ' lookup. In those cases nothing is revalidated.
    If PosTotNetAmn Is Nothing OrElse PosQy Is Nothing Then Exit Sub

    AccPayGlobals.CoreApplication.Validator.RevalidateRegion(PosTotNetAmn.ToRegion)
    AccPayGlobals.CoreApplication.Validator.RevalidateRegion(PosQy.ToRegion)

    CVerifyCorePointer.ImageView.Update()
  End Sub

  ''' <summary>
  ''' Fills the focused field's column in every position row by peeking the document area beside
  ''' each row's total net amount. The total net amount column is the vertical reference, so it must
  ''' be enabled in the configuration, and it cannot itself be the target.
  ''' </summary>
  Private Sub VerInt_FunctionFillColumn(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As DRID.RID)
    If AccPayGlobals.Globals.SPAP.Config.EnabledFields.PosTotalNetAmount.isEnabled = False Then Exit Sub

    Dim Verify As Zendelor.AddIn.Verify.VerifyCore = AccPayGlobals.CoreApplication.Component.ToVerify

    ' This method takes the Verify core from CoreApplication.Component rather than
    ' CVerifyCorePointer, and it does not call GetActiveControl or ReleaseActiveControl.
    If Verify.EditView.ActiveControl Is Nothing Then Exit Sub
    If Verify.CurrentRegion.RegionType <> DRID.ERegionType.eRT_Field Then Exit Sub

    Dim PosTable As Zendelor.AddIn.DRID.Table = Result.Regions(AccPayGlobals.gFieldMapping.TableOfPositionData).ToTable()
    If PosTable Is Nothing Then Exit Sub

    Dim CurrentField As Field = Verify.CurrentRegion.ToField
    ' The region template is looked up by the focused field's name. Its RegionType tells PeekArea
    ' what kind of content to read.
    Dim RegionTemplate As Zendelor.AddIn.DCID.RegionTemplate = AccPayGlobals.CoreApplication.Config.CID.RegionTemplates(CurrentField.Name)

    If CurrentField.Value.BoundingBox.IsEmpty = True Then
      ShowMessageBoxError(Utils.Config.GetErrorPattern(301, "Fehler: Feld |1~R| hat keine Bounding-Box", AccPayGlobals.gBooster.RegionNames(CurrentField.Name, CurrentField.Name)))
      Exit Sub
    End If

    ' A RowIndex below 0 means the field is not inside a table row, so there is no column to fill.
    If CurrentField.RowIndex < 0 Then
      ShowMessageBoxError(Utils.Config.GetErrorPattern(302, "Fehler: Feld |1~R| liegt nicht in der Tabelle!", AccPayGlobals.gBooster.RegionNames(CurrentField.Name, CurrentField.Name)))
      Exit Sub
    End If

    ' The reference column cannot be filled from itself, because each search rectangle is derived
    ' from that column's box.
    If CurrentField.Name = AccPayGlobals.gFieldMapping.PosTotalNetAmount Then
      ShowMessageBoxError(Utils.Config.GetErrorPattern(303, "Fehler: Funktion für Feld |1~R| nicht möglich", AccPayGlobals.gBooster.RegionNames(CurrentField.Name, CurrentField.Name)))
      Exit Sub
    End If

    ' The search band is the reference field's vertical extent with both edges moved down by 10.
    ' Top minus −10 adds 10. Example: a reference top of 200 and bottom of 230 gives a band from
    ' 210 to 240.
    Dim LocHeightFct As Integer = -10
    Dim LocHeightCorrection As Integer = +10

    Const Angle As Double = 0.2

    ' The loop covers every row, starting at row 0.
    For i As Integer = 0 To PosTable.Rows.Count - 1
      ' The focused row is also part of this loop, so the focused field is refilled like every
      ' other row.
      Dim RefField As Field = PosTable.Rows(i).Regions(AccPayGlobals.gFieldMapping.PosTotalNetAmount).ToField
      Dim TargetField As Field = PosTable.Rows(i).Regions(CurrentField.Name).ToField

      ' Each row's horizontal extent comes from a copy of the focused field's bounding box. Only
      ' Top and Bottom change per row, and the copy keeps the focused field's box unchanged.
      Dim SearchRect As Zendelor.AddIn.DRID.Rect = CurrentField.BoundingBox.Copy
      SearchRect.Top = RefField.Value.BoundingBox.Top - LocHeightFct
      SearchRect.Bottom = RefField.Value.BoundingBox.Bottom + LocHeightCorrection

      ' The search runs on the reference field's sheet, using the fixed angle and the template's
      ' region type.
      Dim PeekField As Field = AccPayGlobals.gContextEngine.PeekArea(SuperDoc,
                                                                     RefField.SheetIndex, SearchRect,
                                                                     Angle, RegionTemplate.RegionType, 2)

      If Not PeekField Is Nothing Then
        TargetField.Value.Text = PeekField.Value.Text
        ' Only the quantity column is normalised through FormatField as a number. Other columns
        ' keep the peeked text unchanged.
        If TargetField.Name = AccPayGlobals.gFieldMapping.PosQuantity Then
          TargetField.Value.Text = AccPayGlobals.CoreApplication.Utilities.FormatField(DCID.ERegionType.eRT_Number, TargetField.Value.Text,
                                                                         EFormatFieldFlag.eFormatDefault, Nothing)
        End If
        TargetField.Value.BoundingBox.Assign(PeekField.Value.BoundingBox)
      Else
        ' When nothing is found the cell is cleared, so every row loses its old value either
        ' way.
        TargetField.Value.Clear()
      End If
      ' The sheet reference is set to the reference field's sheet in both branches, including when
      ' the cell was cleared.
      TargetField.SetSheetRef(RefField.SheetIndex, Zendelor.AddIn.DRID.ESheetSide.eSS_None)

      ' Each target field is revalidated on its own inside the loop, rather than in one batch.
      AccPayGlobals.CoreApplication.Validator.RevalidateRegion(TargetField.ToRegion())
    Next

  End Sub

  ''' <summary>
  ''' Clears every writable header field and the focused column of the position table. All cleared
  ''' regions are collected and revalidated in one batch at the end.
  ''' </summary>
  Private Sub VerInt_FunctionClearGroupOrColumn(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As DRID.RID)
    Dim CurrentField As Field = Nothing
    Dim Table As Zendelor.AddIn.DRID.Table = Nothing

    ' A Nothing SuperDoc ends the method before any field is touched.
    If SuperDoc Is Nothing Then Exit Sub

    ' This list collects every cleared region so that RevalidateRegions runs once for all of them
    ' after the loop.
    Dim Regions As RevalidateRegionList = DXBooster.ObjectFactory.CreateRevalidateRegionList
    For Each Control As Verify.Control In CVerifyCorePointer.EditView
      ' Every edit view control other than the position table is handled here. Read-only controls
      ' are skipped.
      If Control.Name <> AccPayGlobals.gFieldMapping.TableOfPositionData Then
        If Control.ReadOnly = False Then
          ' Writable header fields are emptied and set to eS_Error, not left in their previous
          ' state.
          With Control.Region.ToField
            .Value.Text = ""
            .State = EState.eS_Error
          End With
          Regions.Add(Control.Region)
        End If
      Else

        Try
          ' The active-control claim is taken and released only around the table control's
          ' iteration.
          If CVerifyCorePointer.GetActiveControl() = True Then

            If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = DRID.ERegionType.eRT_Field Then
              CurrentField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
            Else
              CurrentField = Nothing
            End If

            If Not CurrentField Is Nothing Then

              If Result Is Nothing Then Exit Sub

              ' For the table, only the column named like the focused field is cleared.
              ' tResult_GetTableRegion supplies that column's field from every row.
              Table = tResult_GetRegion(Result, AccPayGlobals.gFieldMapping.TableOfPositionData).ToTable()
              If Not Table Is Nothing Then
                Dim TableFields() As Field = Nothing
                ' If the lookup returns False or yields no array, no table cells are cleared, but
                ' the header fields cleared earlier are still revalidated.
                If tResult_GetTableRegion(Result, AccPayGlobals.gFieldMapping.TableOfPositionData, CurrentField.Name, TableFields) Then
                  If Not TableFields Is Nothing Then
                    ' Leeren aller Felder
                    For Each Field As Field In TableFields
                      Field.Value.Clear()
                      Regions.Add(Field.ToRegion)
                    Next
                  End If
                End If
              End If
            End If
          End If
        Catch Exc As Exception

        Finally
          CVerifyCorePointer.ReleaseActiveControl()
        End Try

      End If
    Next
    ' The batch revalidation runs once after all controls have been visited, and the image view is
    ' refreshed afterwards.
    AccPayGlobals.CoreApplication.Validator.RevalidateRegions(Regions)

    CVerifyCorePointer.ImageView.Update()
  End Sub

#End Region

End Class

End Namespace
