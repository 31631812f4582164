' Checks and fills the order and pricing fields of invoice position rows. Order numbers and order
' items are checked against the position database and the document type. The pricing unit is
' derived from a table-rule name or a lookup table. Quantity, price, discount and net amount are
' checked to agree within tolerance. A missing tax rate or tax amount is computed from the other
' two values. Each handler first returns early if its field group is disabled. It then reads its
' regions through Region_GetRegionAndValue, aborting or throwing according to
' RaiseErrorOnMissingRegionInFieldConstrain, and reports results through gRegionMessages.
Imports Zendelor.AddIn
Imports Zendelor.DCore.Interop.DNET_CLR2

Namespace SPAP
Partial Friend Class ConstraintHandler

#Region "Field Constrains"

    ''' <summary>
    ''' Generating constraint that grades every position order number and order item field. Results
    ''' are only written as region states, never as values, and the method returns
    ''' CALCULATED_BY_ADDIN once the checks have run.
    ''' </summary>
    Friend Function FieldConstrain_CheckPosOrdernumber(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
        Dim localEnabled As SPAPEnabledFields
        localEnabled = AccPayGlobals.Globals.SPAP.Config.EnabledFields
        ' All four fields must be enabled. If any one of them is switched off, nothing is checked,
        ' because the creditor and document type are needed to judge the position fields.
        If Not localEnabled.CreditorId.isEnabled Or Not localEnabled.DocumentType.isEnabled Or Not localEnabled.PosOrderNumber.isEnabled Or Not localEnabled.PosOrderItem.isEnabled Then
            Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
        End If
        log2Log("FieldConstrain_CheckPosOrdernumber", "Start", SupportLogEventType.NoiseEvent)

        Dim rCreditorID As DRID.Field = Nothing
        Dim rDocType As DRID.Field = Nothing
        Dim rPosNumber As DRID.Field = Nothing
        Dim rPosItem As DRID.Field = Nothing

        Dim CreditorID As String = ""
        Dim DocType As String = ""
        Dim PosNumber As String = ""
        Dim PosItem As String = ""
        Dim ErrorDetails As String = ""

        Dim nSearchResult() As Integer

        'Braucht es Bestellnummer? GMB/RMB
        Dim FlagNeedObligatoryPosNumber As Boolean

        ' Without active table search, or without a database, there is nothing to match order
        ' numbers against. The position table is just approved and the method leaves.
        If Globals.SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On OrElse Globals.SPAP.Config.gl_Databaseless Then
            Utils.Table.SetTabelApprove(Result, gFieldMapping.TableOfPositionData)
            Exit Function
        End If

        'Alle Regionen sammeln
        'CreditorID / DocType - Hauptregionen
        'PosNumber / PosItem - Positionsregionen
        Dim GoOn As Boolean = False

        ' Both lookups run even if the first fails, so ErrorDetails can collect the reason for
        ' whichever region is missing.
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosOrdernumber", Regions, gFieldMapping.CreditorId, rCreditorID, CreditorID, ErrorDetails) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosOrdernumber", Regions, gFieldMapping.DocumentType, rDocType, DocType, ErrorDetails) Then GoOn = True

        If GoOn Then 'Eine Region von allen fehlt: Generation der orderNumber Felder abbrechen
            log_debug("FieldConstrain_CheckPosOrdernumber", "Aborting function: " & ErrorDetails)

            ' A missing region is normally only logged. Throwing happens only when the class-level
            ' switch is set.
            If (RaiseErrorOnMissingRegionInFieldConstrain = True) Then
                Throw New System.ApplicationException("Aborting function FieldConstrain_CheckPosOrdernumber because " & ErrorDetails)
            End If
            Exit Function
        End If

        'Infos von Feldern auslesen
        If Len(CreditorID) > 0 Then CreditorID = String_DeleteLeadingZeros(CreditorID)

        '--- Positionsnummer validieren

        Dim PositionArray As DRID.Field() = Regions_GetArrayRegion(Regions, gFieldMapping.PosOrderNumber)
        ' If no position order-number column is found, the table is approved as a whole and no row
        ' is graded.
        If IsNothing(PositionArray) Then
            Utils.Table.SetTabelApprove(Result, gFieldMapping.TableOfPositionData)
            Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
        End If
        ' The item column may be absent. The item loop below then treats it as an empty array
        ' rather than failing.
        Dim PositionArrayItem As DRID.Field() = Regions_GetArrayRegion(Regions, gFieldMapping.PosOrderItem)

        '--- ist hier notwendig
        If DocType <> Globals.SPAP.Config.gl_Invoice_RMB And DocType <> Globals.SPAP.Config.gl_Invoice_GMB Then
            ' An order number, and later an order item, is mandatory only when the document type
            ' equals one of the two configured invoice types. For every other type, empty values
            ' pass.
            FlagNeedObligatoryPosNumber = False
        Else
            FlagNeedObligatoryPosNumber = True
        End If

        ' Position checks run only in order-number search modes 1 and 2. In any other mode the
        ' fields are left untouched and the method still reports CALCULATED_BY_ADDIN.
        If Globals.SPAP.Config.gl_OrderNumberSearchMode = 1 OrElse Globals.SPAP.Config.gl_OrderNumberSearchMode = 2 Then

            '--- Positionsbestellnummern durchlaufen und aufgrund bestimmter Faktoren auf Richtigkeit prüfen
            For Each CurrentPosition As DRID.Field In PositionArray
                ' Each row's order-number field is graded on its own. A bad row does not stop the
                ' following rows from being checked.
                rPosNumber = CurrentPosition
                PosNumber = rPosNumber.Value.Text

                '--- wenn keine Bestellnummer in der Postion angegeben ist 
                If (PosNumber = "") Then


                    '--- checken ob Bestellnummer hier notwendig ist
                    If FlagNeedObligatoryPosNumber = False Then
                        ' An empty order number on a document type that does not require one is
                        ' marked OK.
                        gRegionMessages.Region_State_Set(rPosNumber, DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                    Else
                        ' Error pattern 25 is shown when the field is empty but the document type
                        ' makes it mandatory.
                        Dim pErrorDetails1 As CLanguageTransformer
                        pErrorDetails1 = gBooster.GetErrorPattern(25, "Bestellnummer muss gefüllt sein", "")
                        'error 9: bestellnummer aber gleichzeitig Leerstring 
                        gRegionMessages.Region_State_Set(rPosNumber, DRID.EState.SV, DRID.EError.MandatoryFieldNotChecked, pErrorDetails1)
                    End If

                Else
                    'check leading zeros
                    nSearchResult = gBooster.FullMatchIgnoreLeadingZeros(
                        gDatabaseMapping.PositionData.Name,
                        gDatabaseMapping.PositionData.ColumnOrderNumber,
                        PosNumber
                    )

                    '--- wenn nichts gefunden in der Datenbank
                    If UBound(nSearchResult) < 0 Then
                        ' FullMatchIgnoreLeadingZeros returned an empty index array, so UBound is
                        ' -1 and the number is unknown (state OV, error pattern 10).
                        Dim pErrorDetails1 As CLanguageTransformer
                        pErrorDetails1 = gBooster.GetErrorPattern(10, "Bestellnummer unbekannt", "")
                        gRegionMessages.Region_State_Set(rPosNumber, DRID.EState.OV, DRID.EError.UnknownID, pErrorDetails1)
                    Else
                        ' When creditor checking is on, at least one database row with this order
                        ' number must belong to the document's creditor. Otherwise the number
                        ' alone is enough.
                        If Globals.SPAP.Config.gl_CheckCreditorOdernumber Then
                            '--- checken ob OrdersNummer und KreditorID zusammengehören
                            '--- Checken ob Bestellnummer und KontoNr. übereinstimmen
                            Dim Match As Boolean = False

                            ' Each matching database row is tried in turn, and the first row whose
                            ' creditor equals the document's creditor ends the search.
                            For Each value In nSearchResult

                                Dim dbCreditorID As String = gCatDB.Select(
                                    gDatabaseMapping.PositionData.Name,
                                    gDatabaseMapping.PositionData.ColumnCreditorId,
                                    value
                                )
                                ' Both sides are compared without leading zeros. For example, a
                                ' database value "000123" and a document value "0123" both become
                                ' "123" and match.
                                If String_DeleteLeadingZeros(dbCreditorID) = CreditorID Then
                                    Match = True
                                    Exit For
                                End If
                            Next value
                            If Match Then
                                gRegionMessages.Region_State_Set(rPosNumber, DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                            Else
                                Dim pErrorDetails1 As CLanguageTransformer
                                ' The message shows the creditor of the first matching database
                                ' row only, even when several rows carried this order number.
                                pErrorDetails1 = gBooster.GetErrorPattern(27, "Bestell-Lieferant weicht ab. Nr: |1~S", String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, nSearchResult(0))))
                                gRegionMessages.Region_State_Set(rPosNumber, DRID.EState.SV, DRID.EError.UnknownID, pErrorDetails1)
                            End If
                        Else
                            ' Creditor checking is off, so finding the order number in the
                            ' database is enough.
                            gRegionMessages.Region_State_Set(rPosNumber, DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                        End If
                    End If
                End If
            Next


            '--- Positionsbestellposition durchlaufen und aufgrund bestimmter Faktoren auf Richtigkeit prüfen
            For Each entry As DRID.Field In If(PositionArrayItem, New DRID.Field() {})
                ' Decision table for each item field. Empty and not mandatory passes. Filled and
                ' mandatory passes. Filled with gl_ErlaubeLeereBestPos set passes. Empty and
                ' mandatory gets pattern 68. Filled while not mandatory and the option off gets
                ' pattern 28. For example, item "10" on a non-invoice type with the option off is
                ' rejected as "must be empty".
                rPosItem = entry
                PosItem = rPosItem.Value.Text

                '--- ist hier notwendig
                If (PosItem = "" And FlagNeedObligatoryPosNumber = False) Or (PosItem <> "" And (FlagNeedObligatoryPosNumber = True Or Globals.SPAP.Config.gl_ErlaubeLeereBestPos)) Then
                    '--- somit je nach Konfiguration OK
                    gRegionMessages.Region_State_Set(rPosItem, DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                ElseIf (PosItem = "") Then
                    ' This branch is reached only when the item is empty and
                    ' FlagNeedObligatoryPosNumber is True, since the empty, not-mandatory case was
                    ' accepted above.
                    Dim pErrorDetails1 As CLanguageTransformer
                    pErrorDetails1 = gBooster.GetErrorPattern(68, "Bestellposition muss gefüllt sein", "")
                    gRegionMessages.Region_State_Set(rPosItem, DRID.EState.SV, DRID.EError.MandatoryFieldNotChecked, pErrorDetails1)
                Else
                    '--- war nicht erwartet
                    Dim pErrorDetails1 As CLanguageTransformer
                    ' Remaining case: the item is filled, the document type does not require it,
                    ' and the allow option is off.
                    pErrorDetails1 = gBooster.GetErrorPattern(28, "Bestellposition muss leer sein", "")
                    'error weil hier gar nicht sein muss
                    gRegionMessages.Region_State_Set(rPosItem, DRID.EState.SV, DRID.EError.MandatoryFieldNotChecked, pErrorDetails1)
                End If

            Next
        End If

        ' Reached after both loops, or directly when the search mode is neither 1 nor 2.
        Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
    End Function

#End Region

#Region "Positions"

    ''' <summary>
    ''' Generating constraint that writes the pricing-unit field of one position row. The value
    ''' comes from the rule name returned by the table finder, or from a tolerance lookup in the
    ''' pricing-unit database table. FieldConstrain_CheckPosQuantityPrice later compares the field
    ''' against the same rule scheme.
    ''' </summary>
    Friend Function FieldConstrain_SetPosPriceUnit(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
        ' The whole single-price group shares one switch, which also gates
        ' FieldConstrain_CheckPosQuantityPrice.
        If Not Globals.SPAP.Config.EnabledFields.GroupPosSinglePrice.IsEnabled Then
            Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
        End If

        log2Log("FieldConstrain_SetPosPriceUnit", "Start", SupportLogEventType.NoiseEvent)

        Dim ErrorDetails As String = ""

        Dim rPosQuantity As DRID.Field = Nothing
        Dim rPosSinglePrice As DRID.Field = Nothing
        Dim rPosPriceUnit As DRID.Field = Nothing
        Dim rPosDiscount As DRID.Field = Nothing
        Dim rPosDiscountRate As DRID.Field = Nothing
        Dim rPosExtraCharge As DRID.Field = Nothing
        Dim rPosNetAmount As DRID.Field = Nothing

        Dim PosQuantity As Decimal
        Dim PosSinglePrice As Decimal
        Dim PosPriceUnit As Decimal
        Dim PosDiscount As Decimal
        Dim PosDiscountRate As Decimal
        Dim PosExtraCharge As Decimal
        Dim PosNetAmount As Decimal
        Dim GoOn As Boolean = False

        ' Every region is read even after one fails, so ErrorDetails holds the reason for the
        ' abort log. The pricing unit itself is read here but its state is not part of the gate
        ' below.
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosQuantity, rPosQuantity, PosQuantity, ErrorDetails, True, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosSinglePrice, rPosSinglePrice, PosSinglePrice, ErrorDetails, True, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosPricingUnit, rPosPriceUnit, PosPriceUnit, ErrorDetails, True, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosDiscount, rPosDiscount, PosDiscount, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosDiscountRate, rPosDiscountRate, PosDiscountRate, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosExtraCharge, rPosExtraCharge, PosExtraCharge, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosPriceUnit", Regions, gFieldMapping.PosTotalNetAmount, rPosNetAmount, PosNetAmount, ErrorDetails, False, True) Then GoOn = True

        ' Any missing region stops the derivation, and the pricing-unit field is then left as it
        ' is.
        If GoOn Then 'Eine Region von allen fehlt: Generation der PosPricingUnit Felder abbrechen
            log_debug("FieldConstrain_SetPosPriceUnit", "Aborting function: " & ErrorDetails)

            If (RaiseErrorOnMissingRegionInFieldConstrain = True) Then
                Throw New System.ApplicationException("Aborting function FieldConstrain_SetPosPriceUnit because " & ErrorDetails)
            End If
            Exit Function
        End If

        ' A value is derived only when all six input fields have reached at least state SV.
        ' Otherwise the method ends without touching the field.
        If rPosQuantity.State >= DRID.EState.SV AndAlso rPosSinglePrice.State >= DRID.EState.SV AndAlso rPosDiscount.State >= DRID.EState.SV AndAlso rPosDiscountRate.State >= DRID.EState.SV AndAlso rPosExtraCharge.State >= DRID.EState.SV AndAlso rPosNetAmount.State >= DRID.EState.SV Then

            ' When the pricing-unit region is the one currently being verified, it is not
            ' overwritten.
            If BRAROZO.X4D.SPAP.Utils.Verify.GetCurrentRegionName(False) = gFieldMapping.PosPricingUnit Then
                Exit Function
            End If

            'Paket
            If Not Globals.SPAP.TableFinder Is Nothing Then

                ' TagChanged decides whether anything is written. Every path that fails to produce
                ' a value leaves it False, so the field keeps its current content.
                Dim TagChanged As Boolean = False
                Dim PosPrUnitDecVar As Decimal = 0D

                ' The rule is evaluated against the table row that holds this position's
                ' pricing-unit cell.
                Dim PosPricingUnit As String = BRAROZO.X4D.SPAP.Utils.Table.CheckRule(Globals.SPAP.TableFinder, Result, rPosPriceUnit.Parent.ToTable.Rows(rPosPriceUnit.RowIndex))

                If Not String.IsNullOrEmpty(PosPricingUnit) AndAlso Not Utils.Table.IsTableBadRule(PosPricingUnit) Then
                    ' Rule names carrying "_PU" encode the unit after the marker. Underscores
                    ' there stand for the decimal point, so a suffix "_PU100" yields 100 and
                    ' "_PU0_5" yields 0.5.
                    If PosPricingUnit.Contains("_PU") Then

                        TagChanged = True
                        ' The last split segment is used, so only the text after the final "_PU"
                        ' marker counts.
                        Dim PPUSplit = PosPricingUnit.Split(New String() {"_PU"}, StringSplitOptions.None)
                        If PPUSplit.Length >= 2 Then
                            ' Parsing uses the invariant culture, so the result does not depend on
                            ' the machine's decimal separator.
                            If Decimal.TryParse(
                                    PPUSplit(PPUSplit.Length - 1).Replace("_"c, "."c),
                                    Globalization.NumberStyles.Number,
                                    Globalization.NumberFormatInfo.InvariantInfo,
                                    PosPrUnitDecVar) Then
                                '-Erfolg - Nix zu tun-
                            Else
                                ' A suffix that is not a number is logged, and TagChanged is reset
                                ' so no value is written.
                                log_error("FieldConstrain_SetPosPriceUnit", "Table constraint rule " & PosPricingUnit & " not named correctly!")
                                PosPrUnitDecVar = 0D
                                TagChanged = False
                            End If
                        Else
                            ' Without a suffix the unit defaults to 1.
                            PosPrUnitDecVar = 1.0D
                        End If
                    Else
                        ' Without a "_PU" suffix, the rule is used to compute a unit, but only
                        ' when both tax search configurations exist. Otherwise the unit is simply
                        ' set to 1.
                        If Utils.Table.SearchConfigExists("TaxConfig") AndAlso Utils.Table.SearchConfigExists("NoTaxConfig") Then
                            Dim lDec As Decimal = 0.0D
                            ' The computed value is not written directly. It is snapped to the
                            ' nearest allowed entry of the pricing-unit table below.
                            lDec = CalculatePricingUnitBasedOnRule(PosPricingUnit, PosQuantity, PosSinglePrice, PosDiscount, PosNetAmount, PosExtraCharge, PosDiscountRate)
                            ' Candidate rows are those whose key column exactly equals "key". They
                            ' are walked in the order the database returns them.
                            For Each currentIndex As Integer In gCatDB.FullMatch(
                                    gDatabaseMapping.PricingUnit.Name,
                                    {gDatabaseMapping.PricingUnit.ColumnKey},
                                    {"key"},
                                    {DCAT.EDBSearchMode.EXACT_MATCH},
                                    0)

                                Dim Value As String = gCatDB.Select(
                                        gDatabaseMapping.PricingUnit.Name,
                                        gDatabaseMapping.PricingUnit.ColumnValue,
                                        currentIndex)

                                ' The first stored value within gl_AllowedTolerance of the
                                ' computed unit wins. For example, with tolerance 0.01 a computed
                                ' 99.996 takes a stored 100. If no row is close enough, TagChanged
                                ' stays False and nothing is written.
                                If CType(Math.Abs(lDec - Convert.ToDecimal(Value, Globalization.NumberFormatInfo.InvariantInfo)), Double) <=
                                        Globals.SPAP.Config.gl_AllowedTolerance Then
                                    PosPrUnitDecVar = Convert.ToDecimal(Value, Globalization.NumberFormatInfo.InvariantInfo)
                                    TagChanged = True
                                    Exit For
                                End If
                            Next
                        Else
                            ' Without both tax configurations the unit falls back to 1 and is
                            ' written.
                            PosPrUnitDecVar = 1D
                            TagChanged = True
                        End If
                    End If

                End If

                If TagChanged Then
                    ' The value is written with at most two decimals and no trailing zeros, so 100
                    ' becomes "100" and 0.5 becomes "0.5".
                    gRegionMessages.Region_Set_Always(rPosPriceUnit, PosPrUnitDecVar.ToString("0.##", Globalization.NumberFormatInfo.InvariantInfo), DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                End If
            Else
                ' Without a table finder no rule can be evaluated, so the field is left unchanged
                ' apart from this log entry.
                log_error("FieldConstrain_SetPosPriceUnit", "Table finder is not initialized! Field constraint will not work.")
            End If
            ' This value is returned only when all input states were at least SV.
            Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
        End If

    End Function


    ''' <summary>
    ''' Validating constraint for one position row. It checks the discount rate against the discount
    ''' amount, the pricing unit against the table rule, and the net amount against quantity times
    ''' single price. A failure marks all seven position fields together.
    ''' </summary>
    Friend Function FieldConstrain_CheckPosQuantityPrice(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EValidatingConstraintReturnValue
        If Not Globals.SPAP.Config.EnabledFields.GroupPosSinglePrice.IsEnabled Then
            Return Zendelor.AddIn.EValidatingConstraintReturnValue.VALIDATED_BY_ADDIN
        End If
        log2Log("FieldConstrain_CheckPosQuantityPrice", "Start", SupportLogEventType.NoiseEvent)

        ' VALIDATED_BY_API is the result on every failure and abort path. The method returns
        ' VALIDATED_BY_ADDIN only when the net amount or the table rule confirms the row.
        Dim value As Zendelor.AddIn.EValidatingConstraintReturnValue = Zendelor.AddIn.EValidatingConstraintReturnValue.VALIDATED_BY_API

        Dim ErrorDetails As String = ""

        Dim rPosQuantity As DRID.Field = Nothing
        Dim rPosSinglePrice As DRID.Field = Nothing
        Dim rPosPriceUnit As DRID.Field = Nothing
        Dim rPosDiscount As DRID.Field = Nothing
        Dim rPosDiscountRate As DRID.Field = Nothing
        Dim rPosExtraCharge As DRID.Field = Nothing
        Dim rPosNetAmount As DRID.Field = Nothing

        Dim PosQuantity As Decimal
        Dim PosSinglePrice As Decimal
        Dim PosPriceUnit As Decimal
        Dim PosDiscount As Decimal
        Dim PosDiscountRate As Decimal
        Dim PosExtraCharge As Decimal
        Dim PosNetAmount As Decimal

        Dim truncatedDecimalString As String = ""
        Dim GoOn As Boolean = False


        ' The same seven regions and flags as in FieldConstrain_SetPosPriceUnit are read, so both
        ' constraints see identical inputs.
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosQuantity, rPosQuantity, PosQuantity, ErrorDetails, True, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosSinglePrice, rPosSinglePrice, PosSinglePrice, ErrorDetails, True, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosPricingUnit, rPosPriceUnit, PosPriceUnit, ErrorDetails, True, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosDiscount, rPosDiscount, PosDiscount, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosDiscountRate, rPosDiscountRate, PosDiscountRate, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosExtraCharge, rPosExtraCharge, PosExtraCharge, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_CheckPosQuantityPrice", Regions, gFieldMapping.PosTotalNetAmount, rPosNetAmount, PosNetAmount, ErrorDetails, False, True) Then GoOn = True


        If GoOn Then 'Eine Region von allen fehlt: Generation der PosPricingUnit Felder abbrechen
            log_debug("FieldConstrain_CheckPosQuantityPrice", "Aborting function: " & ErrorDetails)

            If (RaiseErrorOnMissingRegionInFieldConstrain = True) Then
                Throw New System.ApplicationException("Aborting function FieldConstrain_CheckPosQuantityPrice because " & ErrorDetails)
            End If
            ' A missing region leaves the check to the host by returning VALIDATED_BY_API.
            Return value
        End If

        ' Errors are set on all seven fields at once, because a wrong total cannot be traced to a
        ' single one of them.
        Dim PositionRegions = New DRID.Field() {rPosQuantity, rPosSinglePrice, rPosPriceUnit, rPosDiscount, rPosDiscountRate, rPosExtraCharge, rPosNetAmount}

        ' The row is checked only when the six input fields, everything except the pricing unit,
        ' have reached state SV. Otherwise VALIDATED_BY_API is returned unchanged.
        If rPosQuantity.State >= DRID.EState.SV AndAlso rPosSinglePrice.State >= DRID.EState.SV AndAlso rPosDiscount.State >= DRID.EState.SV AndAlso rPosDiscountRate.State >= DRID.EState.SV AndAlso rPosExtraCharge.State >= DRID.EState.SV AndAlso rPosNetAmount.State >= DRID.EState.SV Then
            'Felder sind korrekt
            Dim isCorrectViaTolerance As Boolean = False
            ' isCorrectViaTable is set only when a usable table rule yields a pricing unit
            ' matching the field. A zero pricing unit is rejected first, because every formula
            ' below divides by it.
            Dim isCorrectViaTable As Boolean = False

            'Testen, ob Preiseinheit gefüllt
            If PosPriceUnit <> Decimal.Zero Then
                'Paketannahme
                If Not Globals.SPAP.TableFinder Is Nothing Then
                    'Ok, also mal in der Tabelle suchen
                    Dim tableResultValue As String = Utils.Table.CheckRule(Globals.SPAP.TableFinder, Result, rPosNetAmount.Parent.ToTable.Rows(rPosNetAmount.RowIndex))

                    ' With no usable table rule, only the discount is checked here. The net amount
                    ' check in segment 3 still follows, because isCorrectViaTable stays False.
                    If String.IsNullOrEmpty(tableResultValue) OrElse Utils.Table.IsTableBadRule(tableResultValue) Then

                        'Ok. Wir haben hier noch vermutlich eine Berechnung mit Discount über die PosTotal

                        'Segment 1
                        Dim isCorrectViaQuantity As Boolean = False

                        ' The discount check runs when both rate and amount are non-zero, or when
                        ' one was filled in explicitly as zero while the other is non-zero. A row
                        ' with neither value skips straight to the net amount check.
                        If PosDiscountRate <> Decimal.Zero And PosDiscount <> Decimal.Zero Or
                            (rPosDiscount.Value.Text <> "" And PosDiscount = Decimal.Zero And PosDiscountRate <> Decimal.Zero) Or
                            (rPosDiscountRate.Value.Text <> "" And PosDiscountRate = Decimal.Zero And PosDiscount <> Decimal.Zero) Then

                            ' Expected discount is quantity divided by pricing unit, times single
                            ' price, times rate percent. For example, quantity 10, unit 1, price 5
                            ' and rate 10 give 5.
                            Dim fromDiscountRate As Decimal = ((PosQuantity / PosPriceUnit) * PosSinglePrice) * (PosDiscountRate / 100)
                            If CType(Math.Abs(fromDiscountRate - PosDiscount), Double) <= Globals.SPAP.Config.gl_AllowedTolerance Then
                                isCorrectViaQuantity = True
                            End If

                            'Segment 2
                            If isCorrectViaQuantity = False Then
                                ' Second chance: the discount may lie inside a band of the
                                ' expected value widened by gl_DiscountRateTolerance. With
                                ' tolerance 0.1 and expected 5, the band is 4.5 to 5.5.
                                Dim tolerancePlus As Decimal = ((PosQuantity / PosPriceUnit) * PosSinglePrice) *
                                               ((PosDiscountRate / 100) * (1 + Globals.SPAP.Config.gl_DiscountRateTolerance))
                                Dim toleranceMinus As Decimal = ((PosQuantity / PosPriceUnit) * PosSinglePrice) *
                                   ((PosDiscountRate / 100) * (1 - Globals.SPAP.Config.gl_DiscountRateTolerance))

                                ' The ElseIf covers a negative base amount, such as a credit
                                ' quantity, where the plus bound is lower than the minus bound.
                                ' Both comparisons are strict, so a discount exactly on a bound
                                ' fails.
                                If toleranceMinus < PosDiscount And PosDiscount < tolerancePlus Then
                                    isCorrectViaQuantity = True
                                    isCorrectViaTolerance = True
                                ElseIf tolerancePlus < PosDiscount And PosDiscount < toleranceMinus Then
                                    isCorrectViaTolerance = True
                                    isCorrectViaQuantity = True
                                End If
                            End If

                            If isCorrectViaQuantity = False Then
                                'Fehlermeldung bringen dann, wenn hier nicht sauber gerechnet
                                Dim pErrorDetails As CLanguageTransformer
                                ' The message shows the discount implied by the rate, so the user
                                ' can see which of the two values disagrees.
                                pErrorDetails = gBooster.GetErrorPattern(29, "Rabattsatz und Rabattbetrag passen nicht zusammen, Rabattsatz ergibt einen Rabatt von: |1~A", fromDiscountRate.ToString)
                                gRegionMessages.Regions_State_Set(PositionRegions, DRID.EState.SV, DRID.EError.MandatoryFieldNotChecked, pErrorDetails)
                                Return value
                            End If
                        End If
                        'Ende Segment 1


                    ElseIf Not Utils.Table.IsTableBadRule(tableResultValue) Then
                        ' The expected pricing unit is derived as in
                        ' FieldConstrain_SetPosPriceUnit. The rule-based value is used as computed
                        ' here, without the lookup in the pricing-unit table.
                        Dim PosPrUnitDecVar As Decimal = 0D

                        ' A "_PU" suffix such as "_PU0_5" means 0.5. A suffix that does not parse
                        ' gives 0, which can only match the field if the tolerance covers its
                        ' whole value.
                        If tableResultValue.Contains("_PU") Then

                            Dim pusplit = tableResultValue.Split(New String() {"_PU"}, StringSplitOptions.None)
                            If pusplit.Length >= 2 Then
                                Dim purest As String = pusplit(pusplit.Length - 1)
                                purest = purest.Replace("_"c, "."c)

                                If Decimal.TryParse(
                                        purest,
                                        Globalization.NumberStyles.Number,
                                        Globalization.NumberFormatInfo.InvariantInfo,
                                        PosPrUnitDecVar) Then
                                Else
                                    log_error("FieldConstrain_CheckPosQuantityPrice", "Table constraint rule " & tableResultValue & " not named correctly!")
                                    PosPrUnitDecVar = 0D
                                End If
                            Else
                                ' A rule without a parsable suffix, or without both tax
                                ' configurations, expects a unit of 1.
                                PosPrUnitDecVar = 1.0D
                            End If
                        Else
                            If Utils.Table.SearchConfigExists("TaxConfig") AndAlso Utils.Table.SearchConfigExists("NoTaxConfig") Then
                                PosPrUnitDecVar = CalculatePricingUnitBasedOnRule(tableResultValue, PosQuantity, PosSinglePrice, PosDiscount, PosNetAmount, PosExtraCharge, PosDiscountRate)
                            Else
                                PosPrUnitDecVar = 1.0D
                            End If
                        End If

                        ' The table confirms the row when the field's pricing unit is within
                        ' gl_AllowedTolerance of the expected one. No net amount arithmetic is
                        ' then needed.
                        If (CType(Math.Abs(PosPriceUnit - PosPrUnitDecVar), Double) <= Globals.SPAP.Config.gl_AllowedTolerance) Then
                            isCorrectViaTable = True
                        End If
                    End If
                Else
                    ' Without a table finder, validation still continues with the plain net amount
                    ' check below.
                    log_error("FieldConstrain_CheckPosQuantityPrice", "Table finder is not initialized! Field constraint will not work.")
                End If

                ' Two expected net amounts are computed. One reduces by the rate in percent, the
                ' other subtracts the discount amount, and both add the extra charge. For example,
                ' quantity 10, unit 1, price 5, rate 10 and extra charge 2 give 47 by rate. Rate
                ' 0, discount 3 and extra charge 2 give 49 by amount.
                If Not isCorrectViaTable Then
                    'Ok, die Tabelle schafft hier nicht zu helfen. Kein Satz vorhanden.
                    'Also muss die einfache berechnung herhalten.
                    'Segment 3
                    Dim calculatedNetAmount As Decimal = (((PosQuantity / PosPriceUnit) * PosSinglePrice) * (Decimal.One - (PosDiscountRate / 100))) + PosExtraCharge
                    Dim calculatedWithoutRed As Decimal = ((PosQuantity / PosPriceUnit) * PosSinglePrice) - PosDiscount + PosExtraCharge
                    ' Only the absolute deviations matter, so a net amount off by +0.01 or -0.01
                    ' is treated the same.
                    Dim checkedNetAmount As Decimal = Math.Abs(PosNetAmount - calculatedNetAmount)
                    Dim checkedWithoutRed As Decimal = Math.Abs(PosNetAmount - calculatedWithoutRed)

                    'beide schauen:
                    If PosDiscountRate <> Decimal.Zero Then
                        ' A non-zero rate selects the rate formula. Otherwise the discount-amount
                        ' formula is used, which also covers rows with no discount at all.
                        If checkedNetAmount <= Globals.SPAP.Config.gl_AllowedTolerance Then
                            Return Zendelor.AddIn.EValidatingConstraintReturnValue.VALIDATED_BY_ADDIN
                        Else
                            truncatedDecimalString = checkedNetAmount.ToString
                        End If
                    Else
                        If checkedWithoutRed <= Globals.SPAP.Config.gl_AllowedTolerance Then
                            Return Zendelor.AddIn.EValidatingConstraintReturnValue.VALIDATED_BY_ADDIN
                        Else
                            truncatedDecimalString = checkedWithoutRed.ToString
                        End If
                    End If
                    'Segment 3 End
                    Dim pErrorDetails As CLanguageTransformer
                    ' The message carries the deviation from the expected net amount, not the
                    ' expected amount itself.
                    pErrorDetails = gBooster.GetErrorPattern(30, "Gesamtpreis weicht von Menge * Einzelpreis ab: |1~A", truncatedDecimalString)
                    gRegionMessages.Regions_State_Set(PositionRegions, DRID.EState.SV, DRID.EError.MandatoryFieldNotChecked, pErrorDetails)
                    Return value
                Else
                    ' The table rule confirmed the pricing unit, so the arithmetic check is
                    ' skipped.
                    value = Zendelor.AddIn.EValidatingConstraintReturnValue.VALIDATED_BY_ADDIN
                End If
            Else
                ' A zero pricing unit would make every quantity / unit formula divide by zero, so
                ' it is rejected outright.
                Dim pErrorDetails As CLanguageTransformer
                pErrorDetails = gBooster.GetErrorPattern(31, "Preiseinheit darf nicht 0 sein!", "")
                gRegionMessages.Regions_State_Set(PositionRegions, DRID.EState.SV, DRID.EError.MandatoryFieldNotChecked, pErrorDetails)
                Return value
            End If

        End If

        ' Reached when the row is confirmed via the table, or when the input states were not yet
        ' high enough.
        Return value
    End Function

    ''' <summary>
    ''' Generating constraint that fills whichever of position tax rate and tax amount is zero from
    ''' the other one and the net amount. A result is written only if the rate is valid for the
    ''' creditor's country.
    ''' </summary>
    Friend Function FieldConstrain_SetPosTaxRateOrPosTaxAmount(ByVal Result As DRID.RID, ByVal Regions As RegionsDictionary) As Zendelor.AddIn.EGeneratingConstraintReturnValue
        If Not Globals.SPAP.Config.EnabledFields.GroupPosTax.IsEnabled Then
            Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
        End If
        log2Log("FieldConstrain_SetPosTaxRateOrAmount", "Start", SupportLogEventType.NoiseEvent)

        Dim ErrorDetails As String = ""

        Dim rPosTotalNetAmount As DRID.Field = Nothing
        Dim rPosTotalTaxAmount As DRID.Field = Nothing
        Dim rPosTaxRate As DRID.Field = Nothing

        Dim PosTotalNetAmount, PosTotalTaxAmount As Decimal
        Dim PosTaxRate As Decimal

        Dim GoOn As Boolean = False

        ' Only the tax rate is read with the flag set to True. The net and tax amounts use False.
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosTaxRateOrAmount", Regions, gFieldMapping.PosTotalNetAmount, rPosTotalNetAmount, PosTotalNetAmount, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosTaxRateOrAmount", Regions, gFieldMapping.PosTaxAmount, rPosTotalTaxAmount, PosTotalTaxAmount, ErrorDetails, False, True) Then GoOn = True
        If Not Region_GetRegionAndValue("FieldConstrain_SetPosTaxRateOrAmount", Regions, gFieldMapping.PosTaxRate, rPosTaxRate, PosTaxRate, ErrorDetails, True, True) Then GoOn = True

        ' The log and exception texts use a shorter name than the method. Searches in the logs
        ' need that shorter name.
        If GoOn Then
            log_debug("FieldConstrain_SetPosTaxRateOrAmount", "Aborting function: " & ErrorDetails)
            If (RaiseErrorOnMissingRegionInFieldConstrain = True) Then
                Throw New System.ApplicationException("Aborting function FieldConstrain_SetPosTaxRateOrAmount because " & ErrorDetails)
            End If
            Exit Function
        End If
        ' Nothing is derived until the net amount has at least state SV. Otherwise the method ends
        ' without writing.
        If rPosTotalNetAmount.State >= DRID.EState.SV Then
            ' The country is needed to judge whether a rate is plausible. The creditor's country
            ' comes first, then the batch default, then the global default.
            Dim mCreditorCountry As String = [Utils].Result.GetFieldValue(Result, gFieldMapping.CreditorCountry)

            If mCreditorCountry = String.Empty Then
                If Globals.SPAP.Config.gl_Batch_Default_Country <> String.Empty Then
                    mCreditorCountry = Globals.SPAP.Config.gl_Batch_Default_Country
                Else
                    mCreditorCountry = Globals.SPAP.Config.gl_Default_Country
                End If
            End If
            ' The rate is derived only when it is zero and both amounts are non-zero. The non-zero
            ' net amount also guards the division below.
            If PosTaxRate = Decimal.Zero AndAlso PosTotalTaxAmount <> Decimal.Zero AndAlso PosTotalNetAmount <> Decimal.Zero Then
                ' When the tax-rate region is the one currently being verified, it is not
                ' overwritten, and this exit also skips the tax-amount step.
                If Utils.Verify.GetCurrentRegionName(False) = gFieldMapping.PosTaxRate Then
                    Exit Function
                End If
                ' For example, tax 19 on net 100 gives (19 / 100) * 100 = 19, written as "19.00".
                PosTaxRate = (PosTotalTaxAmount / PosTotalNetAmount) * 100
                ' A derived rate that is not valid for the country is discarded silently, and the
                ' field stays empty.
                If [Utils].Document.IsValidTaxRate(PosTaxRate, mCreditorCountry) Then
                    gRegionMessages.Region_Set_Always(rPosTaxRate, PosTaxRate.ToString("0.00", Globalization.NumberFormatInfo.InvariantInfo), DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                End If
            End If
            ' This step cannot follow from a rate derived above, because that required a non-zero
            ' tax amount. It runs only for a rate that was already entered.
            If PosTotalTaxAmount = Decimal.Zero AndAlso PosTaxRate <> Decimal.Zero Then
                If Utils.Verify.GetCurrentRegionName(False) = gFieldMapping.PosTaxAmount Then
                    Exit Function
                End If
                ' The entered rate must be valid for the country before it is used to derive an
                ' amount.
                If [Utils].Document.IsValidTaxRate(PosTaxRate, mCreditorCountry) = True Then
                    ' For example, net 200 at rate 7 gives 14, written as "14.00". Results with
                    ' more decimals are rounded to two places by the format.
                    PosTotalTaxAmount = PosTotalNetAmount * PosTaxRate / 100
                    gRegionMessages.Region_Set_Always(rPosTotalTaxAmount, PosTotalTaxAmount.ToString("0.00", Globalization.NumberFormatInfo.InvariantInfo), DRID.EState.SO, DRID.EError.NO_ERROR, Nothing)
                End If
            End If
            ' Reached when the net amount state was high enough, whether or not a value was
            ' actually written.
            Return Zendelor.AddIn.EGeneratingConstraintReturnValue.CALCULATED_BY_ADDIN
        End If


    End Function

#End Region


End Class
End Namespace
