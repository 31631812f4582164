' Checks and derives invoice amounts, both at header level and per table position, as field
' constraints for the SPAP handler. Each function first checks its configuration switches. It then
' reads the fields it needs through Region_GetRegionAndValue or Regions_GetArrayRegion. If a read
' fails it logs, throws when RaiseErrorOnMissingRegionInFieldConstrain is set, and otherwise
' returns early. The remaining work is rounded decimal arithmetic whose difference is compared
' with gl_AllowedTolerance. Results reach the user mainly through gRegionMessages, which marks
' fields wrong, verified or relevant, or writes a computed value (an extra-charge total or a tax
' rate) into a field. All functions share the global configuration and field mapping.
Imports Zendelor.AddIn.common
Imports Zendelor.AddIn.DCore
Imports System.Globalization


Namespace SPAP
Partial Friend Class ConstraintHandler

    ''' <summary>
    ''' Walks the table positions and checks net × rate / 100 against the tax amount of each line.
    ''' When a line balances, it also checks that the rate is valid for the creditor's country.
    ''' Every completed path returns OK, so problems show only as field states.
    ''' </summary>
    Friend Function FieldConstrain_CheckPosTax(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EValidatingConstraintReturnValue


        'Term: PosTaxAmount; PosTaxRate; PosTotalNetAmount

        If AccPayGlobals.Globals.SPAP.Config.EnabledFields.GroupPosTax.IsEnabled = False Then
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        End If

        modDebug.log2Log("FieldConstrain_CheckPosTax", "Start", SupportLogEventType.NoiseEvent)

        Dim lRegionTerm As Zendelor.AddIn.DRID.Field = Nothing

        Dim lCountry As String = String.Empty

        Dim lCancelConstraint As Boolean = False
        Dim lFunctionMessage As String = ""
        ' A failed country read only raises the cancel flag here. The country fallback below still
        ' runs, but cancellation is acted on afterwards.
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosTax", Regions, AccPayGlobals.gFieldMapping.CreditorCountry, lRegionTerm, lCountry, lFunctionMessage) Then lCancelConstraint = True

        ' The country comes from the creditor field first, then the batch default, then the global
        ' default. An empty batch default falls through to the global one.
        If lCountry = String.Empty Then
            If AccPayGlobals.Globals.SPAP.Config.gl_Batch_Default_Country <> String.Empty Then
                lCountry = AccPayGlobals.Globals.SPAP.Config.gl_Batch_Default_Country
            Else
                lCountry = AccPayGlobals.Globals.SPAP.Config.gl_Default_Country
            End If
        End If

        If lCancelConstraint = True Then
            modDebug.log_debug("FieldConstrain_CheckPosTax", "Aborting function: " & lFunctionMessage)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_CheckPosTax because " & lFunctionMessage)
            End If
            ' Nothing for an enum return type yields that enum's default value, not an explicit
            ' OK.
            Return Nothing
        End If

        Dim lRegionTotalNetAmount() As Zendelor.AddIn.DRID.Field = Regions_GetArrayRegion(Regions, AccPayGlobals.gFieldMapping.PosTotalNetAmount)
        Dim lRegionTaxAmount() As Zendelor.AddIn.DRID.Field = Regions_GetArrayRegion(Regions, AccPayGlobals.gFieldMapping.PosTaxAmount)
        Dim lRegionTaxRate() As Zendelor.AddIn.DRID.Field = Regions_GetArrayRegion(Regions, AccPayGlobals.gFieldMapping.PosTaxRate)

        'Check there are same numbers of pos
        If IsNothing(lRegionTotalNetAmount) Then
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        End If

        If IsNothing(lRegionTaxAmount) Then
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        End If

        If IsNothing(lRegionTaxRate) Then
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        End If

        Dim i As Integer

        ' Example: three tax amounts but only two net amounts skips every line. Net or rate
        ' entries beyond the tax-amount count are ignored.
        If lRegionTotalNetAmount.Length < lRegionTaxAmount.Length OrElse lRegionTaxRate.Length < lRegionTaxAmount.Length Then
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        End If

        ' The three arrays are read in parallel by position. The net and rate arrays must have at
        ' least as many entries as the tax-amount array, or nothing is checked.
        For i = 0 To lRegionTaxAmount.Length - 1

            Dim lTaxAmount As Zendelor.AddIn.DRID.Field = lRegionTaxAmount(i)
            Dim lTotalNetAmount As Zendelor.AddIn.DRID.Field = lRegionTotalNetAmount(i)
            Dim lTaxRate As Zendelor.AddIn.DRID.Field = lRegionTaxRate(i)

            Dim CTotalNetAmount As Decimal
            Dim CTaxAmount As Decimal
            Dim CTaxRate As Decimal

            ' A cell counts only when it has text and a state of at least EStateWrong; otherwise
            ' it is 0. A line with all three cells empty therefore gives 0 × 0 / 100 − 0 = 0,
            ' passes the tolerance, and reaches the rate-validity test with rate 0.
            If Not String.IsNullOrEmpty(lTotalNetAmount.Value.Text) AndAlso lTotalNetAmount.State >= Zendelor.AddIn.DRID.EState.EStateWrong Then
                CTotalNetAmount = AccPayGlobals.CoreApplication.Utilities.VariantFromDecimal(lTotalNetAmount.Value.Text)
            Else
                CTotalNetAmount = 0
            End If

            If Not String.IsNullOrEmpty(lTaxAmount.Value.Text) AndAlso lTaxAmount.State >= Zendelor.AddIn.DRID.EState.EStateWrong Then
                CTaxAmount = AccPayGlobals.CoreApplication.Utilities.VariantFromDecimal(lTaxAmount.Value.Text)
            Else
                CTaxAmount = 0
            End If

            If Not String.IsNullOrEmpty(lTaxRate.Value.Text) AndAlso lTaxRate.State >= Zendelor.AddIn.DRID.EState.EStateWrong Then
                CTaxRate = AccPayGlobals.CoreApplication.Utilities.VariantFromDecimal(lTaxRate.Value.Text)
            Else
                CTaxRate = 0
            End If

            Dim lDifference As Double

            ' Example: net 250.00, rate 19 gives 47.50. A tax amount of 47.50 makes the difference
            ' 0, while 48.00 makes it 0.50. The decimal result is held as a Double for the
            ' tolerance comparison.
            lDifference = Math.Abs((CTotalNetAmount * CTaxRate / 100) - CTaxAmount)
            If lDifference <= AccPayGlobals.Globals.SPAP.Config.gl_AllowedTolerance Then
                ' Rate validity is tested only when the amounts balance. An unbalanced line gets
                ' message 415 instead, so each line receives at most one of the two messages.
                If (Utils.Document.IsValidTaxRate(CTaxRate, lCountry)) = False Then
                    ' Invalid tax rato for given country.
                    Dim lMessage As CLanguageTransformer = AccPayGlobals.gBooster.GetErrorPattern(414, "The tax rate is not a valid one", "")
                    Dim rTaxRate(0) As Zendelor.AddIn.DRID.Field
                    rTaxRate(0) = lTaxRate
                    ' Only the rate field of this line is marked; its net and tax amounts are left
                    ' as they are.
                    AccPayGlobals.gRegionMessages.Regions_State_Set(rTaxRate, Zendelor.AddIn.DRID.EState.EStateWrong, Zendelor.AddIn.DRID.EError.EErrorSpecial, lMessage)
                End If
            Else
                'Difference found in the sum, set wrong
                Dim lMessage As CLanguageTransformer = AccPayGlobals.gBooster.GetErrorPattern(415, "The tax rate * total net amount is not equal to tax amount", "")
                ' All three cells of the unbalanced line are marked wrong together with message
                ' 415.
                Dim rField(2) As Zendelor.AddIn.DRID.Field
                rField(0) = lTotalNetAmount
                rField(1) = lTaxAmount
                rField(2) = lTaxRate
                AccPayGlobals.gRegionMessages.Regions_State_Set(rField, Zendelor.AddIn.DRID.EState.EStateWrong, Zendelor.AddIn.DRID.EError.EErrorSpecial, lMessage)
            End If
        Next i
        Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
    End Function

    ''' <summary>
    ''' Compares the header goods value with the sum of the position net amounts, only when table
    ''' search is on. Exit Function returns the enum's default value, like the explicit Return 0
    ''' paths.
    ''' </summary>
    Friend Function FieldConstrain_CheckPosSum_ValueOfGoods(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
        ' Or evaluates both switches. If either field is disabled, the check is skipped.
        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.ValueOfGoods.isEnabled Or Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.PosTotalNetAmount.isEnabled Then Exit Function
        modDebug.log2Log("FieldConstrain_CheckPosSum_ValueOfGoods", "Start", SupportLogEventType.NoiseEvent)

        Dim lRegionValueOfGoods As Zendelor.AddIn.DRID.Field = Nothing
        Dim lRegionPosTotalNetAmount As Zendelor.AddIn.DRID.Field = Nothing

        Dim lCancelConstraint As Boolean = False
        Dim lValueOfGoods As Decimal
        Dim lFunctionMessage As String = ""
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosSum_ValueOfGoods", Regions, AccPayGlobals.gFieldMapping.ValueOfGoods, lRegionValueOfGoods, lValueOfGoods, lFunctionMessage, False, True) Then lCancelConstraint = True

        If lCancelConstraint Then
            modDebug.log_debug("FieldConstrain_CheckPosSum_ValueOfGoods", "Aborting function: " & lFunctionMessage)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_CheckPosSum_ValueOfGoods because " & lFunctionMessage)
            End If
            Return 0
        End If

        ' Position sums are compared only in table search mode TS_On.
        If AccPayGlobals.Globals.SPAP.Config.TableSearchMode.GetMode <> SPAPTableSarchMode.Mode.TS_On Then
            Return 0
        End If

        ' A header goods value below EStateWrong ends the check without marking any field.
        If lRegionValueOfGoods.State < Zendelor.AddIn.DRID.EState.EStateWrong Then
            Return 0
        End If

        Dim lRegionsPosTotalNetAmount() As Zendelor.AddIn.DRID.Field = Regions_GetArrayRegion(Regions, AccPayGlobals.gFieldMapping.PosTotalNetAmount)

        If IsNothing(lRegionsPosTotalNetAmount) Then
            Return 0
        End If

        Dim Sum As Decimal
        Dim NewNumberValue As Decimal
        Sum = 0
        For Each lRegionPosTotalNetAmount In lRegionsPosTotalNetAmount
            ' One position below EStateWrong abandons the whole comparison with nothing marked. A
            ' sum is compared only when every position qualifies.
            If lRegionPosTotalNetAmount.State < Zendelor.AddIn.DRID.EState.EStateWrong Then
                Return 0
            End If

            ' Position amounts are parsed with VariantFromAmount, whereas the position tax check
            ' used VariantFromDecimal.
            NewNumberValue = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(lRegionPosTotalNetAmount.Value.Text)
            Sum = Sum + NewNumberValue
        Next lRegionPosTotalNetAmount


        Dim lDifference As Decimal
        ' Example: goods value 150.00 and positions 100.00 + 49.50 = 149.50 give a difference of
        ' 0.50. That is flagged when the tolerance is smaller.
        lDifference = Math.Abs(Math.Round(lValueOfGoods - Sum, 2))

        If lDifference > AccPayGlobals.Globals.SPAP.Config.gl_AllowedTolerance Then
            ' The three "|"-joined arguments fill the placeholders |1|, |2| and |3| in order:
            ' difference, header goods value, position sum.
            Dim lMessage As CLanguageTransformer = AccPayGlobals.gBooster.GetErrorPattern(32, "Warenwert weicht von Positionssumme ab um |1~A|, weil |2~A| <=> |3~A", AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(lDifference) & "|" & AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(lValueOfGoods) & "|" & AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(Sum))
            AccPayGlobals.gRegionMessages.Region_State_Set(lRegionValueOfGoods, Zendelor.AddIn.DRID.EState.EStateWrong, Zendelor.AddIn.DRID.EError.EErrorSpecial, lMessage)

            ' With gl_CheckPosSum_TableAlso set, every position net amount is marked wrong as
            ' well, not only the header.
            If AccPayGlobals.Globals.SPAP.Config.gl_CheckPosSum_TableAlso = True Then
                For Each lRegionPosTotalNetAmount In lRegionsPosTotalNetAmount
                    AccPayGlobals.gRegionMessages.Region_State_Set(lRegionPosTotalNetAmount, Zendelor.AddIn.DRID.EState.EStateWrong, Zendelor.AddIn.DRID.EError.EErrorSpecial, lMessage)
                Next lRegionPosTotalNetAmount
            End If

        Else
            ' When the sums match and the table flag is on, every position is set to verified with
            ' no error or message. This replaces whatever state those cells had before.
            If AccPayGlobals.Globals.SPAP.Config.gl_CheckPosSum_TableAlso = True Then
                For Each lRegionPosTotalNetAmount In lRegionsPosTotalNetAmount
                    AccPayGlobals.gRegionMessages.Region_State_Set(lRegionPosTotalNetAmount, Zendelor.AddIn.DRID.EState.EStateVerified, Zendelor.AddIn.DRID.EError.EErrorNone, Nothing)
                Next lRegionPosTotalNetAmount
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Writes the total extra-charge field as the sum of the three individual extra-charge fields.
    ''' </summary>
    Friend Function FieldConstrain_SetExtraCharge(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.ExtraCharges1.isEnabled Then Exit Function
        modDebug.log2Log("FieldConstrain_SetExtraCharge", "Start", SupportLogEventType.NoiseEvent)
        Const ECARGE_FIELDS = 4

        ' Slot 0 is the total field (ExtraCharges). Slots 1 to 3 are ExtraCharges1 to
        ' ExtraCharges3.
        Dim lRegions(ECARGE_FIELDS - 1) As Zendelor.AddIn.DRID.Field
        Dim lValues() As BRAROZO.X4D.SPAP.Utils.DataWrapper(Of Decimal)

        Dim ExtraCharge As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharge0 As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharge1 As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharge2 As New Utils.DataWrapper(Of Decimal)

        ' lValues, lFields and lRegions share indexes, so ExtraCharge0, ExtraCharge1 and
        ' ExtraCharge2 hold the ExtraCharges1, ExtraCharges2 and ExtraCharges3 fields.
        lValues = {ExtraCharge, ExtraCharge0, ExtraCharge1, ExtraCharge2}
        Dim lFields As String() = {AccPayGlobals.gFieldMapping.ExtraCharges, AccPayGlobals.gFieldMapping.ExtraCharges1, AccPayGlobals.gFieldMapping.ExtraCharges2, AccPayGlobals.gFieldMapping.ExtraCharges3}

        Dim lCancelConstraint As Boolean = False
        Dim lFunctionMessage As String = ""

        For i As Integer = 0 To lRegions.Count - 1
            ' An unmapped or disabled field gets value 0 and no region, so it adds nothing to the
            ' total.
            If lFields(i) <> "" AndAlso AccPayGlobals.Globals.SPAP.Config.EnabledFields.IsEnabled(lFields(i)) Then
                ' The loop keeps reading after a failure. Any single failed read cancels the whole
                ' function.
                If Not Region_GetRegionAndValue("FieldConstrain_SetExtraCharge", Regions, lFields(i), lRegions(i), lValues(i).Value, lFunctionMessage, False, True) Then lCancelConstraint = True
            Else
                lValues(i).Value = 0
            End If
        Next i

        If lCancelConstraint Then
            modDebug.log_debug("FieldConstrain_SetExtraCharge", "Aborting function: " & lFunctionMessage)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_SetExtraCharge because " & lFunctionMessage)
            End If
            Return 0
        End If
        ' Example: 10.00 + 5.50 + 0 gives 15.50, formatted by AmountFromVariant and written as
        ' relevant. The value read from the total field is not part of the sum, so the total is
        ' replaced, not added to.
        AccPayGlobals.gRegionMessages.Region_Set_Always(lRegions(0), AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(ExtraCharge0.Value + ExtraCharge1.Value + ExtraCharge2.Value), Zendelor.AddIn.DRID.EState.EStateRelevant, Zendelor.AddIn.DRID.EError.EErrorNone, Nothing)

        Return 0
    End Function

    ''' <summary>
    ''' Checks that the four net amounts add up to goods value − discount + the three extra charges.
    ''' </summary>
    Friend Function FieldConstrain_NetValueOfGoodsExtraCharges(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EValidatingConstraintReturnValue
        ' The check needs both the goods value and the first net amount to be enabled.
        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.ValueOfGoods.isEnabled Or Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.NetAmount1.isEnabled Then Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        modDebug.log2Log("FieldConstrain_NetValueOfGoodsExtraCharges", "Start", SupportLogEventType.NoiseEvent)

        Const ECARGE_FIELDS = 9
        Dim lRegions(ECARGE_FIELDS - 1) As Zendelor.AddIn.DRID.Field
        Dim lValues() As BRAROZO.X4D.SPAP.Utils.DataWrapper(Of Decimal)

        Dim ExtraCharges1 As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharges2 As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharges3 As New Utils.DataWrapper(Of Decimal)
        Dim ValueOfGoods As New Utils.DataWrapper(Of Decimal)
        Dim Discount As New Utils.DataWrapper(Of Decimal)
        Dim NetAmount1 As New Utils.DataWrapper(Of Decimal)
        Dim NetAmount2 As New Utils.DataWrapper(Of Decimal)
        Dim NetAmount3 As New Utils.DataWrapper(Of Decimal)
        Dim NetAmount4 As New Utils.DataWrapper(Of Decimal)

        ' Nine fields in a fixed order. lValues lists the matching wrappers in the same order.
        Dim lFields As String() = New String() {AccPayGlobals.gFieldMapping.ExtraCharges1, AccPayGlobals.gFieldMapping.ExtraCharges2, AccPayGlobals.gFieldMapping.ExtraCharges3, AccPayGlobals.gFieldMapping.ValueOfGoods, AccPayGlobals.gFieldMapping.Discount, AccPayGlobals.gFieldMapping.NetAmount1, AccPayGlobals.gFieldMapping.NetAmount2, AccPayGlobals.gFieldMapping.NetAmount3, AccPayGlobals.gFieldMapping.NetAmount4}
        lValues = {ExtraCharges1, ExtraCharges2, ExtraCharges3, ValueOfGoods, Discount, NetAmount1, NetAmount2, NetAmount3, NetAmount4}

        Dim lCancelConstraint As Boolean = False
        Dim lFunctionMessage As String = ""

        For i As Integer = 0 To lRegions.Count - 1
            ' Unmapped or disabled fields count as zero in both sums, so a partly configured
            ' invoice still balances on the fields that exist.
            If lFields(i) <> "" AndAlso AccPayGlobals.Globals.SPAP.Config.EnabledFields.IsEnabled(lFields(i)) Then
                If Not Region_GetRegionAndValue("FieldConstrain_NetValueOfGoodsExtraCharges", Regions, lFields(i), lRegions(i), lValues(i).Value, lFunctionMessage, False, True) Then lCancelConstraint = True
            Else
                lValues(i).Value = Decimal.Zero
            End If
        Next i

        If lCancelConstraint Then
            modDebug.log_debug("FieldConstrain_NetValueOfGoodsExtraCharges", "Aborting function: " & lFunctionMessage)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_NetValueOfGoodsExtraCharges because " & lFunctionMessage)
            End If
            ' On cancellation the enum's default value is returned instead of OK.
            Return Nothing
        End If

        Dim lValueOfGoods As Decimal
        ' Example: goods 1000.00 − discount 20.00 + charges 30.00 gives an expected net of
        ' 1010.00.
        lValueOfGoods = Math.Round(ValueOfGoods.Value - Discount.Value + ExtraCharges1.Value + ExtraCharges2.Value + ExtraCharges3.Value, 2)


        Dim lNetAmount As Decimal
        Dim lDifference As Decimal

        ' Example continued: nets 800.00 + 210.00 + 0 + 0 = 1010.00, so the difference is 0.
        lNetAmount = NetAmount1.Value + NetAmount2.Value + NetAmount3.Value + NetAmount4.Value

        ' The difference is rounded to two places before Abs, so sub-cent noise cannot exceed the
        ' tolerance on its own.
        lDifference = Math.Abs(Math.Round(lNetAmount - lValueOfGoods, 2))
        If lDifference > AccPayGlobals.Globals.SPAP.Config.gl_AllowedTolerance Then
            Dim lMessage As CLanguageTransformer = AccPayGlobals.gBooster.GetErrorPattern(33, "Netto weicht von Warenwert + NK ab: |1~A", AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(lDifference))
            ' On a mismatch all nine gathered fields are marked wrong, including those that look
            ' right. OK is still returned, so only the field states carry the failure.
            AccPayGlobals.gRegionMessages.Regions_State_Set(lRegions, Zendelor.AddIn.DRID.EState.EStateWrong, Zendelor.AddIn.DRID.EError.EErrorSpecial, lMessage)
        End If

        Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
    End Function

    ''' <summary>
    ''' Compares GrossAmount with goods value − discount + extra charges + the four tax amounts.
    ''' </summary>
    Friend Function FieldConstrain_GrossAmountValueOfGoodsExtraCharges(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EValidatingConstraintReturnValue
        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.ValueOfGoods.isEnabled Or Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.GrossAmount.isEnabled Then Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
        modDebug.log2Log("FieldConstrain_GrossAmountValueOfGoodsExtraCharges", "Start", SupportLogEventType.NoiseEvent)
        ' This Wrong value is returned only on cancellation. Unlike the other checks here, a
        ' cancelled gross check reports Wrong.
        Dim lConstraintReturnerValue As Zendelor.AddIn.EValidatingConstraintReturnValue = Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueWrong

        Dim lFunctionMessage As String = ""

        Const ECARGE_FIELDS = 10
        Dim lRegions(ECARGE_FIELDS - 1) As Zendelor.AddIn.DRID.Field
        Dim lValues() As BRAROZO.X4D.SPAP.Utils.DataWrapper(Of Decimal)

        Dim ExtraCharges1 As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharges2 As New Utils.DataWrapper(Of Decimal)
        Dim ExtraCharges3 As New Utils.DataWrapper(Of Decimal)
        Dim ValueOfGoods As New Utils.DataWrapper(Of Decimal)
        Dim Discount As New Utils.DataWrapper(Of Decimal)
        Dim GrossAmount As New Utils.DataWrapper(Of Decimal)
        Dim TaxAmount1 As New Utils.DataWrapper(Of Decimal), TaxAmount2 As New Utils.DataWrapper(Of Decimal), TaxAmount3 As New Utils.DataWrapper(Of Decimal), TaxAmount4 As New Utils.DataWrapper(Of Decimal)

        ' Ten fields in a fixed order, matched index for index by lValues.
        Dim lFields As String() = New String() {AccPayGlobals.gFieldMapping.ExtraCharges1, AccPayGlobals.gFieldMapping.ExtraCharges2, AccPayGlobals.gFieldMapping.ExtraCharges3, AccPayGlobals.gFieldMapping.ValueOfGoods, AccPayGlobals.gFieldMapping.Discount, AccPayGlobals.gFieldMapping.GrossAmount, AccPayGlobals.gFieldMapping.TaxAmount1, AccPayGlobals.gFieldMapping.TaxAmount2, AccPayGlobals.gFieldMapping.TaxAmount3, AccPayGlobals.gFieldMapping.TaxAmount4}
        lValues = {ExtraCharges1, ExtraCharges2, ExtraCharges3, ValueOfGoods, Discount, GrossAmount, TaxAmount1, TaxAmount2, TaxAmount3, TaxAmount4}

        Dim lCancelConstraint As Boolean = False

        For i = 0 To lRegions.Count - 1
            If lFields(i) <> "" AndAlso AccPayGlobals.Globals.SPAP.Config.EnabledFields.IsEnabled(lFields(i)) Then
                If Not Region_GetRegionAndValue("FieldConstrain_GrossAmountValueOfGoodsExtraCharges", Regions, lFields(i), lRegions(i), lValues(i).Value, lFunctionMessage, False, True) Then lCancelConstraint = True
            Else
                lValues(i).Value = Decimal.Zero
            End If
        Next i

        If lCancelConstraint = True Then
            modDebug.log_debug("FieldConstrain_GrossAmountValueOfGoodsExtraCharges", "Aborting function: " & lFunctionMessage)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_GrossAmountValueOfGoodsExtraCharges because " & lFunctionMessage)
            End If
            Return lConstraintReturnerValue
        End If


        Dim lValueOfGoods As Decimal
        ' The adjusted goods value is computed the same way as in the net check, and then the tax
        ' amounts are added.
        lValueOfGoods = Math.Round(ValueOfGoods.Value - Discount.Value + ExtraCharges1.Value + ExtraCharges2.Value + ExtraCharges3.Value, 2)

        'Prüfsumme = Warenwert - Abzug + NK + MwSt
        Dim lCheckSum As Decimal
        Dim lDifference As Decimal

        ' Example: goods 1000.00, no discount or charges, tax 190.00 gives a checksum of 1190.00.
        lCheckSum = lValueOfGoods + TaxAmount1.Value + TaxAmount2.Value + TaxAmount3.Value + TaxAmount4.Value

        ' Example continued: a gross amount of 1200.00 gives a difference of 10.00, which is
        ' flagged. 1190.00 gives 0.
        lDifference = Math.Abs(Math.Round(GrossAmount.Value - lCheckSum, 2))
        If lDifference > AccPayGlobals.Globals.SPAP.Config.gl_AllowedTolerance Then
            Dim lMessage As CLanguageTransformer = AccPayGlobals.gBooster.GetErrorPattern(37, "Brutto weicht von Netto + Mwst ab: |1~A", AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(lDifference))
            ' All ten fields are marked wrong and Wrong is returned, so the caller sees the
            ' failure as well as the fields.
            AccPayGlobals.gRegionMessages.Regions_State_Set(lRegions, Zendelor.AddIn.DRID.EState.EStateWrong, Zendelor.AddIn.DRID.EError.EErrorSpecial, lMessage)
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueWrong
        End If

        Return Zendelor.AddIn.EValidatingConstraintReturnValue.EValidatingConstraintReturnValueOK
    End Function

    ''' <summary>
    ''' Picks, from the rate list of the creditor (or debtor), a rate that fits the net and tax
    ''' amounts of tax set TaxSet, and writes it into that set's rate field.
    ''' </summary>
    Friend Function FieldConstrain_CalculateVatRate(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary, ByVal TaxSet As Integer) As Zendelor.AddIn.EGeneratingConstraintReturnValue

        modDebug.log2Log("FieldConstrain_CalculateVatRate", "Start", SupportLogEventType.NoiseEvent)
        Dim lFunctionMessage As String = ""
        Dim rNetAmount As Zendelor.AddIn.DRID.Field = Nothing
        Dim rTaxAmount As Zendelor.AddIn.DRID.Field = Nothing
        Dim rTaxRate As Zendelor.AddIn.DRID.Field = Nothing
        Dim rCreditorId As Zendelor.AddIn.DRID.Field = Nothing
        Dim rCompanyCode As Zendelor.AddIn.DRID.Field = Nothing
        Dim rCreditorSalesTax As Zendelor.AddIn.DRID.Field = Nothing

        Dim lCreditorId As String = ""
        Dim lCompanyCode As String = ""
        Dim lCreditorSalesTaxId As String = ""

        Dim CNetAmount As Decimal
        Dim CTaxAmount As Decimal
        Dim CTaxRate As Decimal
        Dim lCancelConstraint As Boolean = False
        Dim lCompanyCodeAvailable As Boolean = False

        Dim NetField As String = ""
        Dim TaxAmountField As String = ""
        Dim TaxRateField As String = ""

        ' TaxSet 1 to 4 selects the field triple. Any other value leaves NetField empty, and the
        ' next line returns 0.
        Select Case TaxSet
            Case 1
                NetField = AccPayGlobals.gFieldMapping.NetAmount1
                TaxAmountField = AccPayGlobals.gFieldMapping.TaxAmount1
                TaxRateField = AccPayGlobals.gFieldMapping.TaxRate1
            Case 2
                NetField = AccPayGlobals.gFieldMapping.NetAmount2
                TaxAmountField = AccPayGlobals.gFieldMapping.TaxAmount2
                TaxRateField = AccPayGlobals.gFieldMapping.TaxRate2
            Case 3
                NetField = AccPayGlobals.gFieldMapping.NetAmount3
                TaxAmountField = AccPayGlobals.gFieldMapping.TaxAmount3
                TaxRateField = AccPayGlobals.gFieldMapping.TaxRate3
            Case 4
                NetField = AccPayGlobals.gFieldMapping.NetAmount4
                TaxAmountField = AccPayGlobals.gFieldMapping.TaxAmount4
                TaxRateField = AccPayGlobals.gFieldMapping.TaxRate4
        End Select

        If NetField = "" OrElse Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.IsEnabled(NetField) Then Return 0

        ' Only these three reads can cancel. Failed reads of creditor id, sales tax id or company
        ' code do not.
        If Not Region_GetRegionAndValue("FieldConstrain_CalculateVatRate", Regions, NetField, rNetAmount, CNetAmount, lFunctionMessage, True, True) Then lCancelConstraint = True
        If Not Region_GetRegionAndValue("FieldConstrain_CalculateVatRate", Regions, TaxAmountField, rTaxAmount, CTaxAmount, lFunctionMessage, True, True) Then lCancelConstraint = True
        If Not Region_GetRegionAndValue("FieldConstrain_CalculateVatRate", Regions, TaxRateField, rTaxRate, CTaxRate, lFunctionMessage, True, True) Then lCancelConstraint = True

        'If the creditor masterdata could not be found, then we cannot calculate any taxrates. This might be deleted in the future.
        Region_GetRegionAndValue("FieldConstrain_CalculateVatRate", Regions, AccPayGlobals.gFieldMapping.CreditorId, rCreditorId, lCreditorId, lFunctionMessage)
        Region_GetRegionAndValue("FieldConstrain_CalculateVatRate", Regions, AccPayGlobals.gFieldMapping.CreditorSalesTaxId, rCreditorSalesTax, lCreditorSalesTaxId, lFunctionMessage)

        'A missing CompanyCode field should not stop the constraint.
        'In this case only the tax tables without any "company code" dependency will be considered for calculation.
        lCompanyCodeAvailable = Region_GetRegionAndValue("FieldConstrain_CalculateVatRate", Regions, AccPayGlobals.gFieldMapping.CompanyCode, rCompanyCode, lCompanyCode, lFunctionMessage)

        If lCancelConstraint = True Then
            modDebug.log_debug("FieldConstrain_CalculateVatRate", "Aborting function: " & lFunctionMessage)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_CalculateVatRate because " & lFunctionMessage)
            End If
            Return Nothing
        End If

        If lCompanyCodeAvailable = False Then
            modDebug.LogMessage("FieldConstrain_CalculateVatRate", "Field CompanyCode not available in field constraint! All checks are done without regard to the CompanyCode.", True)
        End If

        Dim FieldGroup() As Zendelor.AddIn.DRID.Field

        ReDim FieldGroup(2)
        FieldGroup(0) = rNetAmount
        FieldGroup(1) = rTaxAmount
        FieldGroup(2) = rTaxRate

        ' Sets 2 to 4 need a net amount of at least EStateWrong that is not zero, and a tax amount
        ' of at least EStateWrong. Set 1 continues even with a zero net amount or low-state
        ' fields.
        If TaxSet > 1 Then
            If rNetAmount.State < Zendelor.AddIn.DRID.EState.EStateWrong Then
                Return 0
            End If

            If CNetAmount = 0 Then
                Return 0
            End If

            If rTaxAmount.State < Zendelor.AddIn.DRID.EState.EStateWrong Then
                Return 0
            End If
        End If

        'The most common Tax field is beeing searched

        'First we get a list with the tax rates for this country/creditor/companycode combination
        Dim lTaxRates() As String

        ' The configured default country, not the creditor's country, decides which list is used.
        ' ToUpper makes "us" match as well.
        If AccPayGlobals.Globals.SPAP.Config.gl_Default_Country.ToUpper <> "US" Then
            lTaxRates = Utils.Document.GetCreditorTaxRates(lCreditorId, lCompanyCode, lCreditorSalesTaxId, True, True)
        Else
            lTaxRates = Utils.Document.GetDebtorTaxRates(lCreditorId, lCompanyCode, True, True)
        End If

        Dim dict As New Dictionary(Of String, Decimal)

        ' Then foreach TaxRate we check the difference against the allowed tolerance
        For Each val As String In lTaxRates
            ' Candidates must be invariant-culture numbers such as "19.0". A non-numeric string
            ' makes Convert.ToDecimal throw FormatException out of the function.
            Dim lConvertedTaxRate As Decimal = Convert.ToDecimal(val, CultureInfo.InvariantCulture)
            ' Example: net 200.00 with candidates "7" and "19" gives 14.00 and 38.00. With a tax
            ' amount of 38.00, only "19" is within tolerance.
            Dim lTaxAmountDeterminedByRate As Decimal = (CNetAmount * lConvertedTaxRate / 100)
            Dim lDifference As Double = Math.Abs(CTaxAmount - lTaxAmountDeterminedByRate)

            If lDifference <= AccPayGlobals.Globals.SPAP.Config.gl_AllowedTolerance Then
                ' Keys are the original strings, so a repeated string is kept once, but "19" and
                ' "19.0" stay separate entries.
                If Not dict.ContainsKey(val) Then
                    dict.Add(val, Math.Abs(CTaxAmount - lTaxAmountDeterminedByRate))
                End If
            End If
        Next


        ' A single match is written as the candidate's original text and marked relevant.
        If dict.Count = 1 Then
            'If one found, we use this. 
            AccPayGlobals.gRegionMessages.Region_Set_Always(rTaxRate, dict.Keys.First, Zendelor.AddIn.DRID.EState.EStateRelevant, Zendelor.AddIn.DRID.EError.EErrorNone, Nothing)
        ElseIf dict.Count > 1 Then
            'If multiple found, we use closest
            Dim LeastDifference As Decimal = Decimal.MaxValue
            Dim LeastRate As String = String.Empty

            For Each pair In dict
                ' The strict < keeps the first pair enumerated among equal differences. Example:
                ' set 1 with net 0 and tax 0 matches every candidate at difference 0, so the first
                ' one enumerated wins.
                If pair.Value < LeastDifference Then
                    LeastDifference = pair.Value
                    LeastRate = pair.Key
                End If
            Next

            If Not String.IsNullOrEmpty(LeastRate) Then
                AccPayGlobals.gRegionMessages.Region_Set_Always(rTaxRate, LeastRate, Zendelor.AddIn.DRID.EState.EStateRelevant, Zendelor.AddIn.DRID.EError.EErrorNone, Nothing)
            Else
                Return 0
            End If
        Else
            ' With no candidate in tolerance nothing is written and the rate field keeps its
            ' value. On the paths that do write a rate, control falls through to End Function,
            ' which returns the enum's default value.
            Return 0
        End If

    End Function

End Class
End Namespace
