' Implements three field constraints of the ConstraintHandler class. The first checks one tax
' set's tax amount against net amount times rate and against the rates allowed for the creditor.
' The second checks the gross amount against the sum of all net and tax amounts. The third fills
' position text, article number and quantity unit from a position-data row found by creditor,
' order number and item. Each reads fields through Region_GetRegionAndValue, which shares one
' sLanguageToken. If a required region is missing, each logs and exits, or throws when
' RaiseErrorOnMissingRegionInFieldConstrain is set. Failed checks mark fields through
' gRegionMessages.Region_State_Set with a gBooster error pattern.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.Constants
Imports System.Runtime.InteropServices
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DRID.Constants
Imports Zendelor.AddIn.Xml
Imports Zendelor.AddIn.DCore
Imports BRAROZO.X4D.SPAP.Utils
Namespace SPAP
Partial Friend Class ConstraintHandler


    ''' <summary>
    ''' Checks one of four tax sets, chosen by TaxSet. It returns DoNothing when the set's net field
    ''' is not enabled, and otherwise the 0 assigned below. Problems are reported by setting field
    ''' states, not through the return value.
    ''' </summary>
    Friend Function FieldConstrain_CheckNetVat(ByVal Result As _
    RID, ByVal Regions As RegionsDictionary, ByVal TaxSet As Integer) As EGeneratingConstraintReturnValue
        ' Assigning the function name makes every later Exit Function return 0. Only the
        ' enablement check below returns DoNothing instead.
        FieldConstrain_CheckNetVat = 0 'EGeneratingConstraintReturnValue_NoResult

        log2Log("FieldConstrain_CheckNetVat", "Start", SupportLogEventType.NoiseEvent)

        Dim sLanguageToken As String = ""
        Dim regCreditorID As Field = Nothing
        Dim regNetAmount As Field = Nothing
        Dim regVat As Field = Nothing
        Dim regVatRate As Field = Nothing
        Dim regCompanyCode As Field = Nothing

        Dim sCreditorID As String = ""
        Dim sCompanyCode As String = ""

        Dim bCreditorIDOK As Boolean = False
        Dim bAllRegionsAvailable As Boolean = True

        Dim NetAmountFieldName As String = ""
        Dim TaxAmountFieldName As String = ""
        Dim TaxRateFieldName As String = ""

        ' A TaxSet outside 1 to 4 matches no case and leaves all three names empty. The empty net
        ' name is then caught by the enablement test below.
        Select Case TaxSet
            Case 1
                NetAmountFieldName = gFieldMapping.NetAmount1
                TaxAmountFieldName = gFieldMapping.TaxAmount1
                TaxRateFieldName = gFieldMapping.TaxRate1
            Case 2
                NetAmountFieldName = gFieldMapping.NetAmount2
                TaxAmountFieldName = gFieldMapping.TaxAmount2
                TaxRateFieldName = gFieldMapping.TaxRate2
            Case 3
                NetAmountFieldName = gFieldMapping.NetAmount3
                TaxAmountFieldName = gFieldMapping.TaxAmount3
                TaxRateFieldName = gFieldMapping.TaxRate3
            Case 4
                NetAmountFieldName = gFieldMapping.NetAmount4
                TaxAmountFieldName = gFieldMapping.TaxAmount4
                TaxRateFieldName = gFieldMapping.TaxRate4
        End Select

        ' Only the net field of the set is tested for enablement. The tax amount and rate names
        ' are looked up whatever their enablement.
        If NetAmountFieldName = "" OrElse Not Globals.SPAP.Config.EnabledFields.IsEnabled(NetAmountFieldName) Then
            'Add In Fields that have to be checked MUST be enabled
            Return EGeneratingConstraintReturnValue.DoNothing
        End If


        'CreditorID
        If Not Region_GetRegionAndValue("FieldConstrain_CheckNetVat", Regions, gFieldMapping.CreditorId, regCreditorID, sCreditorID, sLanguageToken) Then Exit Function


        'Netto
        Dim dNetAmount As Decimal
        ' A missing net, tax or rate region only clears bAllRegionsAvailable, so all three lookups
        ' and the company-code lookup run before the one shared abort below.
        If Not Region_GetRegionAndValue("FieldConstrain_CheckNetVat", Regions, NetAmountFieldName, regNetAmount, dNetAmount, sLanguageToken, True, True) Then
            bAllRegionsAvailable = False
        End If

        'MWSt.
        Dim dVat As Decimal
        If Not Region_GetRegionAndValue("FieldConstrain_CheckNetVat", Regions, TaxAmountFieldName, regVat, dVat, sLanguageToken, True, True) Then
            bAllRegionsAvailable = False
        End If

        'MWSt.
        Dim dVatRate As Decimal
        If Not Region_GetRegionAndValue("FieldConstrain_CheckNetVat", Regions, TaxRateFieldName, regVatRate, dVatRate, sLanguageToken, True, True) Then
            bAllRegionsAvailable = False
        End If

        'Company Code
        bCreditorIDOK = Region_GetRegionAndValue("FieldConstrain_CheckNetVat", Regions, gFieldMapping.CompanyCode, regCompanyCode, sCompanyCode, sLanguageToken)

        ' Any missing amount or rate region ends the check. It throws only when
        ' RaiseErrorOnMissingRegionInFieldConstrain is set, and otherwise returns 0 with nothing
        ' flagged.
        If Not bAllRegionsAvailable Then

            log_debug("FieldConstrain_CheckNetVat", "Aborting function: " & sLanguageToken)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_CheckNetVat because " & sLanguageToken)
            End If

            Exit Function
        End If

        ' bCreditorIDOK holds the result of the company-code lookup, not the creditor lookup. A
        ' failure here is only logged, and the rate lookups below still receive sCompanyCode.
        If Not bCreditorIDOK Then
            LogMessage("FieldConstrain_CheckNetVat", "Field CompanyCode not available in field constraint! All checks are done without regard to the CompanyCode.", True, ELogMsgCategory.Complentary)
        End If

        Dim colChangedFields(2) As Field
        colChangedFields(0) = regNetAmount
        colChangedFields(1) = regVat
        colChangedFields(2) = regVatRate


        ' Net and tax amount must both be at least Read, or the function ends with no message.
        If regNetAmount.State >= EState.Read AndAlso regVat.State >= EState.Read Then

            'Bei Steuerfeld 2 bis 4 , wenn der wert 0 ist nichts machen
            If TaxSet > 1 AndAlso dNetAmount = 0 Then
                Exit Function
            End If

            ' Rate and creditor must also be Read. If either is not, nothing is checked or
            ' flagged.
            If regVatRate.State >= EState.Read AndAlso regCreditorID.State >= EState.Read Then

                Dim asTaxRates As String()
                ' The country setting is compared in upper case. "US" looks up rates as a debtor,
                ' and any other country looks them up as a creditor.
                If Globals.SPAP.Config.gl_Default_Country.ToUpper <> "US" Then
                    asTaxRates = Utils.Document.GetCreditorTaxRates(sCreditorID, sCompanyCode, "", False, False)
                Else
                    asTaxRates = Utils.Document.GetDebtorTaxRates(sCreditorID, sCompanyCode, False, False)
                End If

                Dim lt As CLanguageTransformer

                ' With no rates found and a database present, the rate field is flagged with
                ' pattern 34 and the arithmetic check is skipped. In databaseless mode the
                ' rate-list check is skipped, and the arithmetic check below still runs.
                If asTaxRates.Length = 0 Then
                    If Not Globals.SPAP.Config.gl_Databaseless Then
                        lt = gBooster.GetErrorPattern(34, "Ungültiger Lieferant, kann Mwst-Satz nicht prüfen", "")
                        gRegionMessages.Region_State_Set(regVatRate, EState.Read, EError.EError_MultipleResults, lt)
                        Exit Function
                    End If
                Else

                    Dim bRateFound As Boolean = False
                    Dim sTaxRate As String
                    For Each sTaxRate In asTaxRates
                        ' Each rate string is parsed with invariant culture, so "19.0" and "19"
                        ' both parse to 19. Decimal equality ignores scale, so either matches an
                        ' extracted rate of 19. The first match ends the search.
                        If dVatRate = Convert.ToDecimal(sTaxRate, System.Globalization.NumberFormatInfo.InvariantInfo) Then
                            bRateFound = True
                            Exit For
                        End If
                    Next

                    If Not bRateFound Then
                        lt = gBooster.GetErrorPattern(35, "Ungültiger Mwst-Satz für den Lieferant", "")
                        gRegionMessages.Region_State_Set(regVatRate, EState.Read, EError.EError_MultipleResults, lt)
                        Exit Function
                    End If
                End If

                Dim dNewVat As Decimal
                Dim ex As Exception
                Try
                    ' Example: net 100.00 at rate 19 gives 100.00 * 0.19 = 19.00. Decimal.Round
                    ' with two places uses banker's rounding, so 0.125 becomes 0.12. An overflow
                    ' is caught and yields 0, and the comparison then measures against zero.
                    dNewVat = Decimal.Round(dNetAmount * (dVatRate / 100), 2)
                Catch ex
                    dNewVat = 0
                End Try


                Dim dDifference As Decimal
                ' Example: extracted tax 19.02 against computed 19.00 gives a difference of 0.02.
                ' It is flagged only if strictly greater than gl_AllowedTolerance, so a difference
                ' equal to the tolerance passes.
                dDifference = Math.Abs(Decimal.Round(dVat - dNewVat, 2))

                If dDifference > Globals.SPAP.Config.gl_AllowedTolerance Then
                    ' Pattern 36 gets two parameters joined by "|": the tax set number and the
                    ' formatted difference. Net, tax and rate are all flagged, since any of them
                    ' could be the wrong one.
                    lt = gBooster.GetErrorPattern(36, "MwSt|1~S| weicht von Netto|1~S| * MwStSatz|1~S| ab: |2~A|", TaxSet & "|" & CoreApplication.Utilities.AmountFromVariant(CDbl(dDifference)))
                    gRegionMessages.Region_State_Set(regNetAmount, EState.Read, EError.EError_MultipleResults, lt)
                    gRegionMessages.Region_State_Set(regVat, EState.Read, EError.EError_MultipleResults, lt)
                    gRegionMessages.Region_State_Set(regVatRate, EState.Read, EError.EError_MultipleResults, lt)
                End If

                Exit Function
            End If
        End If

    End Function


    ''' <summary>
    ''' Compares the gross amount with the sum of up to four net and four tax amounts. Because `Or`
    ''' evaluates both sides, both enablement properties are always read. If either field is
    ''' disabled, it returns DoNothing.
    ''' </summary>
    Friend Function FieldConstrain_CheckGrossAmount(ByVal Result As  _
    RID, ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue

        If Not Globals.SPAP.Config.EnabledFields.NetAmount1.isEnabled Or Not Globals.SPAP.Config.EnabledFields.GrossAmount.isEnabled Then
            'Add In Fields that have to be checked MUST be enabled
            Return EGeneratingConstraintReturnValue.DoNothing
        End If

        log2Log("FieldConstrain_CheckGrossAmount", "Start", SupportLogEventType.NoiseEvent)

        Dim sLanguageToken As String = ""
        Dim regNetAmount1 As Field = Nothing
        Dim regNetAmount2 As Field = Nothing
        Dim regNetAmount3 As Field = Nothing
        Dim regNetAmount4 As Field = Nothing
        Dim regVat1 As Field = Nothing
        Dim regVat2 As Field = Nothing
        Dim regVat3 As Field = Nothing
        Dim regVat4 As Field = Nothing
        Dim regGrossAmount As Field = Nothing

        Dim bAllRegionsAvailable As Boolean = True

        Dim dNetAmount1 As Decimal
        Dim dNetAmount2 As Decimal
        Dim dNetAmount3 As Decimal
        Dim dNetAmount4 As Decimal
        Dim dTaxAmount1 As Decimal
        Dim dTaxAmount2 As Decimal
        Dim dTaxAmount3 As Decimal
        Dim dTaxAmount4 As Decimal
        Dim dGrossAmount As Decimal


        'Netto
        If Not Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.NetAmount1, regNetAmount1, dNetAmount1, sLanguageToken, False, True) Then
            ' Only net 1, tax 1 and gross are required. The lookup results for sets 2 to 4 are
            ' ignored. Their fields can stay Nothing and their values 0, which then adds nothing
            ' to the total.
            bAllRegionsAvailable = False
        End If

        'Netto
        Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.NetAmount2, regNetAmount2, dNetAmount2, sLanguageToken, False, True)
        Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.NetAmount3, regNetAmount3, dNetAmount3, sLanguageToken, False, True)
        Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.NetAmount4, regNetAmount4, dNetAmount4, sLanguageToken, False, True)

        'MWSt.
        If Not Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.TaxAmount1, regVat1, dTaxAmount1, sLanguageToken, False, True) Then
            bAllRegionsAvailable = False
        End If

        'MWSt.
        Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.TaxAmount2, regVat2, dTaxAmount2, sLanguageToken, False, True)
        Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.TaxAmount3, regVat3, dTaxAmount3, sLanguageToken, False, True)
        Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.TaxAmount4, regVat4, dTaxAmount4, sLanguageToken, False, True)

        'Brutto
        If Not Region_GetRegionAndValue("FieldConstrain_CheckGrossAmount", Regions, gFieldMapping.GrossAmount, regGrossAmount, dGrossAmount, sLanguageToken, False, True) Then
            bAllRegionsAvailable = False
        End If


        If Not bAllRegionsAvailable Then

            log_debug("FieldConstrain_CheckGrossAmount", "Aborting function: " & sLanguageToken)
            If RaiseErrorOnMissingRegionInFieldConstrain Then
                Throw New ApplicationException("Aborting function FieldConstrain_CheckGrossAmount because " & sLanguageToken)
            End If

            Exit Function
        End If

        ' Without a read gross amount there is nothing to compare, and the function returns
        ' silently.
        If regGrossAmount.State < EState.Read Then
            'nicht vorhanden
            Exit Function
        End If

        ' Set 1 must be read. A set 2 to 4 field that exists but is unread stops the whole check,
        ' because its value cannot be trusted in the sum. A field that is Nothing is skipped.
        If regNetAmount1.State < EState.Read Then
            'nicht gelesen
            Exit Function
        ElseIf regVat1.State < EState.Read Then
            'nicht gelesen
            Exit Function
        ElseIf Not IsNothing(regNetAmount2) AndAlso regNetAmount2.State < EState.Read Then
            'nicht gelesen
            Exit Function
        ElseIf Not IsNothing(regNetAmount3) AndAlso regNetAmount3.State < EState.Read Then
            'nicht gelesen
            Exit Function
        ElseIf Not IsNothing(regNetAmount4) AndAlso regNetAmount4.State < EState.Read Then
            'nicht gelesen
            Exit Function
        End If

        If Not IsNothing(regVat2) AndAlso regVat2.State < EState.Read Then
            'nicht gelesen
            Exit Function
        ElseIf Not IsNothing(regVat3) AndAlso regVat3.State < EState.Read Then
            'nicht gelesen
            Exit Function
        ElseIf Not IsNothing(regVat4) AndAlso regVat4.State < EState.Read Then
            'nicht gelesen
            Exit Function
        End If


        Dim dTotal As Decimal
        Dim dDifference As Decimal

        ' The total is rounded to cents before the comparison. Example: net 100 + 50 and tax 19 +
        ' 3.50 give 172.50. A gross of 172.55 then gives a difference of 0.05.
        dTotal = Decimal.Round(dNetAmount1 + dNetAmount2 + dNetAmount3 + dNetAmount4 + dTaxAmount1 + dTaxAmount2 + dTaxAmount3 + dTaxAmount4, 2)

        dDifference = Math.Abs(Decimal.Round(dGrossAmount - dTotal, 2))

        Dim lt As CLanguageTransformer

        ' Gross, net 1 and tax 1 are always flagged on a mismatch. Sets 2 to 4 are flagged only
        ' when they carry a non-zero amount.
        If dDifference > Globals.SPAP.Config.gl_AllowedTolerance Then
            lt = gBooster.GetErrorPattern(37, "Brutto weicht von Netto + Mwst ab: |1~A", CoreApplication.Utilities.AmountFromVariant(CDbl(dDifference)))
            gRegionMessages.Region_State_Set(regGrossAmount, EState.Read, EError.EError_MultipleResults, lt)
            gRegionMessages.Region_State_Set(regNetAmount1, EState.Read, EError.EError_MultipleResults, lt)
            gRegionMessages.Region_State_Set(regVat1, EState.Read, EError.EError_MultipleResults, lt)

            ' Requiring a non-zero amount also keeps fields that stayed Nothing from being passed
            ' on. A set that was never found keeps both values at 0.
            If CDbl(dNetAmount2) <> 0 Or CDbl(dTaxAmount2) <> 0 Then
                gRegionMessages.Region_State_Set(regNetAmount2, EState.Read, EError.EError_MultipleResults, lt)
                gRegionMessages.Region_State_Set(regVat2, EState.Read, EError.EError_MultipleResults, lt)
            End If

            If CDbl(dNetAmount3) <> 0 Or CDbl(dTaxAmount3) <> 0 Then
                gRegionMessages.Region_State_Set(regNetAmount3, EState.Read, EError.EError_MultipleResults, lt)
                gRegionMessages.Region_State_Set(regVat3, EState.Read, EError.EError_MultipleResults, lt)
            End If

            If CDbl(dNetAmount4) <> 0 Or CDbl(dTaxAmount4) <> 0 Then
                gRegionMessages.Region_State_Set(regNetAmount4, EState.Read, EError.EError_MultipleResults, lt)
                gRegionMessages.Region_State_Set(regVat4, EState.Read, EError.EError_MultipleResults, lt)
            End If

        End If


        Exit Function

    End Function

    ''' <summary>
    ''' Copies position data from the database into article text, article number and quantity-unit
    ''' fields. Creditor, order number and order item must be enabled. At least one of article
    ''' number, quantity or article text must also be enabled, or it returns DoNothing.
    ''' </summary>
    Friend Function FieldConstrain_SetPosText(ByVal Result As  _
    RID, ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue

        Dim SPEnFlds As SPAPEnabledFields = Globals.SPAP.Config.EnabledFields
        If Not SPEnFlds.CreditorId.isEnabled Or Not SPEnFlds.PosOrderNumber.isEnabled Or Not SPEnFlds.PosOrderItem.isEnabled Then
            'Add In Fields that have to be checked MUST be enabled
            Return EGeneratingConstraintReturnValue.DoNothing
        End If
        If Not SPEnFlds.PosArticleNumber.isEnabled And Not SPEnFlds.PosQuantity.isEnabled And Not SPEnFlds.PosArticleText.isEnabled Then
            'Add In Fields that have to be checked MUST be enabled
            Return EGeneratingConstraintReturnValue.DoNothing
        End If
        SPEnFlds = Nothing

        log2Log("FieldConstrain_SetPosText", "Start", SupportLogEventType.NoiseEvent)

        Dim sLanguageToken As String = ""
        FieldConstrain_SetPosText = 0 'EGeneratingConstraintReturnValue_NoResult
        Dim regPosOrderNumber As Field = Nothing
        Dim regPosOrderItem As Field = Nothing

        Dim regPosArticleTest As Field = Nothing
        Dim regCreditorID As Field = Nothing

        Dim regPosArticleNumber As Field = Nothing
        Dim regPosQuantityUnit As Field = Nothing

        Dim sPosOrderNumber As String = ""
        Dim sPosOrderItem As String = ""

        Dim sPosArticleText As String = ""
        Dim sCreditorID As String = ""

        Dim sPosArticleNumber As String = ""
        Dim sPosQuantityUnit As String = ""
        Dim bAllRegionsAvailable As Boolean = True


        ' Nothing is looked up unless at least one load-from-transaction option is on. Each option
        ' is checked again before its field is written.
        If Globals.SPAP.Config.gl_LoadPosTextFromTransaction _
        Or Globals.SPAP.Config.gl_LoadPosArticleNumberFromTransaction _
        Or Globals.SPAP.Config.gl_LoadPosQuantityUnitFromTransaction _
        Then


            'bestellnummer 
            If Not Region_GetRegionAndValue("FieldConstrain_SetPosText", Regions, gFieldMapping.PosOrderNumber, regPosOrderNumber, sPosOrderNumber, sLanguageToken) Then
                bAllRegionsAvailable = False
            End If

            'positions nummer
            If Not Region_GetRegionAndValue("FieldConstrain_SetPosText", Regions, gFieldMapping.PosOrderItem, regPosOrderItem, sPosOrderItem, sLanguageToken) Then
                bAllRegionsAvailable = False
            End If


            If Not bAllRegionsAvailable Then

                log_debug("FieldConstrain_SetPosText", "Aborting function: " & sLanguageToken)
                If RaiseErrorOnMissingRegionInFieldConstrain Then
                    Throw New ApplicationException("Aborting function FieldConstrain_SetPosText because " & sLanguageToken)
                End If

                Exit Function
            End If

            ' Order number and item must both be at least Read to be used as lookup keys.
            If regPosOrderNumber.State < EState.Read OrElse regPosOrderItem.State < EState.Read Then
                Exit Function
            End If


            ' Both keys must be non-empty. The creditor region is then taken from Result.Regions,
            ' not from the Regions dictionary used for the other fields.
            If Len(regPosOrderNumber.Value.Text) > 0 _
            AndAlso Len(regPosOrderItem.Value.Text) > 0 _
            AndAlso Result.Regions.ItemExists(gFieldMapping.CreditorId) Then

                'crid
                regCreditorID = Result.Regions.Item(gFieldMapping.CreditorId).ToField




                If regCreditorID.State < EState.Read Then
                    Exit Function
                End If

                sCreditorID = regCreditorID.Value.Text


                If Len(sCreditorID) > 0 Then
                    ' Leading zeros are removed from the creditor id here. The exact match below
                    ' also strips them from all three compared columns.
                    sCreditorID = String_DeleteLeadingZeros(sCreditorID)
                End If
                sPosOrderNumber = regPosOrderNumber.Value.Text
                sPosOrderItem = regPosOrderItem.Value.Text

                ' Searches the position table on creditor, order number and order item together.
                ' Only the first returned row index is used.
                Dim Pidx() As Integer = gBooster.FullMatch(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, gDatabaseMapping.PositionData.ColumnOrderNumber, gDatabaseMapping.PositionData.ColumnOrderItem, sCreditorID, sPosOrderNumber, sPosOrderItem, Utils.Config.eCondition.delLeadingZeros, Utils.Config.eCondition.delLeadingZeros, Utils.Config.eCondition.delLeadingZeros, 10)

                Dim res As Integer = -1

                If UBound(Pidx) >= 0 Then
                    res = Pidx(0)
                Else
                    ' Fallback when the combined match finds nothing. It gets the creditor's rows,
                    ' with leading-zero handling chosen by gl_Creditor_Accept_Leading_Zeros. It
                    ' then scans them, comparing order number and item with zeros removed, and the
                    ' first hit wins.
                    sPosOrderNumber = String_DeleteLeadingZeros(regPosOrderNumber.Value.Text)
                    sPosOrderItem = String_DeleteLeadingZeros(regPosOrderItem.Value.Text)
                    Dim creditorIdx() As Integer
                    If Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros = False Then
                        creditorIdx = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, sCreditorID)
                    Else
                        creditorIdx = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, sCreditorID)
                    End If
                    If UBound(creditorIdx) >= 0 Then

                        For Each i As Integer In creditorIdx


                            'sonderfall hier kein exact match 
                            If String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, i)) = sPosOrderNumber _
                            AndAlso String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderItem, i)) = sPosOrderItem _
                            Then
                                res = i
                                Exit For
                            End If
                        Next
                    End If

                End If



                ' res stays -1 when no row matched, and then no field is changed.
                If res >= 0 Then

                    If Globals.SPAP.Config.EnabledFields.PosArticleText.isEnabled Then

                        If Globals.SPAP.Config.gl_LoadPosTextFromTransaction Then

                            Region_GetRegionAndValue("FieldConstrain_SetPosText", Regions, gFieldMapping.PosArticleText, regPosArticleTest, sPosArticleText, sLanguageToken)


                            ' Article text is filled only when the field is empty or has an empty
                            ' bounding box. Text that was read from a location on the document is
                            ' kept.
                            If Len(regPosArticleTest.Value.Text) = 0 _
                            Or regPosArticleTest.BoundingBox.IsEmpty Then


                                regPosArticleTest.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnText, res)

                            End If
                        End If
                    End If

                    If Globals.SPAP.Config.EnabledFields.PosArticleNumber.isEnabled Then
                        If Globals.SPAP.Config.gl_LoadPosArticleNumberFromTransaction Then

                            Region_GetRegionAndValue("FieldConstrain_SetPosText", Regions, gFieldMapping.PosArticleNumber, regPosArticleNumber, sPosArticleNumber, sLanguageToken)

                            ' Same rule as the article text: an existing value with a bounding box
                            ' is not overwritten.
                            If Len(regPosArticleNumber.Value.Text) = 0 _
                            Or regPosArticleNumber.BoundingBox.IsEmpty Then

                                regPosArticleNumber.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnArticleNumber, res)

                            End If

                        End If
                    End If

                    If Globals.SPAP.Config.EnabledFields.PosQuantityUnit.isEnabled Then
                        If Globals.SPAP.Config.gl_LoadPosQuantityUnitFromTransaction Then

                            Region_GetRegionAndValue("FieldConstrain_SetPosText", Regions, gFieldMapping.PosQuantityUnit, regPosQuantityUnit, sPosQuantityUnit, sLanguageToken)

                            ' The quantity unit is always replaced with the database value, even
                            ' if one was read. It is then marked Defined with no error, which
                            ' clears any earlier flag.
                            regPosQuantityUnit.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnQuantityUnit, res)

                            gRegionMessages.Region_State_Set(regPosQuantityUnit, DRID.EState.Defined, EError.EError_None, Nothing)
                        End If
                    End If
                End If
            End If
        End If

        ' The result is still the 0 assigned at the start. This path is reached whether or not a
        ' position row was found.
        Exit Function
    End Function


End Class
End Namespace
