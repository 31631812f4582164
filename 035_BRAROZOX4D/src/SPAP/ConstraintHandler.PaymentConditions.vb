' Checks the payment conditions of an invoice, which are two discount tiers and a net tier,
' against a reference date and the gross amount. It first fills in missing counterpart values: a
' target date from days, days from a target date, a discount amount from a percent, or a percent
' from an amount. It then checks the order and consistency of the values and marks the fields that
' fail. The four Calculate helpers share the same gate on the region currently in focus, which is
' resolved at the start. Without such a region they only fill empty targets; with one they never
' overwrite the focused field and recompute when a source is the focused field. The result is
' always Succeeded, and every outcome is carried on field states and messages.
Imports Zendelor.AddIn.DRID

Imports BRAROZO.X4D.SPAP.Utils.Convert
Imports BRAROZO.X4D.SPAP.Utils.Clean
Imports BRAROZO.X4D.SPAP.Utils.Verify
Imports BRAROZO.X4D.SPAP.Utils.VerifyCoordinates
Imports BRAROZO.X4D.SPAP.Utils.Calculate
Imports BRAROZO.X4D.SPAP.Utils.ErrorHandling
Imports BRAROZO.X4D.SPAP.Utils.Correct
Imports BRAROZO.X4D.SPAP.Utils.LineItem

Imports System

Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP

Partial Friend Class ConstraintHandler

    '-------------------------------------------------------------------------------
    ' Constraint: Prüft die Zahlungsbedingungen und setzt Feldstatus
    '-------------------------------------------------------------------------------
    Friend Function FieldConstrain_CheckPaymentConditions( _
     ByVal Result As RID _
     , ByVal Regions As RegionsDictionary _
     ) As Zendelor.AddIn.EGeneratingConstraintReturnValue

        Call log2Log("FieldConstrain_CheckPaymentConditions", "Start", SupportLogEventType.NoiseEvent)
        ' Shared slot for the string output of each Region_GetRegionAndValue call; the checks
        ' below use only the field references and typed values these calls return.
        Dim sDummy As String = ""

        ' The whole check runs only when the payment-target field group is enabled; otherwise no
        ' field is touched and Succeeded is returned.
        If (Globals.SPAP.Config.EnabledFields.GroupPaymentTarget.IsEnabled) Then

            ' Field references filled by the lookups below; every later calculation and check
            ' reads and writes Value.Text and State on these objects directly.
            Dim RegionGrosAmount As Zendelor.AddIn.DRID.Field = Nothing

            Dim RegionDate As Zendelor.AddIn.DRID.Field = Nothing

            Dim RegionDiscountPercent1 As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountTargetDate1 As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountTargetDays1 As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountAmount1 As Zendelor.AddIn.DRID.Field = Nothing

            Dim RegionDiscountPercent2 As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountTargetDate2 As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountTargetDays2 As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountAmount2 As Zendelor.AddIn.DRID.Field = Nothing

            Dim RegionDiscountTargetDateNet As Zendelor.AddIn.DRID.Field = Nothing
            Dim RegionDiscountTargetDaysNet As Zendelor.AddIn.DRID.Field = Nothing

            Dim sDues1Date As String = ""
            Dim sDues2Date As String = ""
            Dim sDuesNetDate As String = ""
            Dim sDocumentDate As String = ""

            ' Tier flags start as empty and flip to False once any field of that tier holds text
            ' after cleaning; they gate both the calculations and the completeness messages.
            Dim bEmptyDues1 As Boolean = True
            Dim bEmptyDues2 As Boolean = True
            Dim bEmptyDuesNet As Boolean = True

            ' Receive the typed values from the lookups; the checks below work on field text and
            ' state instead of these variables.
            Dim dGrosAmount As Decimal
            Dim dDiscountPercent1 As Decimal
            Dim dDiscountPercent2 As Decimal
            Dim dDiscountTargetDays1 As Decimal
            Dim dDiscountTargetDays2 As Decimal
            Dim dDiscountTargetDaysNet As Decimal
            Dim dDiscountAmount1 As Decimal
            Dim dDiscountAmount2 As Decimal

            Dim RegionValidationRange As Zendelor.AddIn.DRID.Field

            Dim verificationregionname As String
            ' The name from GetCurrentRegionName is resolved to a field in Result and passed to
            ' every Calculate helper as the region in focus.
            verificationregionname = GetCurrentRegionName(False)

            If verificationregionname <> "" Then
                Try
                    ' A name that Result.Regions cannot resolve throws, and the catch turns that
                    ' into Nothing, which the helpers treat as no region in focus.
                    RegionValidationRange = Result.Regions(verificationregionname).ToField()
                Catch ex As Exception
                    RegionValidationRange = Nothing
                End Try
            Else
                RegionValidationRange = Nothing
            End If

            'hier prüfung ob wert im feld ist. 
            Dim all_fine As Boolean = False
            ' Each lookup's Boolean result only sets all_fine, and execution continues either way,
            ' so one failed lookup does not stop the remaining lookups.
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.GrossAmount, RegionGrosAmount, _
             dGrosAmount, sDummy, False, True) Then all_fine = True

            ' The reference date for all date and days arithmetic is either the scan date or the
            ' document date, depending on configuration; both paths fill the same RegionDate.
            If Globals.SPAP.Config.gl_XValuta_ScanDateAsReference = True Then
                'wenn auf Scandatum als Referenzdatum umgeschaltet wird
                If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.ScanDate, RegionDate, sDocumentDate, sDummy) Then _
                 all_fine = True
            Else
                If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.DocumentDate, RegionDate, sDocumentDate, sDummy) Then _
                 all_fine = True
            End If

            ' Percent and days lookups pass True as the sixth argument, while the amount lookups
            ' pass False; all of them pass True as the seventh.
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget1Percent, RegionDiscountPercent1, dDiscountPercent1, sDummy, True, True) Then all_fine = True
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget2Percent, RegionDiscountPercent2, dDiscountPercent2, sDummy, True, True) Then all_fine = True

            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget1Days, RegionDiscountTargetDays1, dDiscountTargetDays1, sDummy, True, True) Then all_fine = True
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget2Days, RegionDiscountTargetDays2, dDiscountTargetDays2, sDummy, True, True) Then all_fine = True
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTargetNetDays, RegionDiscountTargetDaysNet, dDiscountTargetDaysNet, sDummy, True, True) Then all_fine = True

            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget1Amount, RegionDiscountAmount1, dDiscountAmount1, sDummy, False, True) Then all_fine = True
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget2Amount, RegionDiscountAmount2, dDiscountAmount2, sDummy, False, True) Then all_fine = True

            ' The three target dates use the shorter overload, which fills a string rather than a
            ' decimal.
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget1Date, RegionDiscountTargetDate1, sDues1Date, sDummy) Then all_fine = True
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTarget2Date, RegionDiscountTargetDate2, sDues2Date, sDummy) Then all_fine = True
            If Not Region_GetRegionAndValue("FieldConstrain_CheckPaymentConditions", Regions, gFieldMapping.PaymentTargetNetDate, RegionDiscountTargetDateNet, sDuesNetDate, sDummy) Then all_fine = True

            ' Only a reference date whose state is at least eState_Erkannt allows the checks below.
            ' Otherwise the method returns before any field is cleaned, calculated or flagged.
            If RegionDate.State < Zendelor.AddIn.DRID.EState.eState_Erkannt Then Return Zendelor.AddIn.EGeneratingConstraintReturnValue.Succeeded

            ' Every payment field goes through CleanConstrain before the emptiness tests and
            ' calculations read its text; the gross amount and the reference date are not passed.
            Call CleanConstrain(RegionDiscountAmount1)
            Call CleanConstrain(RegionDiscountTargetDate1)
            Call CleanConstrain(RegionDiscountPercent1)
            Call CleanConstrain(RegionDiscountTargetDays1)

            Call CleanConstrain(RegionDiscountAmount2)
            Call CleanConstrain(RegionDiscountTargetDate2)
            Call CleanConstrain(RegionDiscountPercent2)
            Call CleanConstrain(RegionDiscountTargetDays2)

            Call CleanConstrain(RegionDiscountTargetDateNet)
            Call CleanConstrain(RegionDiscountTargetDaysNet)

            ' Collects the result of every order and consistency check; it is read only to decide
            ' whether the completeness messages below are set.
            Dim bOk As Boolean = True


            ' A tier counts as used as soon as any one of its fields has text. For example, only a
            ' percent of 2 in tier 1 makes bEmptyDues1 False, which enables the tier 1
            ' calculations and later the completeness check.
            If RegionDiscountAmount1.Value.Text <> "" Or _
                     RegionDiscountPercent1.Value.Text <> "" Or _
                     RegionDiscountTargetDays1.Value.Text <> "" Or _
                     RegionDiscountTargetDate1.Value.Text <> "" Then
                bEmptyDues1 = False
            End If

            If RegionDiscountAmount2.Value.Text <> "" Or _
                                 RegionDiscountPercent2.Value.Text <> "" Or _
                                 RegionDiscountTargetDays2.Value.Text <> "" Or _
                                 RegionDiscountTargetDate2.Value.Text <> "" Then
                bEmptyDues2 = False
            End If

            ' The net tier has only a days field and a date field, so it has no amount or percent
            ' counterpart.
            If RegionDiscountTargetDaysNet.Value.Text <> "" Or _
                     RegionDiscountTargetDateNet.Value.Text <> "" Then
                bEmptyDuesNet = False
            End If


            ' Date from days runs before days from date. With no region in focus, days 14 and an
            ' empty date, the first call fills the date; the second then sees days not empty and
            ' leaves them. Amount from percent runs before percent from amount in the same way.
            If bEmptyDues1 = False Then
                Call CalculateDateFromDays(RegionDate, RegionDiscountTargetDays1, RegionDiscountTargetDate1, RegionValidationRange)
                Call CalculateDaysFromDates(RegionDate, RegionDiscountTargetDate1, RegionDiscountTargetDays1, RegionValidationRange)
                Call CalculateAmountFromGrosProcent(RegionGrosAmount, RegionDiscountPercent1, RegionDiscountAmount1, RegionValidationRange)
                Call CalculatePercentFromGrosAmount(RegionGrosAmount, RegionDiscountAmount1, RegionDiscountPercent1, RegionValidationRange)
            End If

            If bEmptyDues2 = False Then
                Call CalculateDateFromDays(RegionDate, RegionDiscountTargetDays2, RegionDiscountTargetDate2, RegionValidationRange)
                Call CalculateDaysFromDates(RegionDate, RegionDiscountTargetDate2, RegionDiscountTargetDays2, RegionValidationRange)
                Call CalculateAmountFromGrosProcent(RegionGrosAmount, RegionDiscountPercent2, RegionDiscountAmount2, RegionValidationRange)
                Call CalculatePercentFromGrosAmount(RegionGrosAmount, RegionDiscountAmount2, RegionDiscountPercent2, RegionValidationRange)
            End If

            ' Only the date and days pair is calculated for the net tier.
            If bEmptyDuesNet = False Then
                Call CalculateDateFromDays(RegionDate, RegionDiscountTargetDaysNet, RegionDiscountTargetDateNet, RegionValidationRange)
                Call CalculateDaysFromDates(RegionDate, RegionDiscountTargetDateNet, RegionDiscountTargetDaysNet, RegionValidationRange)
            End If

            ' The six date comparisons run only when the reference date and all three target dates
            ' are at least eState_Erkannt, so one unrecognised target date skips them all. Against
            ' the reference date only the target is marked (False, True), so the reference date
            ' itself is never flagged here.
            If (RegionDate.State >= EState.eState_Erkannt) And (RegionDiscountTargetDate1.State >= EState.eState_Erkannt) And (RegionDiscountTargetDate2.State >= EState.eState_Erkannt) And (RegionDiscountTargetDateNet.State >= EState.eState_Erkannt) Then
                If Not IsDate1LessThanDate2(RegionDate, RegionDiscountTargetDate1, gBooster.GetErrorPattern(38, "Rechnungsdatum liegt nach Zahlungsziel 1", ""), False, True) Then bOk = False
                If Not IsDate1LessThanDate2(RegionDate, RegionDiscountTargetDate2, gBooster.GetErrorPattern(39, "Rechnungsdatum liegt nach Zahlungsziel 2", ""), False, True) Then bOk = False
                If Not IsDate1LessThanDate2(RegionDate, RegionDiscountTargetDateNet, gBooster.GetErrorPattern(40, "Rechnungsdatum liegt nach Nettozahlungsziel", ""), False, True) Then bOk = False

                ' Comparisons between two targets mark both fields, because either of them may be
                ' the wrong one.
                If Not IsDate1LessThanDate2(RegionDiscountTargetDate1, RegionDiscountTargetDate2, gBooster.GetErrorPattern(41, "Zahlungsziel 1 liegt nach Zahlungsziel 2", ""), True, True) Then bOk = False

                If Not IsDate1LessThanDate2(RegionDiscountTargetDate1, RegionDiscountTargetDateNet, gBooster.GetErrorPattern(42, "Zahlungsziel 1 liegt nach Nettozahlungsziel", ""), True, True) Then bOk = False
                If Not IsDate1LessThanDate2(RegionDiscountTargetDate2, RegionDiscountTargetDateNet, gBooster.GetErrorPattern(43, "Zahlungsziel 2 liegt nach Nettozahlungsziel", ""), True, True) Then bOk = False
            End If

            If (RegionDiscountTargetDays1.State >= EState.eState_Erkannt) And (RegionDiscountTargetDays2.State >= EState.eState_Erkannt) And (RegionDiscountTargetDaysNet.State >= EState.eState_Erkannt) Then
                ' Enforces days 1, then days 2, then net days, using the same pairwise pattern as
                ' the dates; these checks run only when all three days fields are at least
                ' eState_Erkannt.
                If Not IsDecimalValue1LessThanValue2(RegionDiscountTargetDays1, RegionDiscountTargetDays2, gBooster.GetErrorPattern(44, "Tage 1 ist mehr als Tage 2", ""), True, True) Then bOk = False
                If Not IsDecimalValue1LessThanValue2(RegionDiscountTargetDays1, RegionDiscountTargetDaysNet, gBooster.GetErrorPattern(45, "Tage 1 ist mehr als Nettotage", ""), True, True) Then bOk = False
                If Not IsDecimalValue1LessThanValue2(RegionDiscountTargetDays2, RegionDiscountTargetDaysNet, gBooster.GetErrorPattern(46, "Tage 2 ist mehr als Nettotage", ""), True, True) Then bOk = False
            End If

            If (RegionDiscountPercent1.State >= EState.eState_Erkannt) And (RegionDiscountPercent2.State >= EState.eState_Erkannt) Then
                ' Percent 2 is passed first, so the check requires percent 2 not to exceed percent
                ' 1, which matches the message that percent 1 is smaller than percent 2.
                If Not IsDecimalValue1LessThanValue2(RegionDiscountPercent2, RegionDiscountPercent1, gBooster.GetErrorPattern(47, "Prozent 1 ist kleiner als Prozent 2", ""), True, True) Then bOk = False
            End If

            If (RegionDiscountAmount1.State >= EState.eState_Erkannt) And (RegionDiscountAmount2.State >= EState.eState_Erkannt) Then
                ' Arguments are swapped in the same way: discount amount 2 must not exceed
                ' discount amount 1.
                If Not IsDecimalValue1LessThanValue2(RegionDiscountAmount2, RegionDiscountAmount1, gBooster.GetErrorPattern(48, "Skontobetrag 1 ist kleiner als Skontobetrag 2", ""), True, True) Then bOk = False
            End If

            If (RegionDiscountAmount1.State >= EState.eState_Erkannt) And (RegionDiscountAmount2.State >= EState.eState_Erkannt) And (RegionGrosAmount.State >= EState.eState_Erkannt) Then
                ' Each discount amount is compared with the gross amount; the last flag is False
                ' here, where the other comparisons pass True.
                If Not IsDecimalValue1LessThanValue2(RegionDiscountAmount1, RegionGrosAmount, gBooster.GetErrorPattern(49, "Skontobetrag 1 ist größer als Brutto", ""), True, False) Then bOk = False
                If Not IsDecimalValue1LessThanValue2(RegionDiscountAmount2, RegionGrosAmount, gBooster.GetErrorPattern(50, "Skontobetrag 2 ist größer als Brutto", ""), True, False) Then bOk = False
            End If

            If (RegionDiscountAmount1.State >= EState.eState_Erkannt) And (RegionDiscountPercent1.State >= EState.eState_Erkannt) And (RegionGrosAmount.State >= EState.eState_Erkannt) Then
                ' Checks that gross amount, percent and amount of tier 1 agree, passing the fixed
                ' value 0.02D, and only when all three are at least eState_Erkannt.
                If Not IsBaseValueProcentDiscount(RegionGrosAmount, RegionDiscountPercent1, RegionDiscountAmount1, 0.02D, True) Then bOk = False
            End If

            If (RegionDiscountAmount2.State >= EState.eState_Erkannt) And (RegionDiscountPercent2.State >= EState.eState_Erkannt) And (RegionGrosAmount.State >= EState.eState_Erkannt) Then
                ' Same consistency check for tier 2 with the same fixed value.
                If Not IsBaseValueProcentDiscount(RegionGrosAmount, RegionDiscountPercent2, RegionDiscountAmount2, 0.02D, True) Then bOk = False
            End If


            ' Completeness messages are set only when every order and consistency check passed.
            ' Within a used tier, each field still empty after the calculations gets that tier's
            ' message. For example, tier 1 with only a percent and a gross amount gets an amount
            ' calculated, but its days and date stay empty and are both flagged.
            If bOk Then
                Dim gbmsg As CLanguageTransformer
                If bEmptyDues1 = False Then
                    gbmsg = gBooster.GetErrorPattern(51, "Regionen von Zahlungsziel 1 dürfen nicht leer sein", "")

                    ' One message object is shared by all four fields of the tier;
                    ' SetContrainMessageIfEmpty receives it together with riConstraintFailed.
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountTargetDate1, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountTargetDays1, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountAmount1, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountPercent1, EError.riConstraintFailed)

                End If
                If bEmptyDues2 = False Then
                    gbmsg = gBooster.GetErrorPattern(52, "Regionen von Zahlungsziel 2 dürfen nicht leer sein", "")

                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountTargetDate2, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountTargetDays2, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountAmount2, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountPercent2, EError.riConstraintFailed)

                End If


                If bEmptyDuesNet = False Then
                    ' The net tier checks only its date and days fields.
                    gbmsg = gBooster.GetErrorPattern(53, "Regionen von Zahlungsziel Netto dürfen nicht leer sein", "")

                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountTargetDateNet, EError.riConstraintFailed)
                    SetContrainMessageIfEmpty(gbmsg, RegionDiscountTargetDaysNet, EError.riConstraintFailed)

                End If

            End If

        End If

        ' Both this return and the early return on an unrecognised reference date give Succeeded,
        ' so callers must read field states to see failures.
        Return Zendelor.AddIn.EGeneratingConstraintReturnValue.Succeeded

    End Function

    '-------------------------------------------------------------------------------
    ' Berechnet das Zahlungsziel aus Rechnungsdatum und Tagen
    '-------------------------------------------------------------------------------
    Private Sub CalculateDateFromDays( _
     ByVal oInvoiceDate As Zendelor.AddIn.DRID.Field _
     , ByVal oDays As Zendelor.AddIn.DRID.Field _
     , ByVal oVDate As Zendelor.AddIn.DRID.Field _
     , ByVal oCurrentRegion As Zendelor.AddIn.DRID.Field _
     )

        ' Fills the target date from the reference date plus days. The first gate skips the work
        ' when the target date is itself the region in focus, so an entry the user is making there
        ' is never overwritten.
        Try
            Dim bCalculate As Boolean = False
            If oCurrentRegion Is Nothing Then
                bCalculate = True
            ElseIf oVDate.Name <> oCurrentRegion.Name Then
                bCalculate = True
            End If

            If bCalculate Then
                bCalculate = False
                ' With no region in focus, the date is calculated only when both sources are
                ' recognised and non-empty and the target is still empty.
                If oCurrentRegion Is Nothing Then
                    If oInvoiceDate.State >= EState.eState_Erkannt And oInvoiceDate.Value.Text <> "" And _
                     oDays.State >= EState.eState_Erkannt And oDays.Value.Text <> "" And _
                     oVDate.Value.Text = "" Then
                        bCalculate = True
                    End If
                ElseIf oInvoiceDate.State >= EState.eState_Erkannt And oInvoiceDate.Value.Text <> "" And _
                 oDays.State >= EState.eState_Erkannt And oDays.Value.Text <> "" And _
                 (oVDate.Value.Text = "" Or (oInvoiceDate.Name = oCurrentRegion.Name Or oDays.Name = oCurrentRegion.Name)) Then
                    ' With a region in focus, a filled target is also recalculated when the
                    ' reference date or the days field is the focused one, so editing a source
                    ' refreshes the date.
                    bCalculate = True
                    ' When the focus is on the reference date, the target date has a position on
                    ' the page and days has none, the date is kept. CalculateDaysFromDates then
                    ' recalculates the days from it, because its mirrored exception does not
                    ' apply.
                    If oCurrentRegion.Name = oInvoiceDate.Name And Not oVDate.BoundingBox.IsEmpty And oDays.BoundingBox.IsEmpty Then
                        bCalculate = False
                    End If
                End If

                If bCalculate Then
                    ' The reference date text is converted through VariantFromDate and then
                    ' DateAdd adds whole days. For example, 1 March plus 14 gives 15 March. Days
                    ' text that CInt cannot convert throws and is rethrown by the catch below.
                    Dim sInvoiceDate As String = CStr(CoreApplication.Utilities.VariantFromDate(oInvoiceDate.Value.Text))
                    oVDate.Value.Text = CoreApplication.Utilities.DateFromVariant(DateAdd("d", CInt(oDays.Value.Text), sInvoiceDate))
                End If
            End If

        Catch ex As Exception
            ' Failures are rethrown as ApplicationException with the original as inner exception;
            ' when the original already has an inner exception, the stack trace is appended to the
            ' message.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            End If
            Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    ' Berechnet die Tage aus Rechnungsdatum und Zahlungsziel
    '-------------------------------------------------------------------------------
    Private Sub CalculateDaysFromDates( _
     ByVal oInvoiceDate As Zendelor.AddIn.DRID.Field _
     , ByVal oVDate As Zendelor.AddIn.DRID.Field _
     , ByVal oDays As Zendelor.AddIn.DRID.Field _
     , ByVal oCurrentRegion As Zendelor.AddIn.DRID.Field _
     )

        ' Mirror of CalculateDateFromDays. It writes the days between the reference date and the
        ' target date, and skips when the days field is the region in focus.
        Try
            Dim bCalculate As Boolean = False
            If oCurrentRegion Is Nothing Then
                bCalculate = True
            ElseIf oDays.Name <> oCurrentRegion.Name Then
                bCalculate = True
            End If

            If bCalculate Then
                bCalculate = False
                ' With no region in focus, days are filled only when they are empty and both dates
                ' are recognised and non-empty.
                If oCurrentRegion Is Nothing Then
                    If oInvoiceDate.State >= EState.eState_Erkannt And oInvoiceDate.Value.Text <> "" And _
                     oVDate.State >= EState.eState_Erkannt And oVDate.Value.Text <> "" And _
                     oDays.Value.Text = "" Then
                        bCalculate = True
                    End If
                ElseIf oInvoiceDate.State >= EState.eState_Erkannt And oInvoiceDate.Value.Text <> "" And _
                 oVDate.State >= EState.eState_Erkannt And oVDate.Value.Text <> "" And _
                 (oDays.Value.Text = "" Or (oInvoiceDate.Name = oCurrentRegion.Name Or oVDate.Name = oCurrentRegion.Name)) Then
                    ' With a region in focus, filled days are also recalculated when the reference
                    ' date or the target date is the focused region.
                    bCalculate = True
                    ' When the focus is on the reference date, days have a position on the page
                    ' and the target date has none, the days are kept. In that case
                    ' CalculateDateFromDays, which runs first, will already have recomputed the
                    ' date.
                    If oCurrentRegion.Name = oInvoiceDate.Name And Not oDays.BoundingBox.IsEmpty And oVDate.BoundingBox.IsEmpty Then
                        bCalculate = False
                    End If
                End If

                If bCalculate Then
                    Dim sInvoiceDate As String = CStr(CoreApplication.Utilities.VariantFromDate(oInvoiceDate.Value.Text))
                    Dim sVDate As String = CStr(CoreApplication.Utilities.VariantFromDate(oVDate.Value.Text))
                    ' DateDiff counts from the reference date to the target, so 1 March to 31
                    ' March gives 30. A target before the reference date gives a negative count,
                    ' which the days checks later compare as it stands.
                    oDays.Value.Text = CStr(DateDiff("d", sInvoiceDate, sVDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1))
                End If
            End If

        Catch ex As Exception
            ' Same wrapping of failures into ApplicationException as in the other helpers.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            End If
            Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    ' Berechnet den Skontobetrag aus Bruttobetrag und Prozent
    '-------------------------------------------------------------------------------
    Private Sub CalculateAmountFromGrosProcent( _
     ByVal oGrosAmount As Zendelor.AddIn.DRID.Field _
     , ByVal oPercent As Zendelor.AddIn.DRID.Field _
     , ByVal oAmount As Zendelor.AddIn.DRID.Field _
     , ByVal oCurrentRegion As Zendelor.AddIn.DRID.Field _
     )

        ' Fills the discount amount from the gross amount and the percent, using the same focus
        ' gate keyed on the amount field.
        Try
            Dim bCalculate As Boolean = False
            If oCurrentRegion Is Nothing Then
                bCalculate = True
            ElseIf oAmount.Name <> oCurrentRegion.Name Then
                bCalculate = True
            End If

            If bCalculate Then
                bCalculate = False
                ' With no region in focus, only an empty amount is filled, and only from a
                ' recognised, non-empty gross amount and percent.
                If oCurrentRegion Is Nothing Then
                    If oGrosAmount.State >= EState.eState_Erkannt And oGrosAmount.Value.Text <> "" And _
                     oPercent.State >= EState.eState_Erkannt And oPercent.Value.Text <> "" And _
                     oAmount.Value.Text = "" Then
                        bCalculate = True
                    End If
                ElseIf oGrosAmount.State >= EState.eState_Erkannt And oGrosAmount.Value.Text <> "" And _
                 oPercent.State >= EState.eState_Erkannt And oPercent.Value.Text <> "" And _
                 (oAmount.Value.Text = "" Or (oGrosAmount.Name = oCurrentRegion.Name Or oPercent.Name = oCurrentRegion.Name)) Then
                    ' With a region in focus, an existing amount is recalculated when the gross
                    ' amount or the percent is the focused region.
                    bCalculate = True
                    ' When the focus is on the gross amount, the amount has a position on the page
                    ' and the percent has none, the amount is kept. CalculatePercentFromGrosAmount
                    ' then derives the percent from it instead.
                    If oCurrentRegion.Name = oGrosAmount.Name And Not oAmount.BoundingBox.IsEmpty And oPercent.BoundingBox.IsEmpty Then
                        bCalculate = False
                    End If
                End If

                If bCalculate Then
                    Dim dGros As Decimal = CDec(CoreApplication.Utilities.VariantFromAmount(oGrosAmount.Value.Text))
                    Dim dPercent As Decimal = CDec(CoreApplication.Utilities.VariantFromDecimal(oPercent.Value.Text))
                    ' Amount equals gross times percent over 100, rounded to two places with
                    ' Decimal rounding (midpoint to even). For example, 1190.00 at 2 gives 23.80,
                    ' which is then formatted through AmountFromVariant.
                    oAmount.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDbl(Math.Round(dGros * (dPercent / 100D), 2)))
                End If
            End If

        Catch ex As Exception
            ' Same wrapping of failures into ApplicationException as in the other helpers.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            End If
            Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    ' Berechnet den Prozentsatz aus Bruttobetrag und Skontobetrag
    '-------------------------------------------------------------------------------
    Private Sub CalculatePercentFromGrosAmount( _
     ByVal oGrosAmount As Zendelor.AddIn.DRID.Field _
     , ByVal oAmount As Zendelor.AddIn.DRID.Field _
     , ByVal oPercent As Zendelor.AddIn.DRID.Field _
     , ByVal oCurrentRegion As Zendelor.AddIn.DRID.Field _
     )

        ' Fills the percent from the gross amount and the discount amount, using the same focus
        ' gate keyed on the percent field.
        Try
            Dim bCalculate As Boolean = False
            If oCurrentRegion Is Nothing Then
                bCalculate = True
            ElseIf oPercent.Name <> oCurrentRegion.Name Then
                bCalculate = True
            End If

            If bCalculate Then
                bCalculate = False
                ' With no region in focus, only an empty percent is filled, and only from a
                ' recognised, non-empty gross amount and discount amount.
                If oCurrentRegion Is Nothing Then
                    If oGrosAmount.State >= EState.eState_Erkannt And oGrosAmount.Value.Text <> "" And _
                     oAmount.State >= EState.eState_Erkannt And oAmount.Value.Text <> "" And _
                     oPercent.Value.Text = "" Then
                        bCalculate = True
                    End If
                ElseIf oGrosAmount.State >= EState.eState_Erkannt And oGrosAmount.Value.Text <> "" And _
                 oAmount.State >= EState.eState_Erkannt And oAmount.Value.Text <> "" And _
                 (oPercent.Value.Text = "" Or (oGrosAmount.Name = oCurrentRegion.Name Or oAmount.Name = oCurrentRegion.Name)) Then
                    ' With a region in focus, an existing percent is recalculated when the gross
                    ' amount or the discount amount is the focused region.
                    bCalculate = True
                    ' When the focus is on the gross amount, the percent has a position on the
                    ' page and the amount has none, the percent is kept, mirroring the exception
                    ' in CalculateAmountFromGrosProcent.
                    If oCurrentRegion.Name = oGrosAmount.Name And Not oPercent.BoundingBox.IsEmpty And oAmount.BoundingBox.IsEmpty Then
                        bCalculate = False
                    End If
                End If

                If bCalculate Then
                    Dim dGros As Decimal = CDec(CoreApplication.Utilities.VariantFromAmount(oGrosAmount.Value.Text))
                    Dim dAmount As Decimal = CDec(CoreApplication.Utilities.VariantFromAmount(oAmount.Value.Text))
                    ' Percent equals amount over gross times 100, rounded to three places. For
                    ' example, 23.80 of 1190.00 gives 2.000. A gross amount of zero makes the
                    ' Decimal division throw, and the catch below rethrows that.
                    oPercent.Value.Text = CoreApplication.Utilities.DecimalFromVariant(CDbl(Math.Round((dAmount / dGros) * 100D, 3)), 0)
                End If
            End If

        Catch ex As Exception
            ' Same wrapping of failures into ApplicationException as in the other helpers.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            End If
            Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try

    End Sub

    '-------------------------------------------------------------------------------
    ' Prüft, ob Datum 1 nicht nach Datum 2 liegt, und setzt ggf. Feldstatus
    '-------------------------------------------------------------------------------
    Private Function IsDate1LessThanDate2( _
     ByVal oDate1 As Zendelor.AddIn.DRID.Field _
     , ByVal oDate2 As Zendelor.AddIn.DRID.Field _
     , ByVal Msg As CLanguageTransformer _
     , ByVal bError1 As Boolean _
     , ByVal bError2 As Boolean _
     ) As Boolean

        Try
            ' The result stays True when either date is empty, so missing dates never count as an
            ' order violation.
            IsDate1LessThanDate2 = True
            If Len(oDate1.Value.Text) > 0 And Len(oDate2.Value.Text) > 0 Then
                Dim sDate1 As String = CStr(CoreApplication.Utilities.VariantFromDate(oDate1.Value.Text))
                Dim sDate2 As String = CStr(CoreApplication.Utilities.VariantFromDate(oDate2.Value.Text))
                ' DateDiff below zero means date 1 lies after date 2, while equal dates pass. For
                ' example, 10 March against 5 March gives -5 and fails.
                If DateDiff("d", sDate1, sDate2, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) < 0 Then
                    IsDate1LessThanDate2 = False
                    ' The Boolean flags choose which side is marked. Each marked field gets
                    ' eState_Erkannt with riConstraintFailed and the given message through
                    ' gRegionMessages.
                    If bError1 Then
                        gRegionMessages.Region_State_Set(oDate1, EState.eState_Erkannt, EError.riConstraintFailed, Msg)
                    End If
                    If bError2 Then
                        gRegionMessages.Region_State_Set(oDate2, EState.eState_Erkannt, EError.riConstraintFailed, Msg)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Same wrapping of failures into ApplicationException as in the calculation helpers.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            End If
            Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
        End Try

    End Function

End Class
End Namespace
