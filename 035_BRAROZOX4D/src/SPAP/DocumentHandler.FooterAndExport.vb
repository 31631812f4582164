' Finds footer amounts on an invoice document and writes them into the document's result fields,
' and builds the result that is exported. ExecuteFooterSearch skips the search when any footer
' field already has a designed region. Otherwise it passes tax rates and position-table settings
' to a footer search and may call RemoveFooterLinesFromTable to drop totals rows from the position
' table, searching again if rows went. It then copies the found regions into Result through
' CopyFooterField, whose True/False result drives the chained copies. OnExport_Invoices picks one
' of two builders. The normal builder copies fields and enabled tables from ResultIn to ResultOut,
' then adds key values, full text and tag clearing.
Imports System.Globalization

Imports Zendelor.AddIn
Imports Zendelor.AddIn.DContext.SolutionSupport
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DVSTA
Imports DXBooster

Namespace SPAP

    Partial Friend Class DocumentHandler

        ''' <summary>
        ''' Changes Result in place and returns nothing. Fields keep their existing values when the
        ''' search is skipped, when no tax rate text exists, or when the search returns Nothing.
        ''' </summary>
        Friend Sub ExecuteFooterSearch(SuperDoc As SuperDoc, Result As RID)
            ' Every target that a footer region could fill is checked here. A designed region for
            ' any single one of them leaves all footer fields untouched.
            Dim footerFieldsToCheck As List(Of String) = New List(Of String) From {
                gFieldMapping.GrossAmount,
                gFieldMapping.NetAmount1, gFieldMapping.TaxAmount1,
                gFieldMapping.ValueOfGoods, gFieldMapping.ExtraCharges1, gFieldMapping.ExtraCharges2, gFieldMapping.ExtraCharges3, gFieldMapping.Discount,
                gFieldMapping.NetAmount2, gFieldMapping.TaxAmount2, gFieldMapping.NetAmount3, gFieldMapping.TaxAmount3, gFieldMapping.NetAmount4, gFieldMapping.TaxAmount4
            }
            For Each Fieldmapping As String In footerFieldsToCheck
                If gSPCore.IsRegionDesigned(Fieldmapping, Result) = True Then
                    Return
                End If
            Next

            Dim footerSearch As Invoices.Footer = DXBooster.ObjectFactory.CreateFooter
            Dim SearchParams As LibDGraph2.DGraph = DXBooster.ObjectFactory.CreateDGraph
            ' The search runs only when this array has at least one entry. A rate text that does
            ' not parse as an invariant float is skipped silently: "19" and "7.5" pass, but "7,5"
            ' fails. If every text fails, the search still runs, just without MWST nodes.
            Dim arrTaxRates() As String = Utils.Document.GetTaxRates(Result)

            If arrTaxRates.Length > 0 Then
                For Each sTaxRate As String In arrTaxRates
                    Dim dblTaxRate As Double
                    If Double.TryParse(sTaxRate, NumberStyles.Float, NumberFormatInfo.InvariantInfo, dblTaxRate) = True Then
                        ' Each parsed rate becomes its own MWST child, so two rates such as 19 and
                        ' 7 give two sibling nodes.
                        Dim N As LibDGraph2.DNode = SearchParams.CreateChild("MWST", False)
                        N.SetValueDouble(dblTaxRate)
                    End If
                Next
                Dim Node As LibDGraph2.DNode

                ' These settings point the search at the position table and its total-net column,
                ' so the search result depends on the table rows as they stand when DoSearch is
                ' called.
                Node = SearchParams.CreateChild("RECOALIAS", False)
                Node.SetValueString(csCtxAccPayDefaultClassifierPrefix)
                Node = SearchParams.CreateChild("POSTABLENAME", False)
                Node.SetValueString(gFieldMapping.TableOfPositionData)
                Node = SearchParams.CreateChild("POSVALUENAME", False)
                Node.SetValueString(gFieldMapping.PosTotalNetAmount)
                Node = SearchParams.CreateChild("TOLERANCE", False)
                Node.SetValueDouble(Globals.SPAP.Config.gl_AllowedTolerance)
                ' A value of -1 or less disables the page limit. Otherwise the page is clamped to
                ' the last child page and used as both start and end, so the search covers one
                ' page only. For example, a configured page 5 on a three-page document becomes
                ' page 2.
                If Globals.SPAP.Config.gl_FooterPage > -1 Then
                    Dim nPage As Integer = Globals.SPAP.Config.gl_FooterPage
                    nPage = Math.Min(nPage, SuperDoc.Children.Count - 1)
                    Node = SearchParams.CreateChild("STARTPAGE", False)
                    Node.SetValueInt(nPage)
                    Node = SearchParams.CreateChild("ENDPAGE", False)
                    Node.SetValueInt(nPage)
                End If

                ' A Nothing result means no footer was found, and every later step is skipped.
                Dim FooterResult As RID = footerSearch.DoSearch(Result, SearchParams, SuperDoc)
                ' The footer search reads the position table, so removing totals rows can change
                ' what it finds. That is why it runs a second time only when rows were actually
                ' removed.
                If FooterResult IsNot Nothing AndAlso Globals.SPAP.Config.EnabledFields.GroupPosSinglePrice.IsEnabled Then
                    If RemoveFooterLinesFromTable(Result, FooterResult) = True Then
                        FooterResult = footerSearch.DoSearch(Result, SearchParams, SuperDoc)
                    End If
                End If

                If FooterResult IsNot Nothing Then
                    ' Kopieren der gefundenen Werte aus FooterResult nach Result
                    CopyFooterField(FooterResult, "WARENWERT", Result, gFieldMapping.ValueOfGoods)
                    CopyFooterField(FooterResult, "RABATT", Result, gFieldMapping.Discount)
                    CopyFooterField(FooterResult, "TOTAL", Result, gFieldMapping.GrossAmount)

                    ' The extra charges are copied as a chain: charge n+1 is tried only after
                    ' charge n was copied. When the chain stops because the next target is missing
                    ' from Result, the remaining footer charges are summed into the last filled
                    ' target instead of being lost.
                    If CopyFooterField(FooterResult, "NEBENKOSTEN1", Result, gFieldMapping.ExtraCharges1) Then
                        If CopyFooterField(FooterResult, "NEBENKOSTEN2", Result, gFieldMapping.ExtraCharges2) Then
                            If CopyFooterField(FooterResult, "NEBENKOSTEN3", Result, gFieldMapping.ExtraCharges3) Then
                                ' Spezialfall, dass alle 4 Neben-Kosten-Zeilen von Footer vorhanden.
                                If FooterResult.Regions.ItemExists("NEBENKOSTEN4") Then
                                    ' This reads the text already copied and rounded by
                                    ' CopyFooterField, not the raw footer text.
                                    Dim Value1 As String = Result.Regions.Item(gFieldMapping.ExtraCharges3).ToField.Value.Text
                                    Dim Value2 As String = FooterResult.Regions.Item("NEBENKOSTEN4").ToField.Value.Text

                                    Dim decValue1 As Decimal
                                    Dim decValue2 As Decimal
                                    ' If either text fails to parse, ExtraCharges3 keeps its
                                    ' copied value and NEBENKOSTEN4 is dropped.
                                    If Decimal.TryParse(Value1, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue1) = True AndAlso Decimal.TryParse(Value2, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue2) = True Then
                                        decValue1 = decValue1 + decValue2
                                        Result.Regions.Item(gFieldMapping.ExtraCharges3).ToField.Value.Text = Math.Round(decValue1, 2).ToString(NumberFormatInfo.InvariantInfo)
                                    End If
                                End If
                            Else
                                ' Reached when ExtraCharges3 could not be filled while the footer
                                ' still has NEBENKOSTEN3. The third charge, and the fourth if
                                ' present, are then folded into ExtraCharges2.
                                If FooterResult.Regions.ItemExists("NEBENKOSTEN3") Then
                                    Dim Value1 As String = Result.Regions.Item(gFieldMapping.ExtraCharges2).ToField.Value.Text
                                    Dim Value2 As String = FooterResult.Regions.Item("NEBENKOSTEN3").ToField.Value.Text
                                    Dim strValue3 As String = String.Empty
                                    Dim decValue3 As Decimal = 0
                                    If FooterResult.Regions.ItemExists("NEBENKOSTEN4") Then
                                        strValue3 = FooterResult.Regions.Item("NEBENKOSTEN4").ToField.Value.Text
                                        ' The parse result is ignored. A failed parse sets
                                        ' decValue3 to 0, so an unreadable fourth charge adds
                                        ' nothing.
                                        Decimal.TryParse(strValue3, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue3)
                                    End If

                                    Dim decValue1 As Decimal
                                    Dim decValue2 As Decimal
                                    If Decimal.TryParse(Value1, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue1) = True AndAlso Decimal.TryParse(Value2, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue2) = True Then
                                        ' For example, 3.00 + 1.00 + 0.50 gives "4.50". A missing
                                        ' NEBENKOSTEN4 adds 0.
                                        decValue1 = decValue1 + decValue2 + decValue3
                                        Result.Regions.Item(gFieldMapping.ExtraCharges2).ToField.Value.Text = Math.Round(decValue1, 2).ToString(NumberFormatInfo.InvariantInfo)
                                    End If
                                End If
                            End If
                        Else
                            ' Spezialfall, dass nur zweite von den 4 Neben-Kosten-Zeilen von Footer vorhanden.
                            If FooterResult.Regions.ItemExists("NEBENKOSTEN2") AndAlso Result.Regions.ItemExists(gFieldMapping.ExtraCharges1) Then
                                ' Reached when NEBENKOSTEN1 was not copied. NEBENKOSTEN2, and 3
                                ' and 4 if present, are added onto the text already in
                                ' ExtraCharges1. For example, 5.00 + 2.50 + 1.25 gives "8.75". An
                                ' empty ExtraCharges1 counts as 0; if either of the first two texts
                                ' otherwise fails to parse, the field is left as it was.
                                Dim Value1 As String = Result.Regions.Item(gFieldMapping.ExtraCharges1).ToField.Value.Text
                                Dim Value2 As String = FooterResult.Regions.Item("NEBENKOSTEN2").ToField.Value.Text
                                Dim strValue3 As String = String.Empty
                                Dim strValue4 As String = String.Empty
                                Dim decValue3 As Decimal = 0
                                If FooterResult.Regions.ItemExists("NEBENKOSTEN3") Then
                                    strValue3 = FooterResult.Regions.Item("NEBENKOSTEN3").ToField.Value.Text
                                    Decimal.TryParse(strValue3, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue3)
                                End If
                                Dim decValue4 As Decimal = 0
                                If FooterResult.Regions.ItemExists("NEBENKOSTEN4") Then
                                    strValue4 = FooterResult.Regions.Item("NEBENKOSTEN4").ToField.Value.Text
                                    Decimal.TryParse(strValue4, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue4)
                                End If

                                Dim decValue1 As Decimal
                                Dim decValue2 As Decimal
                                If (String.IsNullOrEmpty(Value1) OrElse Decimal.TryParse(Value1, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue1) = True) AndAlso Decimal.TryParse(Value2, NumberStyles.Float, NumberFormatInfo.InvariantInfo, decValue2) = True Then
                                    decValue1 = decValue1 + decValue2 + decValue3 + decValue4
                                    Result.Regions.Item(gFieldMapping.ExtraCharges1).ToField.Value.Text = Math.Round(decValue1, 2).ToString(NumberFormatInfo.InvariantInfo)
                                End If
                            End If
                        End If
                    End If
                    ' Each net/tax pair is independent of the others. A tax amount is copied only
                    ' when its net amount was copied, so a lone MWST2 without NETTO2 is never
                    ' written.
                    If CopyFooterField(FooterResult, "NETTO1", Result, gFieldMapping.NetAmount1) Then
                        CopyFooterField(FooterResult, "MWST1", Result, gFieldMapping.TaxAmount1)
                    End If
                    If CopyFooterField(FooterResult, "NETTO2", Result, gFieldMapping.NetAmount2) Then
                        CopyFooterField(FooterResult, "MWST2", Result, gFieldMapping.TaxAmount2)
                    End If
                    If CopyFooterField(FooterResult, "NETTO3", Result, gFieldMapping.NetAmount3) Then
                        CopyFooterField(FooterResult, "MWST3", Result, gFieldMapping.TaxAmount3)
                    End If
                    If CopyFooterField(FooterResult, "NETTO4", Result, gFieldMapping.NetAmount4) Then
                        CopyFooterField(FooterResult, "MWST4", Result, gFieldMapping.TaxAmount4)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns True only when both the target exists in Result and the region exists in the
        ''' footer, and the copy was made. Callers use this to decide whether to try the next region
        ''' in a chain. Box, value and sheet index are taken from the footer, and the sheet side is
        ''' set to unknown.
        ''' </summary>
        Private Function CopyFooterField(footerResult As RID, footerRegion As String, Result As RID, targetRegion As String) As Boolean
            ' An empty region name, as with an unmapped field, returns False before any lookup.
            If footerRegion = "" Or targetRegion = "" Then Return False
            If Result.Regions.ItemExists(targetRegion) = True AndAlso footerResult.Regions.ItemExists(footerRegion) = True Then
                Result.Regions.Item(targetRegion).ToField.BoundingBox.Assign(footerResult.Regions.Item(footerRegion).ToField.BoundingBox)
                Result.Regions.Item(targetRegion).ToField.Value.AssignEx(footerResult.Regions.Item(footerRegion).ToField.Value)
                Result.Regions.Item(targetRegion).ToField.SetSheetRef(footerResult.Regions.Item(footerRegion).ToField.SheetIndex, Zendelor.AddIn.DRID.ESheetSide.SIDE_UNKNOWN)
                ' A text that does not parse as an invariant decimal, an empty text included, is
                ' kept as copied. Math.Round rounds half to even, so "1234.567"
                ' becomes "1234.57" and "0.125" becomes "0.12".
                Dim decText As Decimal
                ' NumberStyles.Number accepts a comma group separator, unlike the Float style used
                ' elsewhere. So "1,234.5" is rewritten as "1234.5".
                If Decimal.TryParse(Result.Regions.Item(targetRegion).ToField.Value.Text, NumberStyles.Number, NumberFormatInfo.InvariantInfo, decText) Then
                    Result.Regions.Item(targetRegion).ToField.Value.Text = Math.Round(decText, 2).ToString(NumberFormatInfo.InvariantInfo)
                End If

                Return True
            End If

            Return False
        End Function


        ' Feststellung ob eine Zeile mit Footer-Daten in der Positions-Tabelle vorliegt und entsprechende Zeilen löschen
        Private Function RemoveFooterLinesFromTable(Result As RID, FooterResult As RID) As Boolean
            ' Returns True when at least one row was removed. Three passes may remove rows: a
            ' bottom-up check of the last three rows, a rate check on the last row that runs only
            ' if the first pass removed nothing, and a net-versus-single-price check that always
            ' runs. A missing table or an empty table returns False.
            Dim tabPos As Table = Nothing

            If (Result.Regions.ItemExists(gFieldMapping.TableOfPositionData)) Then
                tabPos = Result.Regions.Item(gFieldMapping.TableOfPositionData).ToTable()
            Else
                Return False
            End If

            Dim result_modified As Boolean = False
            If tabPos.Rows.Count = 0 Then
                Return result_modified
            End If

            ' Without net, tax and gross mappings the footer cannot be compared to table rows, so
            ' nothing is removed.
            If (gFieldMapping.NetAmount1.Length = 0 Or gFieldMapping.TaxAmount1.Length = 0 Or gFieldMapping.GrossAmount.Length = 0) Then
                log_debug("RemoveFooterLinesFromTable", "Footer line removal in table skipped, because footer field mapping is incomplete " +
                          "(fields might be disabled)")
                Return result_modified
            End If

            'falls in der footersuche kein Mehrwertsteuerbetrag gefunden wurde, bzw Mehrwertsteuer entfernt wurde
            If FooterResult.Regions.ItemExists("MWST1") AndAlso tDblVal(GetOutputRegion(FooterResult, "MWST1").Value.Text) = 0 Then Return result_modified

            ' Feststellen bis zu welcher Seite, Prozente und y-koordinate von Footer: unsere gefundene Footer Region aus FooterResult
            Dim sheetIndexFooter As Integer = 0
            ' The sheet index and side start at 0 and only grow. 9999 is the top used when none of
            ' the three fields has a box, so a row then has to reach down to 9999 to qualify.
            Dim sheetSideFooter As Integer = 0
            Dim yTopShow As Integer = 9999

            'footer-seitenindex, prozent und untere grenze anhand  netto1, mwst1 und total feststellen
            Dim arrFooterFields As String() = {"NETTO1", "MWST1", "TOTAL"}
            ' Takes the highest sheet index and side, and the smallest top, over NETTO1, MWST1 and
            ' TOTAL. For example, NETTO1 at top 2400 and TOTAL at top 2550 give yTopShow 2400.
            For Each sFooterField In arrFooterFields
                Dim f As Field = GetOutputRegion(FooterResult, sFooterField)
                If f IsNot Nothing AndAlso Not f.BoundingBox.IsEmpty Then
                    If f.SheetIndex > sheetIndexFooter Then sheetIndexFooter = f.SheetIndex
                    If f.SheetSide > sheetSideFooter Then sheetSideFooter = f.SheetSide
                    If f.BoundingBox.Top < yTopShow Then yTopShow = f.BoundingBox.Top
                End If
            Next

            ' Kopieren der Footer-Werte in lokale Variablen
            Dim pctRateFooter As Double
            Dim netF1 As Double
            Dim RegionNetto1Foot As Field = GetOutputRegion(FooterResult, "NETTO1")
            Dim RegionTotalFoot As Field = GetOutputRegion(FooterResult, "TOTAL")
            ' A missing NETTO1 counts as 0, so only rows whose total is exactly 0 match it in the
            ' check below.
            If RegionNetto1Foot IsNot Nothing Then
                netF1 = tDblVal(RegionNetto1Foot.Value.Text)
            Else
                netF1 = 0
            End If
            Dim total As Double
            ' TOTAL is needed for the row comparison, so the function returns without changes when
            ' the footer has no TOTAL.
            If RegionTotalFoot IsNot Nothing Then
                total = tDblVal(RegionTotalFoot.Value.Text)
            Else
                Return result_modified
            End If

            ' Annahme: nach AnnotationText direkt gibt es Buchungszeilen, daher minimum 3
            Dim iRowStart As Integer = Math.Max(tabPos.Rows.Count - 3, 0)
            ' Only the last three rows are visited, going from the bottom up, so removing a row by
            ' index never shifts a row still to be checked. With 10 rows this visits indices 9, 8
            ' and 7; with 2 rows it visits 1 and 0.
            For iRowTab = tabPos.Rows.Count - 1 To iRowStart Step -1
                ' Überprüfen ob Zeilen  in Positionstabelle gleich eine von der Footerzeile ist
                Dim rowTab As Row = tabPos.Rows.Item(iRowTab)
                ' A row is a candidate only if it lies on the footer's sheet and side and its
                ' bottom reaches the top of the footer area.
                If rowTab.SheetIndex = sheetIndexFooter And rowTab.SheetSide = sheetSideFooter And rowTab.BoundingBox.Bottom >= yTopShow Then
                    'wir prüfen ob es eine footer-zeile ist (durch infozeile)
                    If gFieldMapping.PosQuantity.Length = 0 Or gFieldMapping.PosSinglePrice.Length = 0 Or gFieldMapping.PosTotalNetAmount.Length = 0 Or gFieldMapping.PosDiscountRate.Length = 0 Then
                        log_debug("RemoveFooterLinesFromTable", "Fieldmapping incomplete, some Pos... field of table missing! " +
                                  "Deleting row (" & iRowTab.ToString & "): " & PrintRowContent(rowTab))
                        tabPos.Rows.Remove(iRowTab)
                        result_modified = True
                        Continue For
                    End If

                    Dim regQtyPos As Field = GetOutputRegion(rowTab, gFieldMapping.PosQuantity).ToField
                    Dim regPriceStkPos As Field = GetOutputRegion(rowTab, gFieldMapping.PosSinglePrice).ToField
                    Dim regTotalPos As Field = GetOutputRegion(rowTab, gFieldMapping.PosTotalNetAmount).ToField

                    Dim sMengePos As String = regQtyPos.Value.Text
                    Dim sZeilensumme As String = regTotalPos.Value.Text

                    ' An empty rule state counts as dirty, just as a state that IsTableBadRule
                    ' flags does.
                    Dim vRowState As String = Utils.Table.CheckRule(Globals.SPAP.TableFinder, Result, rowTab)
                    Dim rowIsDirty As Boolean = String.IsNullOrEmpty(vRowState) OrElse Utils.Table.IsTableBadRule(vRowState)

                    ' Uses exact Double equality. A row total "119.00" matches a TOTAL of 119.00,
                    ' but 118.999 does not. A dirty row is removed whatever its values.
                    If rowIsDirty Or tDblVal(sZeilensumme) = netF1 Or tDblVal(sZeilensumme) = total Then
                        'this seems to be a footer line with totals in the table-> delete it
                        log_debug("RemoveFooterLinesFromTable", "Footer line in table found (" & iRowTab.ToString & "): " & PrintRowContent(rowTab))
                        tabPos.Rows.Remove(iRowTab)
                        result_modified = True
                    ElseIf FieldsOverlap(regPriceStkPos, RegionNetto1Foot) Or FieldsOverlap(regQtyPos, RegionNetto1Foot) Or FieldsOverlap(regTotalPos, RegionTotalFoot) Then
                        log_debug("RemoveFooterLinesFromTable", "Footer values found in table line " & iRowTab.ToString & ": " & PrintRowContent(rowTab))
                        tabPos.Rows.Remove(iRowTab)
                        result_modified = True
                    Else
                        log_debug("RemoveFooterLinesFromTable", "Footer line in table found (" & iRowTab.ToString & "): " & PrintRowContent(rowTab) & ", but line quality is perfect. No line removal")
                    End If
                End If
            Next

            'last table line contains the footer page totals row
            If Not result_modified Then
                ' Runs only when the first pass removed nothing. For each pair i, the rate is 100
                ' * MWSTi / NETTOi. For example, net 200 and tax 38 give 19. The last row is
                ' removed when its price is 19 and its quantity is 200 within 0.001, or the other
                ' way round. Each pair can remove a further last row.
                For i = 1 To 4
                    If tabPos.Rows.Count < 1 Then Exit For
                    Dim regTax As Field = GetOutputRegion(FooterResult, "MWST" & i.ToString)
                    RegionNetto1Foot = GetOutputRegion(FooterResult, "NETTO" & i.ToString)
                    If RegionNetto1Foot IsNot Nothing Then
                        netF1 = tDblVal(RegionNetto1Foot.Value.Text)
                    Else
                        netF1 = 0
                    End If
                    ' The loop stops at the first missing MWST region, so MWST3 is never looked at
                    ' when MWST2 is absent.
                    If regTax Is Nothing Then Exit For
                    Dim taxF1 As Double = tDblVal(regTax.Value.Text)

                    ' A zero net or tax amount skips this pair. This also keeps the division below
                    ' from dividing by zero.
                    If taxF1 <> 0 And netF1 <> 0 Then
                        pctRateFooter = 100 * taxF1 / netF1
                        Dim lastrow As Row = tabPos.Rows(tabPos.Rows.Count - 1)
                        Dim pricePos As Field = lastrow.Regions(gFieldMapping.PosSinglePrice).ToField
                        Dim regQtyPos As Field = lastrow.Regions(gFieldMapping.PosQuantity).ToField
                        Dim pricePosValue As Double = tDblVal(pricePos.Value.Text)
                        Dim regQtyPosValue As Double = tDblVal(regQtyPos.Value.Text)

                        'footer rows -> no nec. check + delete
                        ' Werte koennen auch vertauscht sein (Nettobetrag & MwSt)
                        If (Math.Abs(pricePosValue - pctRateFooter) < 0.001 And Math.Abs(regQtyPosValue - netF1) < 0.001) _
                             OrElse (Math.Abs(regQtyPosValue - pctRateFooter) < 0.001 And Math.Abs(pricePosValue - netF1) < 0.001) Then
                            log_debug("RemoveFooterLinesFromTable", "Footer values found in last table line: " & PrintRowContent(lastrow))
                            tabPos.Rows.Remove(tabPos.Rows.Count - 1)
                            result_modified = True
                        End If
                    End If

                Next
            End If


            'bis die tabelle auf 0 reduziert wird -> weil footerwerte gefunden wurden, die nicht in tabellenzeile standen
            For i = 1 To 4
                ' Runs every time. A NETTO region with text but no box was found without a
                ' position. If the last row's single price has the very same text, the row is
                ' taken as that footer line. The loop stops at the first missing NETTO region.
                If tabPos.Rows.Count < 1 Then Exit For
                RegionNetto1Foot = GetOutputRegion(FooterResult, "NETTO" & i.ToString)
                If RegionNetto1Foot Is Nothing Then Exit For
                If RegionNetto1Foot.BoundingBox.IsEmpty AndAlso tabPos.Rows.Count > 0 AndAlso RegionNetto1Foot.Value.Text.Length > 0 Then
                    Dim lastrow As Row = tabPos.Rows(tabPos.Rows.Count - 1)
                    Dim pricingUnitPos As Field = lastrow.Regions(gFieldMapping.PosPricingUnit).ToField
                    ' Pricing-unit text on the last row ends the whole function at once, even if
                    ' earlier passes already set result_modified.
                    If Not String.IsNullOrEmpty(pricingUnitPos.Value.Text) Then Return result_modified
                    Dim pricePos As Field = lastrow.Regions(gFieldMapping.PosSinglePrice).ToField
                    ' This is a plain string comparison, so "100.00" and "100.0" do not match.
                    If pricePos.Value.Text = RegionNetto1Foot.Value.Text Then
                        'footer net1 value from single price in row, no necessary check required
                        RegionNetto1Foot.BoundingBox.Assign(pricePos.BoundingBox)
                        tabPos.Rows.Remove(tabPos.Rows.Count - 1)
                        result_modified = True
                    End If
                End If
            Next
            Return result_modified
        End Function

        ''' <summary>
        ''' Returns True only when the union of the two boxes is no larger than their intersection,
        ''' which happens only for identical boxes. For example, (0,0,10,10) against itself gives
        ''' True, while (0,0,10,10) against (5,0,10,10) gives intersection 50 and union 150, so
        ''' False. Nothing or an empty box gives False.
        ''' </summary>
        Private Function FieldsOverlap(Field1 As Field, Field2 As Field) As Boolean
            If Field1 Is Nothing OrElse Field1.BoundingBox.IsEmpty Then Return False
            If Field2 Is Nothing OrElse Field2.BoundingBox.IsEmpty Then Return False

            Dim rec1 As New System.Drawing.Rectangle(Field1.BoundingBox.Left, Field1.BoundingBox.Top, Field1.BoundingBox.Width, Field1.BoundingBox.Height)
            Dim rec2 As New System.Drawing.Rectangle(Field2.BoundingBox.Left, Field2.BoundingBox.Top, Field2.BoundingBox.Width, Field2.BoundingBox.Height)

            Dim recOverlap As System.Drawing.Rectangle = System.Drawing.Rectangle.Intersect(rec1, rec2)

            If recOverlap.IsEmpty Then Return False

            Dim recUnited As System.Drawing.Rectangle = System.Drawing.Rectangle.Union(rec1, rec2)

            If (recUnited.Width * recUnited.Height) > recOverlap.Width * recOverlap.Height Then
                'no big overlapping
                Return False
            End If

            Return True
        End Function

        Private Function PrintRowContent(row As Row) As String
            Dim result As String = ""

            ' Only field regions with non-empty text are listed, in region order. This gives, for
            ' example, "Qty=2, Price=9.50".
            For Each Field As Zendelor.AddIn.DRID.Region In row.Regions
                If Field.RegionType = ERegionType.FIELD Then
                    Dim regField As Field = Field.ToField
                    If regField.Value IsNot Nothing AndAlso
                        Not String.IsNullOrEmpty(regField.Value.Text) Then
                        result = result & Field.Name & "=" & regField.Value.Text & ", "
                    End If
                End If
            Next

            ' Removes the trailing ", " left by the last entry. An empty row returns "".
            If result.Length > 0 Then result = result.Remove(result.Length - 2)
            Return result
        End Function

        ''' <summary>
        ''' Returns whatever the chosen builder returns. A configuration flag chooses the builder.
        ''' </summary>
        Friend Function OnExport_Invoices(SuperDoc As SuperDoc, ResultIn As RID, ResultOut As RID) As Boolean
            Dim Rc As Boolean

            log_debug("OnExport_Invoices", "Start")

            If Globals.SPAP.Config.gl_ExportFuerSAPUploadUmformatieren = True Then
                Rc = OnExport_Invoices_CreateSAPResultOut(SuperDoc, ResultIn, ResultOut)
            Else
                Rc = OnExport_Invoices_CreateNormalResultOut(SuperDoc, ResultIn, ResultOut)
            End If

            Return Rc

        End Function

        ''' <summary>
        ''' Always returns True. Every field region is handed to ExportCopyFormatField. A table is
        ''' exported only when disabled fields are exported or the table is enabled, and columns are
        ''' filtered the same way. Every cell of each input row is passed on, along with the row's
        ''' box and sheet reference.
        ''' </summary>
        Friend Function OnExport_Invoices_CreateNormalResultOut(SuperDoc As SuperDoc, ResultIn As RID, ResultOut As RID) As Boolean

            For Each Valid As Zendelor.AddIn.DRID.Region In ResultIn.Regions
                Select Case Valid.RegionType
                    Case ERegionType.FIELD
                        ExportCopyFormatField(ResultIn, Valid.Name, ResultOut, Valid.Name, EFieldFormat.None)

                    Case ERegionType.TABLE
                        If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.IsEnabled(Valid.Name) = True Then
                            Dim tableOut As Zendelor.AddIn.DRID.Table = ResultOut.Regions.Create(Valid.Name, ERegionType.TABLE).ToTable
                            For Each validColumn As Zendelor.AddIn.DRID.Column In Valid.ToTable.Columns
                                If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.IsEnabled(validColumn.Name) = True Then
                                    tableOut.Columns.Create(validColumn.Name, ERegionType.FIELD)
                                End If
                            Next
                            For Each rowInp As Zendelor.AddIn.DRID.Row In Valid.ToTable.Rows
                                ' A new output row is created for every input row, so row order
                                ' and count match the input table.
                                Dim rowOut As Row = tableOut.Rows.Create(-1)
                                For Each cellInp As Zendelor.AddIn.DRID.Region In rowInp.Regions
                                    ExportCopyFormatTableField(rowInp, cellInp.Name, rowOut, cellInp.Name, EFieldFormat.None)
                                Next
                                rowOut.BoundingBox.Assign(rowInp.BoundingBox)
                                rowOut.SetSheetRef(rowInp.SheetIndex, rowInp.SheetSide)

                                ' Position text is filled per row only when the article-text field
                                ' is enabled, text is not loaded from the transaction, and
                                ' position-text extraction is on.
                                If Globals.SPAP.Config.EnabledFields.PosArticleText.isEnabled = True AndAlso
                                   Globals.SPAP.Config.gl_LoadPosTextFromTransaction = False AndAlso
                                   Globals.SPAP.Config.gl_ExportExtractPositionText = True Then
                                    ExportPosFillText(SuperDoc, ResultIn, rowOut, gFieldMapping.PosArticleText)
                                End If
                            Next

                        End If
                End Select
            Next
            'Export Buchungs.nr/Belegnr
            ExportAddKeyValue(SuperDoc, ResultIn, ResultOut)

            'if enabled, export fulltext
            If Globals.SPAP.Config.gl_ExportFulltext Then
                ' Len returns 0 for both Nothing and an empty mapping. Either case logs an error
                ' instead of exporting full text.
                If Len(gFieldMapping.ExportFullText) > 0 Then
                    ExportFillFullText(SuperDoc, ResultIn, ResultOut, gFieldMapping.ExportFullText)
                Else
                    log_error("OnExport_Invoices_CreateNormalResultOut", "region name for full text export is not defined and function is enabled!")
                End If
            End If

            ' Tags on the messages region are cleared last, after all other regions and values
            ' have been written to ResultOut.
            Dim RegionTagManager As CRegionTagManager = CRegionTagManager.GetNewCRegionTagManager
            RegionTagManager.ClearRegionTags(ResultOut.Regions.Item(Globals.SPAP.Config.gl_RegionNameMessages))

            log_debug("OnExport_Invoices_CreateNormalResultOut", "done")
            Return True
        End Function

    End Class

End Namespace
