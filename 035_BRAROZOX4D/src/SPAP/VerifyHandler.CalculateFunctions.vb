' Recomputes one field during verification from other regions of the document's result, either by
' a fixed rule chosen by the field's name or by a formula the user types. Both handlers take the
' verification core's active control, act only when the selected region is a field, write the new
' text into it, have the validator recheck it, and release the control in a Finally block. The
' fixed rules cover these values: the creditor id looked up in the position database, the sum of
' position totals, the header balance of nets, charges and discount, one position row's price
' relation, and the tax and gross totals. Failures are reported through ShowMessageBoxError with
' texts built by Utils.Config.GetErrorPattern.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID
Imports Zendelor.DWF.CStartDialogs
Imports BRAROZO.Utils.Generic
Imports BRAROZO.X4D.SPAP.Utils
Imports BRAROZO.X4D.SPAP.Utils.Database
Imports BRAROZO.X4D.SPAP.Utils.Config
Imports BRAROZO.X4D.SPAP.Utils.Document
Imports BRAROZO.X4D.SPAP.ClassesMapping


'  Reaktion auf Korrekturfunktionen in der Verifikation
'  Anmerkungen: In diesem Modul sollten keine MsgBox oder InputBox benutzt werden.

Namespace SPAP
    Partial Class VerifyHandler

#Region "Variablen"

#End Region

#Region "VerInt"
        ''' <summary>
        ''' Derives a new value for the focused field from its sibling regions in oRID, so that one
        ''' value follows from the others; SuperDoc is not read here. The numeric branches format
        ''' their results with CoreApplication.Utilities before the field is revalidated.
        ''' </summary>
        Private Sub VerInt_FunctionCalculateField(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal oRID As Zendelor.AddIn.DRID.RID)
            ' Scratch result shared by every branch. Despite its name it holds whichever value is
            ' being computed, such as a charge, a quantity or a tax amount, just before it is
            ' rounded and written.
            Dim Gross As Double
            Try

                ' Proceeds only when the active control can be taken. The Finally below releases
                ' it on every way out of the Try, including the early Returns.
                If CVerifyCorePointer.GetActiveControl() Then
                    Dim iField As Field
                    ' Non-field regions leave iField as Nothing, so nothing is written or
                    ' revalidated.
                    If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = Zendelor.AddIn.DRID.ERegionType.ERegionType_Field Then
                        iField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField()
                    Else
                        iField = Nothing
                    End If
                    If Not iField Is Nothing Then
                        ' Each value is passed with a string twin to the
                        ' VerInt_Calculate_CheckValue helpers, and the tax branch later tests
                        ' GrossAmountStr for emptiness to choose its formula. Decimal.Zero widens
                        ' to a Double zero; PosQuantity1 is the one amount that starts at 1.
                        Dim OrderNumber As String = ""
                        Dim ValueOfGoodsStr As String = ""
                        Dim ValueOfGoods As Double = Decimal.Zero
                        Dim TotalNetAmount1Str As String = ""
                        Dim TotalNetAmount1 As Double = Decimal.Zero
                        Dim SinglePrice1Str As String = ""
                        Dim SinglePrice1 As Double = Decimal.Zero
                        Dim DiscountRate1Str As String = ""
                        Dim DiscountRate1 As Double = Decimal.Zero
                        Dim Discount1Str As String = ""
                        Dim Discount1 As Double = Decimal.Zero
                        Dim ExtraCharge1Str As String = ""
                        Dim ExtraCharge1 As Double = Decimal.Zero
                        Dim PosQuantity1Str As String = ""
                        Dim PosQuantity1 As Double = 1
                        Dim PricingUnitStr As String = ""
                        Dim PricingUnit As Double = Decimal.Zero
                        Dim ExtraChargeStr As String = ""
                        ' ExtraCharge holds the header's ExtraCharges1, while ExtraCharge1 above
                        ' holds the position row's extra charge; keep the two apart when editing
                        ' formulas.
                        Dim ExtraCharge As Double = Decimal.Zero
                        Dim ExtraCharge2Str As String = ""
                        Dim ExtraCharge2 As Double = Decimal.Zero
                        Dim ExtraCharge3Str As String = ""
                        Dim ExtraCharge3 As Double = Decimal.Zero
                        Dim NetAmount1Str As String = ""
                        Dim NetAmount1 As Double = Decimal.Zero
                        Dim NetAmount2Str As String = ""
                        Dim NetAmount2 As Double = Decimal.Zero
                        Dim NetAmount3Str As String = ""
                        Dim NetAmount3 As Double = Decimal.Zero
                        Dim NetAmount4Str As String = ""
                        Dim NetAmount4 As Double = Decimal.Zero
                        Dim DiscountStr As String = ""
                        Dim Discount As Double = Decimal.Zero
                        Dim TaxAmount1Str As String = ""
                        Dim TaxAmount1 As Double = Decimal.Zero
                        Dim TaxAmount2Str As String = ""
                        Dim TaxAmount2 As Double = Decimal.Zero
                        Dim TaxAmount3Str As String = ""
                        Dim TaxAmount3 As Double = Decimal.Zero
                        Dim TaxAmount4Str As String = ""
                        Dim TaxAmount4 As Double = Decimal.Zero
                        Dim TaxRate1Str As String = ""
                        Dim TaxRate1 As Double = Decimal.Zero
                        Dim TaxRate2Str As String = ""
                        Dim TaxRate2 As Double = Decimal.Zero
                        Dim TaxRate3Str As String = ""
                        Dim TaxRate3 As Double = Decimal.Zero
                        Dim TaxRate4Str As String = ""
                        Dim TaxRate4 As Double = Decimal.Zero
                        Dim GrossAmountStr As String = ""
                        Dim GrossAmount As Double = Decimal.Zero
                        Dim i As Integer = 0
                        Dim OrderNumberField As Field = Nothing
                        Dim RNValueOfGoods As Field = Nothing
                        Dim RNGrossAmount As Field = Nothing
                        Dim RNNetAmount1 As Field = Nothing
                        Dim RNNetAmount2 As Field = Nothing
                        Dim RNNetAmount3 As Field = Nothing
                        Dim RNNetAmount4 As Field = Nothing
                        Dim RNCreditorId As Field = Nothing
                        Dim TablePositionData As Zendelor.AddIn.DRID.Table = Nothing
                        ' The edited field's name selects which value is recomputed from the
                        ' others. A field named in no Case keeps its text but is still revalidated
                        ' below.
                        Select Case iField.Name

                            Case gFieldMapping.CreditorId

                                ' A missing order-number region ends the method without any
                                ' change.
                                If Not gSPCore.Result_GetRegion(oRID, gFieldMapping.OrderNumber, OrderNumberField) Then Return
                                OrderNumber = Trim(OrderNumberField.Value.Text)
                                ' Trimmed order numbers shorter than six characters, including an
                                ' empty one, are not looked up; the position table is searched
                                ' instead.
                                If Len(OrderNumber) >= 6 Then
                                    ' Lines holds indexes of position-database rows whose
                                    ' order-number column matches. Only Lines(0), the first match,
                                    ' supplies the creditor id; further matches are ignored.
                                    Dim Lines() As Integer = gBooster.FullMatch(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, OrderNumber, 1, 10)

                                    If UBound(Lines) >= 0 Then
                                        ' AssignEx runs before the text is set, so whatever it
                                        ' carries over from the order-number region, the creditor
                                        ' id written next is the field's final text.
                                        iField.AssignEx(OrderNumberField)
                                        iField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, Lines(0))
                                    End If
                                Else
                                    ' Fallback scan from the top of the position table. The first
                                    ' row whose order number has at least six characters and is
                                    ' found in the database decides, and Exit For stops the scan;
                                    ' if no row matches, the field keeps its text.
                                    If Not gSPCore.Result_GetRegion(oRID, gFieldMapping.TableOfPositionData, TablePositionData) Then Return
                                    For i = 0 To TablePositionData.Rows.Count - 1
                                        OrderNumber = Trim(gSPCore.Result_GetTableCell(oRID, gFieldMapping.TableOfPositionData, i, gDatabaseMapping.PositionData.ColumnOrderNumber).Value.Text)
                                        If Len(OrderNumber) >= 6 Then
                                            Dim Lines() As Integer = gBooster.FullMatch(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, OrderNumber, 1, 10)

                                            If UBound(Lines) >= 0 Then
                                                iField.AssignEx(gSPCore.Result_GetTableCell(oRID, gFieldMapping.TableOfPositionData, i, gDatabaseMapping.PositionData.ColumnOrderNumber))
                                                iField.Value.Text = gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, Lines(0))
                                                Exit For
                                            End If
                                        End If
                                    Next i

                                End If

                            ' Value of goods is the plain sum of every row's total net amount, so
                            ' an empty table yields zero.
                            Case gFieldMapping.ValueOfGoods
                                ' Both lookups are guards: if the table or the value-of-goods
                                ' region is missing, the method returns unchanged. RNValueOfGoods
                                ' itself is not used further.
                                If Not gSPCore.Result_GetRegion(oRID, gFieldMapping.TableOfPositionData, TablePositionData) Then Return
                                If Not gSPCore.Result_GetRegion(oRID, gFieldMapping.ValueOfGoods, RNValueOfGoods) Then Return

                                ValueOfGoods = Decimal.Zero
                                For i = 0 To TablePositionData.Rows.Count - 1

                                    TotalNetAmount1Str = Trim(gSPCore.Result_GetTableCell(oRID, gFieldMapping.TableOfPositionData, i, gFieldMapping.PosTotalNetAmount).Value.Text)
                                    ' Each cell is parsed as an amount. At the first unparsable
                                    ' row the loop stops, the partial sum is discarded and the
                                    ' field keeps its old value.
                                    If gSPCore.GetVariantFromNumRegionContent(Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount, TotalNetAmount1Str, TotalNetAmount1) Then
                                        ValueOfGoods += TotalNetAmount1
                                    Else
                                        Dim ReturnCode As Integer
                                        Dim ErrCaption As String
                                        Dim UserErrorText As CLanguageTransformer
                                        ' Error 315 fills its three placeholders from the
                                        ' pipe-separated values: the zero-based row index i, then
                                        ' the names gBooster.RegionNames returns for the position
                                        ' total and the value of goods. Exit Sub still passes
                                        ' through the Finally, which releases the control.
                                        ReturnCode = 315
                                        ErrCaption = "Positionszeile |1~S| enthält ungültige |2~R|. |3~R| wurde nicht neu ermittelt!"
                                        UserErrorText = Utils.Config.GetErrorPattern(ReturnCode, ErrCaption, i & "|" & gBooster.RegionNames(gFieldMapping.PosTotalNetAmount, gFieldMapping.PosTotalNetAmount) & "|" & gBooster.RegionNames(gFieldMapping.ValueOfGoods, gFieldMapping.ValueOfGoods))
                                        ShowMessageBoxError(UserErrorText)
                                        Exit Sub
                                    End If

                                Next i

                                ' Math.Round uses its default midpoint-to-even rule before the
                                ' Double is converted to Decimal for formatting. The other amount
                                ' results are rounded the same way.
                                iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(ValueOfGoods, 2)))

                            ' These six header fields form one balance: ValueOfGoods +
                            ' ExtraCharges1 + ExtraCharges2 + ExtraCharges3 = NetAmount1 +
                            ' NetAmount2 + Discount. The edited field is solved from that
                            ' equation.
                            Case gFieldMapping.ExtraCharges1, gFieldMapping.ExtraCharges2, gFieldMapping.ExtraCharges3, gFieldMapping.NetAmount1, gFieldMapping.NetAmount2, gFieldMapping.Discount
                                ' All seven values, the edited one included, must be read
                                ' successfully before any is solved. A single failing read returns
                                ' without change.
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.ValueOfGoods, ValueOfGoodsStr, ValueOfGoods, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.ExtraCharges1, ExtraChargeStr, ExtraCharge, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.ExtraCharges2, ExtraCharge2Str, ExtraCharge2, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.ExtraCharges3, ExtraCharge3Str, ExtraCharge3, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.NetAmount1, NetAmount1Str, NetAmount1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.NetAmount2, NetAmount2Str, NetAmount2, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.Discount, DiscountStr, Discount, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return

                                Select Case iField.Name

                                    Case gFieldMapping.ExtraCharges1
                                        ' Example: value of goods 100, net amount 1 of 105 and
                                        ' everything else zero give ExtraCharges1 = 105 + 0 + 0 -
                                        ' 100 - 0 - 0 = 5.
                                        Gross = NetAmount1 + NetAmount2 + Discount - ValueOfGoods - ExtraCharge2 - ExtraCharge3
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    Case gFieldMapping.ExtraCharges2
                                        Gross = NetAmount1 + NetAmount2 + Discount - ValueOfGoods - ExtraCharge - ExtraCharge3
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    Case gFieldMapping.ExtraCharges3
                                        Gross = NetAmount1 + NetAmount2 + Discount - ValueOfGoods - ExtraCharge - ExtraCharge2
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    Case gFieldMapping.NetAmount1
                                        ' Example: value of goods 100, extra charge 5, discount 15
                                        ' and net amount 2 zero give NetAmount1 = 100 - 0 - 15 + 5
                                        ' = 90.
                                        Gross = ValueOfGoods - NetAmount2 - Discount + ExtraCharge + ExtraCharge2 + ExtraCharge3
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    Case gFieldMapping.NetAmount2
                                        Gross = ValueOfGoods - NetAmount1 - Discount + ExtraCharge + ExtraCharge2 + ExtraCharge3
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    Case gFieldMapping.Discount
                                        ' Example: value of goods 100, extra charge 5, net amount
                                        ' 1 of 90 and net amount 2 zero give Discount = 100 - 90 -
                                        ' 0 + 5 = 15, which balances 100 + 5 = 90 + 15.
                                        Gross = ValueOfGoods - NetAmount1 - NetAmount2 + ExtraCharge + ExtraCharge2 + ExtraCharge3
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                End Select

                            ' Position fields work on the row of the edited cell. i is that row's
                            ' index, and every cell below is read from it.
                            Case gFieldMapping.PosQuantity, gFieldMapping.PosTotalNetAmount, gFieldMapping.PosSinglePrice, gFieldMapping.PosExtraCharge, gFieldMapping.PosDiscount, gFieldMapping.PosDiscountRate

                                ' ItemExists guards the cell lookups; without the position table
                                ' nothing is computed.
                                If oRID.Regions.ItemExists(gFieldMapping.TableOfPositionData) = False Then Return
                                i = iField.RowIndex

                                ' All six row values are read before solving. Money values use
                                ' Amount parsing, while unit price, quantity and discount rate use
                                ' Numeric parsing; any failing read returns without change.
                                If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosTotalNetAmount, TotalNetAmount1Str, TotalNetAmount1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount, i) Then Return
                                If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosSinglePrice, SinglePrice1Str, SinglePrice1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Numeric, i) Then Return
                                If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosQuantity, PosQuantity1Str, PosQuantity1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Numeric, i) Then Return
                                If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosExtraCharge, ExtraCharge1Str, ExtraCharge1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount, i) Then Return
                                If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosDiscount, Discount1Str, Discount1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount, i) Then Return
                                If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosDiscountRate, DiscountRate1Str, DiscountRate1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Numeric, i) Then Return
                                'Staffelpreise / Menge je Preiseinheit
                                PricingUnitStr = Trim(gSPCore.Result_GetTableCell(oRID, gFieldMapping.TableOfPositionData, i, gFieldMapping.PosPricingUnit).Value.Text)
                                ' A filled pricing-unit cell is parsed and used as it stands. An
                                ' empty one defaults to 1 and may be derived below.
                                If PricingUnitStr <> "" And iField.Name <> gFieldMapping.PosPricingUnit Then
                                    If Not VerInt_Calculate_CheckValue_Row(oRID, iField, gFieldMapping.PosPricingUnit, PricingUnitStr, PricingUnit, Zendelor.AddIn.DCID.ERegionType.ERegionType_Numeric, i) Then Return
                                Else
                                    PricingUnit = 1
                                    ' A zero total makes the quotient non-finite, so CInt throws
                                    ' OverflowException. The empty Catch then keeps PricingUnit at
                                    ' 1 and leaves the cell unwritten, and the row calculation
                                    ' continues with a unit of 1.
                                    Try
                                        Select Case iField.Name
                                            Case gFieldMapping.PosQuantity, gFieldMapping.PosTotalNetAmount, gFieldMapping.PosSinglePrice
                                                'Unverändert
                                            Case Else ' Berechne die Staffelpreis von SinglePrice1 und Quantity
                                                ' For discount, discount-rate and extra-charge
                                                ' edits, the unit is estimated as unit price x
                                                ' quantity / total, ignoring charges and discounts.
                                                ' Example: price 250, quantity 4 and total 10 give
                                                ' 100; if IsValidPricingUnit accepts 100 the unit
                                                ' becomes 100, otherwise it stays 1. Either way the
                                                ' result is written into the pricing-unit cell.
                                                Dim calculatedPricingUnit As Double = SinglePrice1 * PosQuantity1 / TotalNetAmount1
                                                If IsValidPricingUnit(CDec(CInt(calculatedPricingUnit))) Then
                                                    PricingUnit = Math.Round(calculatedPricingUnit, 0)
                                                End If
                                                gSPCore.Result_GetTableCell(oRID, gFieldMapping.TableOfPositionData, i, gFieldMapping.PosPricingUnit).Value.Text = CStr(CInt(PricingUnit))
                                        End Select
                                    Catch ex As Exception
                                    End Try
                                End If
                                ' All row cases rest on one relation: total = quantity × price /
                                ' pricing unit, less the discount amount or reduced by the rate,
                                ' + extra charge. A non-zero discount amount always wins over the
                                ' rate, and the rate is used only when the discount amount is
                                ' zero.
                                Select Case iField.Name

                                    ' Solves the quantity: remove the extra charge, undo the
                                    ' discount amount or, when that is zero, the rate (only rates
                                    ' below 100), then divide by the price per pricing unit.
                                    ' Example: total 95, extra 5, rate 10, price 20 and unit 1
                                    ' give 90, then 90 x 100 / 90 = 100, and 100 / 20 x 1 = 5.
                                    Case gFieldMapping.PosQuantity
                                        Gross = TotalNetAmount1 - ExtraCharge1
                                        If Discount1 <> Decimal.Zero Then
                                            Gross = Gross + Discount1
                                        Else
                                            If DiscountRate1 <> Decimal.Zero And DiscountRate1 < 100 Then
                                                Gross = Gross * 100 / (100 - DiscountRate1)
                                            End If
                                        End If

                                        PosQuantity1 = Gross / SinglePrice1 * PricingUnit
                                        ' The quantity is the only row result formatted with
                                        ' DecimalFromVariant rather than AmountFromVariant.
                                        iField.Value.Text = CoreApplication.Utilities.DecimalFromVariant(Math.Round(PosQuantity1, 2), 0)

                                    ' Unit price mirrors the quantity case with price and quantity
                                    ' swapped. Example: total 95, extra 5, rate 10, quantity 5 and
                                    ' unit 1 give 100 / 5 x 1 = 20.
                                    Case gFieldMapping.PosSinglePrice
                                        Gross = TotalNetAmount1 - ExtraCharge1
                                        If Discount1 <> Decimal.Zero Then
                                            Gross = Gross + Discount1
                                        Else
                                            If DiscountRate1 <> Decimal.Zero Then
                                                Gross = Gross * 100 / (100 - DiscountRate1)
                                            End If
                                        End If

                                        SinglePrice1 = Gross / PosQuantity1 * PricingUnit
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(SinglePrice1, 2)))

                                    ' Forward direction of the relation. The discount amount is
                                    ' multiplied by PricingUnit before the division, so that
                                    ' afterwards exactly Discount1 has been subtracted. Example:
                                    ' quantity 4, price 25, unit 1, discount 10 and extra 0 give
                                    ' 100 - 10 = 90; with a rate of 10 instead, 100 x 90 / 100 =
                                    ' 90.
                                    Case gFieldMapping.PosTotalNetAmount
                                        Gross = (PosQuantity1 * SinglePrice1)
                                        If Discount1 <> Decimal.Zero Then
                                            Gross = Gross - Discount1 * PricingUnit
                                        Else
                                            If DiscountRate1 <> Decimal.Zero Then
                                                Gross = Gross * (100 - DiscountRate1) / 100
                                            End If
                                        End If
                                        Gross = Gross / PricingUnit
                                        Gross = Gross + ExtraCharge1
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    ' Solves only the discount amount, ignoring any rate: the base
                                    ' value minus the net total without charge. Example: quantity
                                    ' 5, price 20, unit 1, total 95 and extra 5 give 100 - 90 =
                                    ' 10. A pricing unit of zero or less falls back to no
                                    ' division.
                                    Case gFieldMapping.PosDiscount
                                        Gross = TotalNetAmount1 - ExtraCharge1
                                        If PricingUnit > 0 Then
                                            Gross = PosQuantity1 * SinglePrice1 / PricingUnit - Gross
                                        Else
                                            Gross = PosQuantity1 * SinglePrice1 - Gross
                                        End If
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                    ' Solves the rate from the same relation, ignoring any
                                    ' discount amount, and rounds it to three places. Example:
                                    ' unit 1, total 95, extra 5 and quantity x price of 100 give
                                    ' 100 - 100 x 90 / 100 = 10. When quantity x price is zero or
                                    ' negative, the field is left unchanged.
                                    Case gFieldMapping.PosDiscountRate
                                        Gross = TotalNetAmount1 - ExtraCharge1
                                        If PosQuantity1 * SinglePrice1 > 0 Then
                                            Gross = 100 - ((100 * (PricingUnit * Gross)) / (PosQuantity1 * SinglePrice1))
                                            iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 3)))
                                        End If

                                    ' The extra charge is the total minus the discounted base,
                                    ' with the discount amount taking precedence over the rate.
                                    ' Example: quantity 5, price 20, unit 1, rate 10 and total 95
                                    ' give 95 - 90 = 5.
                                    Case gFieldMapping.PosExtraCharge
                                        If PricingUnit > 0 Then
                                            Gross = PosQuantity1 * SinglePrice1 / PricingUnit
                                        Else
                                            Gross = PosQuantity1 * SinglePrice1
                                        End If
                                        If Discount1 <> Decimal.Zero Then
                                            Gross = Gross - Discount1
                                        ElseIf DiscountRate1 <> Decimal.Zero Then
                                            Gross = Gross * (100 - DiscountRate1) / 100
                                        End If
                                        Gross = TotalNetAmount1 - Gross
                                        iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                                End Select

                            ' Tax and gross fields first read all four net amounts, the gross
                            ' amount, the four tax amounts and the four rates, the rates also with
                            ' Amount parsing. Any failing read returns without change.
                            Case gFieldMapping.TaxAmount1, gFieldMapping.TaxAmount2, gFieldMapping.TaxAmount3, gFieldMapping.TaxAmount4, gFieldMapping.GrossAmount
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.NetAmount1, NetAmount1Str, NetAmount1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.NetAmount2, NetAmount2Str, NetAmount2, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.NetAmount3, NetAmount3Str, NetAmount3, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.NetAmount4, NetAmount4Str, NetAmount4, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.GrossAmount, GrossAmountStr, GrossAmount, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxAmount1, TaxAmount1Str, TaxAmount1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxAmount2, TaxAmount2Str, TaxAmount2, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxAmount3, TaxAmount3Str, TaxAmount3, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxAmount4, TaxAmount4Str, TaxAmount4, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxRate1, TaxRate1Str, TaxRate1, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxRate2, TaxRate2Str, TaxRate2, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxRate3, TaxRate3Str, TaxRate3, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return
                                If Not VerInt_Calculate_CheckValue(oRID, iField, gFieldMapping.TaxRate4, TaxRate4Str, TaxRate4, Zendelor.AddIn.DCID.ERegionType.ERegionType_Amount) Then Return

                                ' When the gross amount is being edited or already has text, the
                                ' edited value is solved from gross = sum of all nets + sum of all
                                ' taxes. Otherwise a tax amount comes from its own net amount and
                                ' rate. Example: gross 119, net amount 1 of 100 and the rest zero
                                ' give TaxAmount1 = 19.
                                If iField.Name = gFieldMapping.GrossAmount Or GrossAmountStr <> "" Then
                                    Select Case iField.Name
                                        Case gFieldMapping.TaxAmount1
                                            Gross = GrossAmount - NetAmount1 - NetAmount2 - NetAmount3 - NetAmount4 - TaxAmount2 - TaxAmount3 - TaxAmount4
                                        Case gFieldMapping.TaxAmount2
                                            Gross = GrossAmount - NetAmount1 - NetAmount2 - NetAmount3 - NetAmount4 - TaxAmount1 - TaxAmount3 - TaxAmount4
                                        Case gFieldMapping.TaxAmount3
                                            Gross = GrossAmount - NetAmount1 - NetAmount2 - NetAmount3 - NetAmount4 - TaxAmount1 - TaxAmount2 - TaxAmount4
                                        Case gFieldMapping.TaxAmount4
                                            Gross = GrossAmount - NetAmount1 - NetAmount2 - NetAmount3 - NetAmount4 - TaxAmount1 - TaxAmount2 - TaxAmount3
                                        Case gFieldMapping.GrossAmount
                                            Gross = NetAmount1 + TaxAmount1 + NetAmount2 + TaxAmount2 + NetAmount3 + TaxAmount3 + NetAmount4 + TaxAmount4
                                    End Select
                                Else
                                    ' Example: net amount 1 of 200 at a rate of 19 gives 200 x
                                    ' 0.19 = 38.
                                    Select Case iField.Name
                                        Case gFieldMapping.TaxAmount1
                                            Gross = NetAmount1 * (TaxRate1 / 100)
                                        Case gFieldMapping.TaxAmount2
                                            Gross = NetAmount2 * (TaxRate2 / 100)
                                        Case gFieldMapping.TaxAmount3
                                            Gross = NetAmount3 * (TaxRate3 / 100)
                                        Case gFieldMapping.TaxAmount4
                                            Gross = NetAmount4 * (TaxRate4 / 100)
                                    End Select
                                End If
                                iField.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDec(Math.Round(Gross, 2)))

                        End Select

                        ' Revalidation follows every branch that did not return early, including
                        ' ones that left the text unchanged.
                        CoreApplication.Validator.RevalidateRegion(iField.ToRegion)
                    End If
                End If

            Catch e As Exception
                ' Any exception above is shown with error code 0 and its message; execution then
                ' continues to the image update below.
                ShowMessageBoxError(Utils.Config.GetErrorPattern(0, e.Message, ""))
            Finally
                CVerifyCorePointer.ReleaseActiveControl()
            End Try

            ' Reached after normal completion and after a reported exception. An early Return or
            ' Exit Sub inside the Try skips it.
            CVerifyCorePointer.ImageView.Update()
        End Sub


        ''' <summary>
        ''' Lets the user type a free formula and writes its result into the focused field. Each
        ''' dialog caption and the hint are built by passing a code and a German text to
        ''' GetErrorPattern.
        ''' </summary>
        Private Sub VerInt_FunctionCalculate(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID)
            Dim NewValue As Double
            Try

                If CVerifyCorePointer.GetActiveControl Then
                    Dim iField As Field
                    If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = Zendelor.AddIn.DRID.ERegionType.ERegionType_Field Then
                        iField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField
                    Else
                        iField = Nothing
                    End If

                    If Not iField Is Nothing Then
                        ' The dialog data object is created on first use and kept in the class
                        ' field, so later calls pass the same instance to ShowSimpleDialog.
                        If FunctionCalculate_Values Is Nothing Then FunctionCalculate_Values = New CFrmREData
                        ' Only a True result from the dialog leads to a calculation. Otherwise
                        ' nothing changes, but the control is still released and the view updated.
                        If gBooster.ShowSimpleDialog(FunctionCalculate_Values, Utils.Config.GetErrorPattern(313, "Zu berechnen", ""), Utils.Config.GetErrorPattern(314, "Mathematische Formel", ""), Nothing, Utils.Config.GetErrorPattern(233, "Die Berechnung kennt Punkt vor Strich Rechnung. Inhalte von Regionen können mit @RegionenName@ als Platzhalter geholt werden (Keine Tabellenregion)", ""), Utils.Config.GetErrorPattern(243, "Ok", ""), Utils.Config.GetErrorPattern(244, "Abbruch", "")) Then
                            Dim ErrCaption As String = ""
                            ' gBooster.Calculate evaluates FrmValueRE1 against Result and returns
                            ' the value through NewValue. On failure, ErrCaption carries the text
                            ' shown to the user and the field stays as it was.
                            If gBooster.Calculate(Result, FunctionCalculate_Values.FrmValueRE1, NewValue, ErrCaption) Then
                                ' The value is formatted by GetJalnevoFormatFromVariant according
                                ' to the field's name; this method applies no Math.Round of its
                                ' own before that.
                                iField.Value.Text = gSPCore.GetJalnevoFormatFromVariant(NewValue, iField.Name)
                                CoreApplication.Validator.RevalidateRegion(iField.ToRegion)
                            Else
                                ShowMessageBoxError(Utils.Config.GetErrorPattern(0, ErrCaption, ""))
                            End If
                        End If
                    End If
                End If

            Catch e As Exception
                ' Exceptions are reported as in VerInt_FunctionCalculateField, with code 0 and the
                ' exception message.
                ShowMessageBoxError(Utils.Config.GetErrorPattern(0, e.Message, ""))
            Finally
                CVerifyCorePointer.ReleaseActiveControl()
            End Try

            ' Runs after every path through the Try, since this method has no early Return or Exit
            ' Sub.
            CVerifyCorePointer.ImageView.Update()

        End Sub

#End Region

    End Class
End Namespace
