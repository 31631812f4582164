' Builds the request that turns a verify field into a database lookup, as a nested object array of
' table name, column names, per-column search values, several per-column setting arrays and
' per-column captions. The field name picks one of three layouts. The creditor id and tax id
' fields use the creditor table. Line-item fields use the position table with values from the same
' row. The header order number uses the position table keyed by creditor and order number. Values
' come from other regions of the same RID or row, and SPAP configuration switches decide whether
' each is copied or blanked. The result is Nothing when the configuration is databaseless, when
' the verify component cannot be obtained, or when the field matches none of the cases.
Option Strict Off
Option Explicit On

Imports BRAROZO.X4D.CAT

Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DDatabase
Imports Zendelor.AddIn.DText
Imports Zendelor.AddIn.DVerify

Imports BRAROZO.X4D.SPAP.CountryExtractor

Namespace SPAP
Partial Friend Class VerifyHandler

#Region "  EVENTS OF REGION VERIFY "

    ''' <summary>
    ''' The VarVal-field should be piped into the database search. Herefore the values
    ''' to be searched against can be modified. Moreover the column headings and 
    ''' the table heading can be modified.
    ''' inputvariables:  drField: Field containing the search value
    ''' </summary>
    Friend Function Verify_OnPrepareDBSearch(drField As Zendelor.AddIn.DRID.Field) As Object

        ' Leaving before any assignment keeps the function's return value at Nothing, so with the
        ' databaseless switch on no search is prepared for any field.
        If Globals.SPAP.Config.gl_Databaseless Then Exit Function

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Init work variables                                                    '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim strOrderNo As String = ""
        ' All search values start empty, so a missing region or a value blanked by a copy switch
        ' reaches the values array as an empty string rather than Nothing.
        Dim strCreditorId As String = ""
        Dim strVat As String = ""
        Dim strSalesTax As String = ""
        Dim strCompanyCode As String = ""


        ' document and superDoc are only passed to GetComponent, while rid is read in every branch
        ' afterwards, so that call is what supplies the recognition data the branches rely on.
        Dim document As Zendelor.AddIn.DCore.Document = Nothing
        Dim rid As Zendelor.AddIn.DRID.RID = Nothing
        Dim superDoc As Zendelor.AddIn.DCore.SuperDoc = Nothing


        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Run checks and assignments                                             '
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If CVerifyCorePointer.GetComponent(document, superDoc, rid) Then

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Special handling regarding Creditor Id                              '
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Select Case drField.Name

                ' All three creditor identity fields share one creditor-table layout; which field
                ' triggered the search only decides which collected values survive the copy
                ' switches below.
                Case Globals.gFieldMapping.CreditorId, _
                    Globals.gFieldMapping.CreditorSalesTaxId, _
                    Globals.gFieldMapping.CreditorTaxId


                    ' Each value is read from its own sibling region whichever of the three fields
                    ' triggered the search, and a region that does not exist leaves its value
                    ' empty.
                    If rid.Regions.ItemExists(Globals.gFieldMapping.CreditorId) Then
                        strCreditorId = Trim(rid.Regions(Globals.gFieldMapping.CreditorId).ToField().Value.Text)
                    End If

                    If rid.Regions.ItemExists(Globals.gFieldMapping.CreditorTaxId) Then
                        strVat = Trim(rid.Regions(Globals.gFieldMapping.CreditorTaxId).ToField().Value.Text)
                    End If

                    If rid.Regions.ItemExists(Globals.gFieldMapping.CreditorSalesTaxId) Then
                        strSalesTax = Trim(rid.Regions(Globals.gFieldMapping.CreditorSalesTaxId).ToField().Value.Text)
                    End If

                    ' Company code is collected only when both switches are on; if either is off
                    ' it stays empty even though a CompanyCode region exists.
                    If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver AndAlso Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                        If rid.Regions.ItemExists(Globals.gFieldMapping.CompanyCode) Then
                            strCompanyCode = Trim(rid.Regions(Globals.gFieldMapping.CompanyCode).ToField().Value.Text)
                        End If

                    End If

                    ' Second pass over the field name to apply the copy switches, now that every
                    ' candidate value has been read.
                    Select Case drField.Name
                        Case Globals.gFieldMapping.CreditorId
                            ' From the creditor id field the tax values are kept only with the VAT
                            ' copy switch on. Example: Copy_VatNo False and Copy_CreditorId True
                            ' sends the creditor id with both tax columns empty.
                            If Globals.SPAP.Config.gl_PrepareDBSearch_Copy_VatNo = False Then
                                strSalesTax = ""
                                strVat = ""
                            End If
                            If Globals.SPAP.Config.gl_PrepareDBSearch_Copy_CreditorId = False Then
                                strCreditorId = ""
                            End If
                            ' The company code copy switch is consulted only when company code is
                            ' found via the receiver; if FilterOnCompanyCode was off the value is
                            ' already empty from above.
                            If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                                If Globals.SPAP.Config.gl_PrepareDBSearch_Copy_CompanyCode = False Then
                                    strCompanyCode = ""
                                End If
                            End If
                        ' From either tax field the two tax values are never cleared, because the
                        ' VAT copy switch is not checked in this branch; only creditor id and
                        ' company code depend on their switches.
                        Case Globals.gFieldMapping.CreditorSalesTaxId, Globals.gFieldMapping.CreditorTaxId
                            If Globals.SPAP.Config.gl_PrepareDBSearch_Copy_CreditorId = False Then
                                strCreditorId = ""
                            End If
                            If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                                If Globals.SPAP.Config.gl_PrepareDBSearch_Copy_CompanyCode = False Then
                                    strCompanyCode = ""
                                End If
                            End If

                    End Select




                    'Hide bank account fields
                    If Globals.SPAP.Config.gl_PrepareDBSearch_HideBankAccount Then
                        ' Nine columns without bank number and account number. Values line up by
                        ' index: 0 to 4 (name, zip, city, country, IBAN) are empty, and 5 to 8
                        ' carry VAT, sales tax, creditor id and company code for ColumnTaxId,
                        ' ColumnSalesTaxId, ColumnId and ColumnCompanyCode. The other branch
                        ' inserts BankNumber and AccountNumber after IBAN, which shifts those four
                        ' values to indexes 7 to 10. In both branches every setting and caption
                        ' array needs exactly one entry per column, and a trailing Nothing ends
                        ' the outer array.
                        Verify_OnPrepareDBSearch = _
                        New Object() {Globals.gDatabaseMapping.CreditorData.Name, _
                        New Object() {gDatabaseMapping.CreditorData.ColumnName, _
                        gDatabaseMapping.CreditorData.ColumnZip, _
                        gDatabaseMapping.CreditorData.ColumnCity, _
                        gDatabaseMapping.CreditorData.ColumnCountryCode, _
                        gDatabaseMapping.CreditorData.ColumnIBAN, _
                        gDatabaseMapping.CreditorData.ColumnTaxId, _
                        gDatabaseMapping.CreditorData.ColumnSalesTaxId, _
                        gDatabaseMapping.CreditorData.ColumnId, _
                        gDatabaseMapping.CreditorData.ColumnCompanyCode}, _
                        New Object() {"", "", "", "", "", _
                        strVat, strSalesTax, Trim(strCreditorId), Trim(strCompanyCode)}, _
                        New Object() {"11", "9", "11", _
                        "11", "9", "9", _
                        "9", "9", "9"}, _
                        New Object() {"true", "true", "true", _
                        "true", "true", "true", _
                        "true", "true", "false"}, _
                        New Object() {"true", "true", "true", _
                        "false", "true", "true", _
                        "true", "false", "true"}, _
                        New Object() {"true", "false", "false", _
                        "false", "false", "false", _
                        "false", "false", "false"}, _
                        New Object() {gBooster.GetErrorPattern(135, "Kreditor", "").Text, _
                        gBooster.GetErrorPattern(136, "PLZ", "").Text, _
                        gBooster.GetErrorPattern(137, "Ort", "").Text, _
                        gBooster.GetErrorPattern(138, "Land", "").Text, _
                        gBooster.GetErrorPattern(406, "IBAN", "").Text, _
                        gBooster.GetErrorPattern(141, "St-Nr", "").Text, _
                        gBooster.GetErrorPattern(142, "UStId", "").Text, _
                        gBooster.GetErrorPattern(143, "Lieferanten-Nr", "").Text, _
                        gBooster.GetErrorPattern(216, "Bukrs", "").Text}, _
                        Nothing}
                    Else
                        'Do not hide bank account fields
                        Verify_OnPrepareDBSearch = _
                            New Object() {Globals.gDatabaseMapping.CreditorData.Name, _
                            New Object() {gDatabaseMapping.CreditorData.ColumnName, _
                            gDatabaseMapping.CreditorData.ColumnZip, _
                            gDatabaseMapping.CreditorData.ColumnCity, _
                            gDatabaseMapping.CreditorData.ColumnCountryCode, _
                            gDatabaseMapping.CreditorData.ColumnIBAN, _
                            gDatabaseMapping.CreditorData.ColumnBankNumber, _
                            gDatabaseMapping.CreditorData.ColumnAccountNumber, _
                            gDatabaseMapping.CreditorData.ColumnTaxId, _
                            gDatabaseMapping.CreditorData.ColumnSalesTaxId, _
                            gDatabaseMapping.CreditorData.ColumnId, _
                            gDatabaseMapping.CreditorData.ColumnCompanyCode}, _
                            New Object() {"", "", "", "", "", "", "", _
                             strVat, strSalesTax, Trim(strCreditorId), Trim(strCompanyCode)}, _
                            New Object() {"11", "9", "11", _
                            "11", "9", "9", "9", _
                            "9", "9", "9", "9"}, _
                            New Object() {"true", "true", "true", _
                            "true", "true", "true", "true", _
                            "true", "true", "true", "false"}, _
                            New Object() {"true", "true", "true", _
                             "false", "true", "true", "true", "true", "true", "false", "true"}, _
                            New Object() {"true", "false", "false", _
                             "false", "false", "false", "false", "false", "false", "false", "false"}, _
                            New Object() {gBooster.GetErrorPattern(135, "Kreditor", "").Text, _
                            gBooster.GetErrorPattern(136, "PLZ", "").Text, _
                            gBooster.GetErrorPattern(137, "Ort", "").Text, _
                            gBooster.GetErrorPattern(138, "Land", "").Text, _
                            gBooster.GetErrorPattern(406, "IBAN", "").Text, _
                            gBooster.GetErrorPattern(139, "BLZ", "").Text, _
                            gBooster.GetErrorPattern(140, "Konto", "").Text, _
                            gBooster.GetErrorPattern(141, "St-Nr", "").Text, _
                            gBooster.GetErrorPattern(142, "UStId", "").Text, _
                            gBooster.GetErrorPattern(143, "Lieferanten-Nr", "").Text, _
                            gBooster.GetErrorPattern(216, "Bukrs", "").Text}, _
                            Nothing}
                    End If


                    Exit Function

                ' Line-item fields of the position table: the search uses the current row's order
                ' number, order item, quantity and single price, plus the header creditor id when
                ' copying is enabled.
                Case GLOBALS.gFieldMapping.PosNumber, _
                      GLOBALS.gFieldMapping.PosOrderNumber, _
                      GLOBALS.gFieldMapping.PosOrderItem, _
                      GLOBALS.gFieldMapping.PosQuantity, _
                      GLOBALS.gFieldMapping.PosQuantityUnit, _
                      GLOBALS.gFieldMapping.PosPricingUnit, _
                      GLOBALS.gFieldMapping.PosSinglePrice, _
                      GLOBALS.gFieldMapping.PosTotalNetAmount

                    strCreditorId = ""
                    ' The creditor id is copied only with the switch on and only when its region's
                    ' state is at least FullMachineRead, so a lower-state value is left out;
                    ' unlike the other cases it is not trimmed.
                    If Globals.SPAP.Config.gl_PrepareDBSearch_Copy_CreditorId Then

                        ' When the field's parent is a field region, the creditor region is looked
                        ' up in the current rid; otherwise the parent's parent is converted to the
                        ' RID that holds the header regions.
                        If drField.Parent.RegionType = Zendelor.AddIn.DRID.ERegionType.ertField Then
                            If rid.Regions.ItemExists(Globals.gFieldMapping.CreditorId) Then
                                If (rid.Regions.Item(Globals.gFieldMapping.CreditorId).State >= Zendelor.AddIn.DRID.EState.FullMachineRead) Then
                                    strCreditorId = rid.Regions.Item(Globals.gFieldMapping.CreditorId).ToField().Value.Text
                                End If
                            End If
                        Else
                            If drField.Parent.Parent.ToRID().Regions.ItemExists(GLOBALS.gFieldMapping.CreditorId) Then
                                If (drField.Parent.Parent.ToRID().Regions.Item(GLOBALS.gFieldMapping.CreditorId).State >= Zendelor.AddIn.DRID.EState.FullMachineRead) Then
                                    strCreditorId = drField.Parent.Parent.ToRID().Regions.Item(GLOBALS.gFieldMapping.CreditorId).ToField().Value.Text
                                End If
                            End If
                        End If
                    End If
                    ' RowIndex selects the row of the parent table, so the cells read below belong
                    ' to the same line item as the triggering field.
                    Dim intRowIndex As Int32 = drField.RowIndex
                    Dim drTabl As Zendelor.AddIn.DRID.Table = drField.Parent.ToTable()
                    Dim drRow As Zendelor.AddIn.DRID.Row = drTabl.Rows(intRowIndex)
                    Dim strOrderNumber As String = ""
                    Dim drOrderNumber As Zendelor.AddIn.DRID.Field
                    ' The order number is taken whenever its cell exists, with no state check; the
                    ' order item, quantity and price cells below are used only when their state is
                    ' above Reference.
                    If drRow.Regions.ItemExists(GLOBALS.gFieldMapping.PosOrderNumber) Then
                        drOrderNumber = drRow.Regions.Item(GLOBALS.gFieldMapping.PosOrderNumber).ToField
                        strOrderNumber = Trim(drOrderNumber.Value.Text)
                    End If

                    Dim strOrderPosition As String = ""
                    Dim drOrderPosition As Zendelor.AddIn.DRID.Field
                    If drRow.Regions.ItemExists(Globals.gFieldMapping.PosOrderItem) Then
                        drOrderPosition = drRow.Regions(Globals.gFieldMapping.PosOrderItem).ToField
                        If drOrderPosition.State > EState.Reference Then
                            strOrderPosition = Trim(drOrderPosition.Value.Text)
                        End If
                    End If

                    Dim strWeight As String = ""
                    Dim drWeight As Zendelor.AddIn.DRID.Field
                    If drRow.Regions.ItemExists(GLOBALS.gFieldMapping.PosQuantity) Then
                        drWeight = drRow.Regions.Item(GLOBALS.gFieldMapping.PosQuantity).ToField
                        If drWeight.State > EState.Reference Then
                            ' Only the quantity passes through tDblVal, so its search value is
                            ' that helper's result rather than the raw cell text.
                            strWeight = tDblVal(Trim(drWeight.Value.Text))
                        End If
                    End If

                    Dim strNetoPrice As String = ""
                    Dim drPrice As Zendelor.AddIn.DRID.Field
                    If drRow.Regions.ItemExists(GLOBALS.gFieldMapping.PosSinglePrice) Then
                        drPrice = drRow.Regions(GLOBALS.gFieldMapping.PosSinglePrice).ToField
                        If drPrice.State > EState.Reference Then
                            strNetoPrice = Trim(drPrice.Value.Text)
                        End If
                    End If

                    ' Eight slots: 0 table name, 1 column names, 2 values, 3 to 6 per-column
                    ' setting arrays, 7 captions; unlike the creditor layout there is no trailing
                    ' Nothing.
                    Dim objResult(7) As Object

                    ' Only one of these three receives the creditor id. The column layout chosen
                    ' below decides which, so that the id lands at the index of ColumnCreditorId;
                    ' the other two stay empty.
                    Dim strPosId As String = ""
                    Dim strPosNetAmount As String = ""
                    Dim strCreditorIdFilter As String = ""

                    objResult(0) = Globals.gDatabaseMapping.PositionData.Name

                    ' Both optional columns are configured and reported present by
                    ' tStammColumnExists, giving ten columns with ColumnCreditorId last at index
                    ' 9, so the id goes to strCreditorIdFilter. VB's And evaluates every operand,
                    ' so the existence checks run even for an empty column name.
                    If Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount) And _
                        Globals.gDatabaseMapping.PositionData.ColumnArticleNumber <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnArticleNumber) Then

                        objResult(1) = New Object() {Globals.gDatabaseMapping.PositionData.ColumnOrderNumber, Globals.gDatabaseMapping.PositionData.ColumnOrderItem, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnQuantity, Globals.gDatabaseMapping.PositionData.ColumnQuantityUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnSinglePrice, gDatabaseMapping.PositionData.ColumnPricingUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount, Globals.gDatabaseMapping.PositionData.ColumnText, _
                                                        gDatabaseMapping.PositionData.ColumnArticleNumber, Globals.gDatabaseMapping.PositionData.ColumnCreditorId}

                        strCreditorIdFilter = strCreditorId

                    ElseIf Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount) Then

                        ' Only total net amount available: nine columns, with ColumnText before
                        ' ColumnTotalNetAmount and the creditor at index 8, which strPosNetAmount
                        ' fills.
                        objResult(1) = New Object() {Globals.gDatabaseMapping.PositionData.ColumnOrderNumber, Globals.gDatabaseMapping.PositionData.ColumnOrderItem, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnQuantity, Globals.gDatabaseMapping.PositionData.ColumnQuantityUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnSinglePrice, gDatabaseMapping.PositionData.ColumnPricingUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnText, Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount, _
                                                         Globals.gDatabaseMapping.PositionData.ColumnCreditorId}
                        strPosNetAmount = strCreditorId

                    ElseIf Globals.gDatabaseMapping.PositionData.ColumnArticleNumber <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, Globals.gDatabaseMapping.PositionData.ColumnArticleNumber) Then

                        ' Only article number available: also nine columns with the creditor at
                        ' index 8, so strPosNetAmount is reused even though no net amount column
                        ' exists here.
                        objResult(1) = New Object() {Globals.gDatabaseMapping.PositionData.ColumnOrderNumber, Globals.gDatabaseMapping.PositionData.ColumnOrderItem, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnQuantity, Globals.gDatabaseMapping.PositionData.ColumnQuantityUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnSinglePrice, gDatabaseMapping.PositionData.ColumnPricingUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnText, Globals.gDatabaseMapping.PositionData.ColumnArticleNumber, _
                                                         Globals.gDatabaseMapping.PositionData.ColumnCreditorId}
                        strPosNetAmount = strCreditorId

                    Else
                        ' Neither optional column is available, giving eight columns with the
                        ' creditor at index 7, carried by strPosId. Example: both optional names
                        ' empty gives columns 0 to 7, Values(7) = creditor id, and Values(8) and
                        ' Values(9) empty.
                        objResult(1) = New Object() {Globals.gDatabaseMapping.PositionData.ColumnOrderNumber, Globals.gDatabaseMapping.PositionData.ColumnOrderItem, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnQuantity, Globals.gDatabaseMapping.PositionData.ColumnQuantityUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnSinglePrice, gDatabaseMapping.PositionData.ColumnPricingUnit, _
                                                        Globals.gDatabaseMapping.PositionData.ColumnText, _
                                                         Globals.gDatabaseMapping.PositionData.ColumnCreditorId}
                        strPosId = strCreditorId
                    End If

                    ' Always ten slots whatever the column count. Slots 0 to 6 follow the leading
                    ' columns shared by every layout (0 order number, 1 order item, 2 quantity, 4
                    ' single price), and slots 7 to 9 carry the creditor id as arranged above.
                    Dim Values(9) As Object
                    ' A search from the order number cell sends only the order number, even if an
                    ' order item was read.
                    If drField.Name = Globals.gFieldMapping.PosOrderNumber Then
                        Values(0) = strOrderNumber
                        Values(1) = ""
                        Values(2) = ""
                        Values(3) = ""
                        Values(4) = ""
                        Values(5) = ""
                        Values(6) = ""
                        Values(7) = strPosId
                        Values(8) = strPosNetAmount
                        Values(9) = strCreditorIdFilter
                    ElseIf drField.Name = Globals.gFieldMapping.PosQuantity Then
                        Values(0) = strOrderNumber
                        Values(1) = strOrderPosition
                        Values(2) = strWeight
                        Values(3) = ""
                        Values(4) = ""
                        Values(5) = ""
                        Values(6) = ""
                        Values(7) = strPosId
                        Values(8) = strPosNetAmount
                        Values(9) = strCreditorIdFilter

                    ElseIf drField.Name = Globals.gFieldMapping.PosSinglePrice Then
                        Values(0) = strOrderNumber
                        Values(1) = strOrderPosition
                        Values(2) = ""
                        Values(3) = ""
                        Values(4) = strNetoPrice
                        Values(5) = ""
                        Values(6) = ""
                        Values(7) = strPosId
                        Values(8) = strPosNetAmount
                        Values(9) = strCreditorIdFilter
                    Else
                        Values(0) = strOrderNumber
                        Values(1) = strOrderPosition
                        Values(2) = ""
                        Values(3) = ""
                        Values(4) = ""
                        Values(5) = ""
                        Values(6) = ""
                        Values(7) = strPosId
                        Values(8) = strPosNetAmount
                        Values(9) = strCreditorIdFilter
                    End If

                    objResult(2) = Values

                    ' The four setting arrays have a fixed length of ten whatever the layout; in
                    ' the third one, positions 2, 4 and 5 are true, which line up with quantity,
                    ' single price and pricing unit in all four layouts.
                    objResult(3) = New Object() {"11", "11", "11", "11", "11", "11", "11", "11", "11", "11"}
                    objResult(4) = New Object() {"true", "true", "true", "true", "true", "true", "true", "true", "true", "true"}
                    objResult(5) = New Object() {"false", "false", "true", "false", "true", "true", "false", "false", "false", "false"}
                    objResult(6) = New Object() {"true", "false", "false", "false", "false", "false", "false", "false", "false", "false"}

                    ' Captions repeat the four-way condition of the column list and must keep the
                    ' same order. For example, the total-net-only layout lists Kurztext before
                    ' Gesamtbetrag, just as ColumnText precedes ColumnTotalNetAmount there.
                    If Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount) And _
                        Globals.gDatabaseMapping.PositionData.ColumnArticleNumber <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnArticleNumber) Then

                        objResult(7) = New Object() {gBooster.GetErrorPattern(144, "Bestell-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(145, "Pos-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(146, "Menge", "").Text, _
                                                         gBooster.GetErrorPattern(319, "ME", "").Text, _
                                                         gBooster.GetErrorPattern(147, "Nettopreis", "").Text, _
                                                         gBooster.GetErrorPattern(148, "PE", "").Text, _
                                                         gBooster.GetErrorPattern(318, "Gesamtbetrag", "").Text, _
                                                         gBooster.GetErrorPattern(149, "Kurztext", "").Text, _
                                                         gBooster.GetErrorPattern(150, "Material-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(151, "Kreditor", "").Text}

                    ElseIf Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, Globals.gDatabaseMapping.PositionData.ColumnTotalNetAmount) Then

                        objResult(7) = New Object() {gBooster.GetErrorPattern(144, "Bestell-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(145, "Pos-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(146, "Menge", "").Text, _
                                                         gBooster.GetErrorPattern(319, "ME", "").Text, _
                                                         gBooster.GetErrorPattern(147, "Nettopreis", "").Text, _
                                                         gBooster.GetErrorPattern(148, "PE", "").Text, _
                                                         gBooster.GetErrorPattern(149, "Kurztext", "").Text, _
                                                         gBooster.GetErrorPattern(318, "Gesamtbetrag", "").Text, _
                                                         gBooster.GetErrorPattern(151, "Kreditor", "").Text}

                    ElseIf Globals.gDatabaseMapping.PositionData.ColumnArticleNumber <> "" And _
                        tStammColumnExists(gDatabaseMapping.PositionData.Name, Globals.gDatabaseMapping.PositionData.ColumnArticleNumber) Then

                        objResult(7) = New Object() {gBooster.GetErrorPattern(144, "Bestell-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(145, "Pos-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(146, "Menge", "").Text, _
                                                         gBooster.GetErrorPattern(319, "ME", "").Text, _
                                                         gBooster.GetErrorPattern(147, "Nettopreis", "").Text, _
                                                         gBooster.GetErrorPattern(148, "PE", "").Text, _
                                                         gBooster.GetErrorPattern(149, "Kurztext", "").Text, _
                                                         gBooster.GetErrorPattern(150, "Material-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(151, "Kreditor", "").Text}

                    Else
                        objResult(7) = New Object() {gBooster.GetErrorPattern(144, "Bestell-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(145, "Pos-Nr", "").Text, _
                                                         gBooster.GetErrorPattern(146, "Menge", "").Text, _
                                                         gBooster.GetErrorPattern(319, "ME", "").Text, _
                                                         gBooster.GetErrorPattern(147, "Nettopreis", "").Text, _
                                                         gBooster.GetErrorPattern(148, "PE", "").Text, _
                                                         gBooster.GetErrorPattern(149, "Kurztext", "").Text, _
                                                         gBooster.GetErrorPattern(151, "Kreditor", "").Text}
                    End If
                    Verify_OnPrepareDBSearch = objResult
                    Exit Function

                ' Header order number: searches the position table by creditor id and the field's
                ' own order number.
                Case Globals.gFieldMapping.OrderNumber

                    ' VB's And evaluates both sides, so the copy switch is read even when the
                    ' region is absent, but the Item lookup happens only in the Then branch. No
                    ' state check or trim is applied at this point, unlike the line-item case.
                    If rid.Regions.ItemExists(Globals.gFieldMapping.CreditorId) And Globals.SPAP.Config.gl_PrepareDBSearch_Copy_CreditorId Then
                        strCreditorId = rid.Regions.Item(Globals.gFieldMapping.CreditorId).ToField().Value.Text
                    Else
                        strCreditorId = ""
                    End If

                    ' The field's own text, trimmed when it is placed in the values array.
                    strOrderNo = drField.Value.Text

                    ' Six columns with creditor first and order number second; the values array
                    ' carries one more empty entry than there are columns. The first and third
                    ' boolean arrays mark only these two leading columns as true.
                    Verify_OnPrepareDBSearch = _
                        New Object() {Globals.gDatabaseMapping.PositionData.Name, _
                         New Object() {Globals.gDatabaseMapping.PositionData.ColumnCreditorId, _
                          Globals.gDatabaseMapping.PositionData.ColumnOrderNumber, Globals.gDatabaseMapping.PositionData.ColumnText, _
                          Globals.gDatabaseMapping.PositionData.ColumnQuantity, Globals.gDatabaseMapping.PositionData.ColumnSinglePrice, gDatabaseMapping.PositionData.ColumnPricingUnit}, _
                         New Object() {Trim(strCreditorId), Trim(strOrderNo), "", "", "", "", ""}, _
                         New Object() {"11", "11", "11", "11", "11", "11"}, _
                         New Object() {"true", "true", "false", "false", "false", "false"}, _
                         New Object() {"true", "true", "true", "true", "true", "true"}, _
                         New Object() {"true", "true", "False", "False", "False", "False"}, _
                         New Object() {gBooster.GetErrorPattern(151, "Kreditor", "").Text, _
                         gBooster.GetErrorPattern(144, "Bestell-Nr", "").Text, _
                         gBooster.GetErrorPattern(149, "Kurztext", "").Text, _
                         gBooster.GetErrorPattern(146, "Menge", "").Text, _
                         gBooster.GetErrorPattern(147, "Nettopreis", "").Text, _
                         gBooster.GetErrorPattern(148, "PE", "").Text}}
                    Exit Function
            End Select

        End If


    End Function


#End Region


End Class
End Namespace
