' Matches the position rows of a recognized document against order positions held in a database
' table, assigning each row its order item number or marking it with an error. FastMatch checks
' the license and the mapped database columns, then InternalFastMatch groups the document rows by
' order number. For each group it loads that order's database positions, keyed by item number plus
' any filter values. It then runs a fixed sequence of matching passes, most gated by bits of
' m_FastMatcherOptions. Each pass removes the document rows and database positions it pairs up, so
' later passes only see what is left. Unmatched rows finally receive price-based alternatives.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCAT
Imports Zendelor.AddIn.VERIFY

Namespace SPAP
''' <summary>
''' State lives in the three public fields, which the caller sets before FastMatch; matching state
''' is held only in locals of InternalFastMatch.
''' </summary>
Friend Class SPAPFastMatcher
#Region "fields"
    ''' <summary>
    ''' Bit mask read by InternalFastMatch and the adjust/check helpers. A negative value makes
    ''' InternalFastMatch return at once. Bit 1 gates the price-and-quantity pass and bit 2 the
    ''' pricing-unit pass; both together gate the quantity/pricing-unit pass. Bit 4 gates the
    ''' single-position pass, bit 8 lets the adjust helpers rewrite document fields, bit 16 turns
    ''' off the pricing-unit and quantity checks, and bit 32 gates the unique-quantity pass. With 0,
    ''' only the ungated passes run, and the checks stay active.
    ''' </summary>
    Public m_FastMatcherOptions As Integer
    ''' <summary>
    ''' Flat array of pairs: an even index holds a position-table region name and the following odd
    ''' index holds the database column compared with it. With four entries, two pairs are read.
    ''' </summary>
    Public m_FastMatcherExtraDBFields() As String
    ''' <summary>
    ''' Flat array of pairs: an even index holds a region name and the next index holds a database
    ''' column. A pair is used only if the region exists, so its value can narrow the database
    ''' search and become part of every position key.
    ''' </summary>
    Public m_FastMatcherFilterDBFields() As String
#End Region

    ''' <summary>
    ''' Confirms that the six position-table columns the matcher reads by number exist under
    ''' gDatabaseMapping.PositionData; each call passes False as its third argument.
    ''' </summary>
    Public Sub CheckDatabaseMapping()
        '+++VERSION+++
        '++ 2.1.9
        '+++ENDE+++
        Dim Loc_DatabasePosition As CDatabasePosition

        ' The table name comes from the same mapping object that InternalFastMatch later uses for
        ' every gCatDB query.
        Loc_DatabasePosition = gDatabaseMapping.PositionData

        ' Positionsdaten ////////////////////////////////////////////////////////////////////////////////////////////
        CheckIfDatabaseColumnExists(Loc_DatabasePosition.Name, Loc_DatabasePosition.ColumnCreditorId, False)
        CheckIfDatabaseColumnExists(Loc_DatabasePosition.Name, Loc_DatabasePosition.ColumnOrderNumber, False)
        CheckIfDatabaseColumnExists(Loc_DatabasePosition.Name, Loc_DatabasePosition.ColumnOrderItem, False)
        CheckIfDatabaseColumnExists(Loc_DatabasePosition.Name, Loc_DatabasePosition.ColumnQuantity, False)
        CheckIfDatabaseColumnExists(Loc_DatabasePosition.Name, Loc_DatabasePosition.ColumnPricingUnit, False)
        CheckIfDatabaseColumnExists(Loc_DatabasePosition.Name, Loc_DatabasePosition.ColumnSinglePrice, False)
    End Sub
    ''' <summary>
    ''' Public entry point: the license check and CheckDatabaseMapping run before InternalFastMatch
    ''' touches the document, so the column lookups there can rely on the mapping checked here.
    ''' </summary>
    Public Sub FastMatch(ByVal Result As RID)
        '+++VERSION+++
        '++ 2.1.9
        '++ 2.1.5
        '++ 2.1.3
        '++ 2.1.2.2
        '++ 2.1
        '+++ENDE+++
        Globals.SPAP.CheckForValidLicenseAccPay()

        ' Runs on every call, so a changed database mapping is checked again before each match.
        CheckDatabaseMapping()

        ' Treffersuche
        InternalFastMatch(Result)


    End Sub
    ''' <summary>
    ''' Works through the position table of Result one order number at a time. For each order it
    ''' loads the matching database rows into Loc_ResultPosDictionary and the document rows into
    ''' Loc_AlternativeIndexPosDictionary. Passes then pair them by exact item number, extra
    ''' database fields, price, pricing unit, quantity, single position and unique quantity. A pair
    ''' is accepted only when FilterAndSetNewPos finds exactly one candidate. Accepted rows get
    ''' their order-item field set and the paired entries removed from both dictionaries. It returns
    ''' early when options, enabled fields or the table rule out matching, and aborts entirely on
    ''' duplicate database positions.
    ''' </summary>
    Private Sub InternalFastMatch(ByVal Result As RID)
        '+++VERSION+++
        '++ 2.1.8
        '++ 2.1.7
        '++ 2.1.5
        '++ 2.1.4.1
        '++ 2.1.4
        '++ 2.1.3.7
        '++ 2.1.3
        '++ 2.1.0
        '++ 2.0.2
        '+++ENDE+++
        Const Loc_MAX_MATCH_PER_ORDER_NO As Integer = 1000

        Dim Loc_ResultRowIndizes() As Integer = {}
        Dim Loc_ResultRows() As String = {}
        Dim Loc_DBFieldExtras() As String = {}
        ' Holds the document-level filter values in the same order as Loc_FilterDBFieldNames; its
        ' last slot is reserved for the order number being searched.
        Dim Loc_FilterFieldValues As New List(Of String)
        Dim Loc_FilterDBFieldNames As New List(Of String)
        Dim Loc_FilterTypes As New List(Of EDBSearchMode)
        Dim Loc_idx As Integer
        ' Database positions of the current order, keyed by item number followed by "_" and each
        ' filter value, e.g. item "10" with filters {"A","B"} gives "10_A_B". Entries are removed
        ' as they are paired.
        Dim Loc_ResultPosDictionary As CDictionary(Of String, CPosData)
        ' Document rows of the current order that are still unmatched, keyed by table row index.
        ' Rebuilt for every order number.
        Dim Loc_AlternativeIndexPosDictionary As CDictionary(Of Integer, CPosData)
        Dim Loc_Preis As Double
        Dim Loc_PreisMENGE As Double
        Dim Loc_PreisR As Double
        Dim Loc_ResultPosData As CPosData
        ' Remembers which extra field produced the current candidate, used only for the log
        ' message of the extra-field pass.
        Dim Loc_FieldWithMaximumMatches As Integer

        ' Maps each normalized order number to the row indexes of the document rows that carry it.
        Dim Loc_Pos2Index As CDictionary(Of String, Integer())
        Dim Loc_ResultTable As Zendelor.AddIn.DRID.Table
        Dim currentRow As Row
        Dim currentField As Field
        Dim Loc_ORDER_DELETED As String
        Dim Loc_IndexArray() As Integer
        Dim Loc_IndexArray2() As Integer
        Dim Loc_KeyOrderPos As String
        Dim Loc_BestPos As CPosData
        Dim Loc_PEIndex As Integer
        Dim Loc_Pos As String
        Dim Loc_PosText As String
        Dim Loc_Search_Orders As Integer
        ' Records every database position key of the current order and is never shrunk while the
        ' passes run. A key present here but gone from Loc_ResultPosDictionary was already
        ' consumed by another row.
        Dim Loc_PosDBIndexCheckDoubleDB As CDictionary(Of String, String)
        Dim Loc_FieldIndex As Integer
        Dim Loc_FoundPosition As Zendelor.AddIn.DRID.Field
        Dim Loc_Message As CLanguageTransformer
        Dim Loc_DBOrderPosition As CDatabasePosition
        Dim Loc_HasFilterfieldMatch As Boolean
        Dim Loc_NewPos As String



        ' If there is not enough information to run the FastMatcher, then exit
        If m_FastMatcherOptions < 0 Then

            ' Negative options switch the matcher off without any message.
            Exit Sub
        End If

        ' If executing FastMatcher for all positions is disabled, exit here...
        With Globals.SPAP.Config.EnabledFields
            ' All three fields must be enabled in the configuration; one disabled field is enough
            ' to skip matching quietly.
            If Not .PosOrderNumber.isEnabled Or Not .PosOrderItem.isEnabled Or Not .GroupPosSinglePrice.IsEnabled Then
                Exit Sub
            End If
        End With

        'prüfe ob am Anfang alle daten vorhanden, wenn nicht Meldung
        If gFieldMapping.TableOfPositionData = "" Or gFieldMapping.PosOrderNumber = "" Or gFieldMapping.PosOrderItem = "" Or gFieldMapping.PosQuantity = "" Or gFieldMapping.PosSinglePrice = "" Or gFieldMapping.PosDiscountRate = "" Or gFieldMapping.PosPricingUnit = "" Or gFieldMapping.PosTotalNetAmount = "" Then
            ' An incomplete field mapping is treated as a configuration error and surfaces as an
            ' exception to the caller of FastMatch.
            Throw New ApplicationException("Position data field mapping has to be complete for usage of FastMatch()!")
        End If

        ' A missing table or an empty table both end the run without touching anything.
        Loc_ResultTable = GetOutputRegionTable(Result, gFieldMapping.TableOfPositionData)

        If Loc_ResultTable Is Nothing Then
            Exit Sub
        End If

        If Loc_ResultTable.Rows.Count = 0 Then
            Exit Sub
        End If


        ' Fresh dictionaries per call; the per-order ones are cleared again inside the order loop.
        Loc_Pos2Index = New CDictionary(Of String, Integer())
        Loc_ResultPosDictionary = New CDictionary(Of String, CPosData)
        Loc_AlternativeIndexPosDictionary = New CDictionary(Of Integer, CPosData)
        Loc_PosDBIndexCheckDoubleDB = New CDictionary(Of String, String)

        'set optional variable Loc_DBFieldExtras
        If Not IsNothing(m_FastMatcherExtraDBFields) Then
            ' Both arrays get Int(UBound/2)+1 slots, one per pair. Example: four entries give
            ' UBound 3, Int(1.5) = 1, so two slots, filled from indexes 0 and 2.
            ReDim Loc_ResultRows(CInt(Int(UBound(m_FastMatcherExtraDBFields) / 2)))
            ReDim Loc_DBFieldExtras(CInt(Int(UBound(m_FastMatcherExtraDBFields) / 2)))
            ' Steps over the pairs; Loc_idx is always even, so Loc_idx / 2 is an exact slot
            ' number.
            For Loc_idx = 0 To UBound(m_FastMatcherExtraDBFields) - 1 Step 2
                Loc_ResultRows(CInt(Loc_idx / 2)) = m_FastMatcherExtraDBFields(Loc_idx)
                Loc_DBFieldExtras(CInt(Loc_idx / 2)) = m_FastMatcherExtraDBFields(Loc_idx + 1)
                log_debug("FastMatch", "Add db field " & Loc_ResultRows(CInt(Loc_idx / 2)) & ": " & Loc_DBFieldExtras(CInt(Loc_idx / 2)))
            Next
        End If


        ' Builds Loc_Pos2Index. Example: rows 0 and 2 both normalize to order key K, and row 1 has
        ' an empty order number. The result is K → {0, 2}, and row 1 is ignored.
        For Each currentRow In Loc_ResultTable.Rows
            currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderNumber).ToField
            ' The key is normalized with String_DeleteLeadingZeros, and the same normalization is
            ' applied to database order numbers later. The two sides compare only in this form.
            Loc_KeyOrderPos = String_DeleteLeadingZeros(currentField.Value.Text)
            ' Only fields at least JustRegistered and with non-empty raw text are grouped; other
            ' rows never take part in matching.
            If currentField.State >= EState.JustRegistered And currentField.Value.Text <> "" Then
                If Not Loc_Pos2Index.ContainsKey(Loc_KeyOrderPos) Then
                    ReDim Loc_IndexArray(0)
                    Loc_IndexArray(0) = currentField.RowIndex
                    Loc_Pos2Index.Add(Loc_KeyOrderPos, Loc_IndexArray)
                Else
                    Loc_IndexArray2 = Loc_Pos2Index.Item(Loc_KeyOrderPos)
                    ' The row-index array grows by one for each further row of the same order and
                    ' is stored back into the dictionary.
                    ReDim Preserve Loc_IndexArray2(UBound(Loc_IndexArray2) + 1)
                    Loc_IndexArray2(UBound(Loc_IndexArray2)) = currentField.RowIndex
                    Loc_Pos2Index.Item(Loc_KeyOrderPos) = Loc_IndexArray2
                End If
            End If
        Next

        'set Loc_PEIndex
        Loc_PEIndex = 0
        ' Probe string for the loop below; it gains one "0" per successful probe.
        Loc_ORDER_DELETED = "0"


        'hole zuerst den größtmöglichen Digit aus dem Anteil gelöschter Bstellungen
        Loc_DBOrderPosition = gDatabaseMapping.PositionData

        'Add zeros as long as an order number ending with them can be matched
        Do While UBound(ConvertToIntArray(gCatDB.FullMatch(Loc_DBOrderPosition.Name, New String() {Loc_DBOrderPosition.ColumnOrderNumber}, New String() {Loc_ORDER_DELETED}, New EDBSearchMode() {EDBSearchMode.ede_EndsWithLinks}, 1))) > -1
            ' Counts how many trailing-zero probes find a database row with the ede_EndsWithLinks
            ' search mode. The loop stops at the first probe with no hit. Example: hits for "0"
            ' and "00" but none for "000" leave Loc_PEIndex at 2, so each order is later searched
            ' with prefixes "", "0" and "00".
            Loc_PEIndex += 1
            Loc_ORDER_DELETED &= "0"
        Loop

        ' Read filter fields

        If Not IsNothing(m_FastMatcherFilterDBFields) Then
            ' Walks the filter pairs; an unpaired trailing name is not visited because the loop
            ' ends at UBound - 1.
            For Loc_idx = 0 To UBound(m_FastMatcherFilterDBFields) - 1 Step 2

                ' A filter whose region does not exist on the document is dropped silently, so
                ' name and value lists stay the same length.
                Try
                    CheckIfFieldExists(Result, m_FastMatcherFilterDBFields(Loc_idx))
                Catch ex As Exception
                    'Field does not exists => do not take it
                    Continue For
                End Try
                ' The filter value is taken once from the document-level region and reused for
                ' every order number.
                Loc_FilterFieldValues.Add(Result.Regions.Item(m_FastMatcherFilterDBFields(Loc_idx)).ToField.Value.Text)
                Loc_FilterDBFieldNames.Add(m_FastMatcherFilterDBFields(Loc_idx + 1))
                log_debug("FastMatch", "Add filter field " & m_FastMatcherFilterDBFields(Loc_idx) & ": " & m_FastMatcherFilterDBFields(Loc_idx + 1))
            Next
        End If


        ' The order-number column is always the last search column, matched against the value
        ' added in the order loop.
        Loc_FilterDBFieldNames.Add(Loc_DBOrderPosition.ColumnOrderNumber)

        ' Every search column, filters and order number alike, is searched with ede_MatchCaseFree.
        For Loc_idx = 0 To Loc_FilterDBFieldNames.Count - 1
            Loc_FilterTypes.Add(EDBSearchMode.ede_MatchCaseFree)
        Next

        ' Find best match
        For Each Loc_KeyOrderPos In Loc_Pos2Index.Keys
            ' Alle Positionen mit dieser best nr aus der DB besorgen
            Loc_ORDER_DELETED = ""

            ' Treffersuche
            For Loc_Search_Orders = 0 To Loc_PEIndex
                ' Before the first search the value list is one shorter than the name list. After
                ' that, the previous order-number value is removed here so the new one takes the
                ' last slot again.
                If Loc_FilterDBFieldNames.Count = Loc_FilterFieldValues.Count Then Loc_FilterFieldValues.RemoveAt(Loc_FilterFieldValues.Count - 1)
                ' Tries the order number with zero, one, two... leading zeros, up to Loc_PEIndex
                ' zeros.
                Loc_FilterFieldValues.Add(Loc_ORDER_DELETED & Loc_KeyOrderPos)
                ' At most 1000 database rows are returned for one order number.
                Loc_ResultRowIndizes = ConvertToIntArray(gCatDB.FullMatch(Loc_DBOrderPosition.Name, Loc_FilterDBFieldNames.ToArray(), Loc_FilterFieldValues.ToArray(), Loc_FilterTypes.ToArray(), Loc_MAX_MATCH_PER_ORDER_NO))
                ' The first prefix that yields rows wins; later prefixes are not tried.
                If UBound(Loc_ResultRowIndizes) > -1 Then Exit For
                ' If no prefix yields rows, Loc_ResultRowIndizes stays empty from the last attempt
                ' and the order is skipped below.
                Loc_ORDER_DELETED &= "0"
            Next Loc_Search_Orders

            ' Orders without database rows are left untouched: no messages and no alternatives.
            If UBound(Loc_ResultRowIndizes) > -1 Then
                Loc_ResultPosDictionary.Clear()
                Loc_PosDBIndexCheckDoubleDB.Clear()
                ' Each hit is checked again against the normalized key, because the case-free
                ' search may return rows whose normalized order number differs.
                For Loc_idx = 0 To UBound(Loc_ResultRowIndizes)
                    If String_DeleteLeadingZeros(gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBOrderPosition.ColumnOrderNumber, Loc_ResultRowIndizes(Loc_idx))) = Loc_KeyOrderPos Then
                        'Preiseinheit positionsgenau
                        Loc_BestPos = New CPosData
                        ' Quantity, pricing unit, price, item number and text are read from the
                        ' database row. The item number is normalized like the document side so
                        ' keys compare.
                        Loc_BestPos.Menge = tDblVal(gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBOrderPosition.ColumnQuantity, Loc_ResultRowIndizes(Loc_idx)))
                        ' The pricing unit is truncated to Integer after conversion through
                        ' tDblVal.
                        Loc_BestPos.Preiseinheit = CInt(tDblVal(gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBOrderPosition.ColumnPricingUnit, Loc_ResultRowIndizes(Loc_idx))))
                        Loc_BestPos.Einzelpreis = tDblVal(gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBOrderPosition.ColumnSinglePrice, Loc_ResultRowIndizes(Loc_idx)))
                        Loc_BestPos.BestPos = String_DeleteLeadingZeros(gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBOrderPosition.ColumnOrderItem, Loc_ResultRowIndizes(Loc_idx)))
                        Loc_BestPos.Text = gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBOrderPosition.ColumnText, Loc_ResultRowIndizes(Loc_idx))


                        'DB-Exras

                        If Not IsNothing(m_FastMatcherExtraDBFields) Then
                            ' Values are trimmed, and those shorter than three characters are
                            ' blanked, so short values can never drive the extra-field pass.
                            Dim dbFields() As String = {}
                            ReDim dbFields(UBound(Loc_DBFieldExtras))
                            For Loc_FieldIndex = 0 To UBound(Loc_DBFieldExtras)
                                dbFields(Loc_FieldIndex) = Trim(gCatDB.Select(Loc_DBOrderPosition.Name, Loc_DBFieldExtras(Loc_FieldIndex), Loc_ResultRowIndizes(Loc_idx)))
                                If Len(dbFields(Loc_FieldIndex)) < 3 Then
                                    dbFields(Loc_FieldIndex) = ""
                                End If
                            Next
                            Loc_BestPos.DBFields = dbFields
                        End If

                        'Filter-DB-Felder:
                        If Not IsNothing(m_FastMatcherFilterDBFields) Then
                            Dim Loc_FilterDBFields As New List(Of String)

                            ' Only filters whose region exists as a column of the position table
                            ' contribute, keeping the key layout equal to the one built for
                            ' document rows.
                            For Loc_FieldIndex = 0 To UBound(m_FastMatcherFilterDBFields) - 1 Step 2
                                Try
                                    CheckIfColumnExists(Result.Regions.Item(gFieldMapping.TableOfPositionData).ToTable(), m_FastMatcherFilterDBFields(Loc_FieldIndex))
                                Catch ex As Exception
                                    Continue For

                                End Try

                                ' The database value of the filter column is trimmed before it
                                ' becomes part of the key.
                                Loc_FilterDBFields.Add(Trim(gCatDB.Select(Loc_DBOrderPosition.Name, m_FastMatcherFilterDBFields(Loc_FieldIndex + 1), Loc_ResultRowIndizes(Loc_idx))))

                            Next
                            Loc_BestPos.FilterFields = Loc_FilterDBFields.ToArray

                        Else
                            Loc_BestPos.FilterFields = New String() {}
                        End If

                        ' Rows with zero quantity or zero price are left out of the order's
                        ' positions and only logged.
                        If Not Loc_BestPos.Menge = 0 And Not Loc_BestPos.Einzelpreis = 0 Then

                            ' Builds the position key, e.g. item "20" with one filter value "X"
                            ' gives "20_X".
                            Loc_Pos = Loc_BestPos.BestPos
                            If Loc_BestPos.FilterFields.Length > 0 Then
                                For Each Loc_FilterDBField In Loc_BestPos.FilterFields
                                    Loc_Pos &= "_" & Loc_FilterDBField
                                Next
                            End If

                            ' Two database rows with the same key make the order ambiguous.
                            If Not Loc_ResultPosDictionary.ContainsKey(Loc_Pos) Then
                                Loc_ResultPosDictionary.Add(Loc_Pos, Loc_BestPos)
                            Else
                                ' On a duplicate key every row of the whole position table gets
                                ' the error, not only rows of this order.
                                Loc_Message = gBooster.GetErrorPattern(407, "Error in position data, twice position rows: position is |1~S| for order number |2~S|", Loc_Pos & "|" & Loc_KeyOrderPos)
                                For Each currentRow In Loc_ResultTable.Rows
                                    Loc_FoundPosition = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                    Region_State_Set(Loc_FoundPosition, EState.JustRegistered, EError.TDoc, Loc_Message)
                                Next
                                ' Leaves InternalFastMatch entirely, so order numbers not yet
                                ' processed are not matched in this run.
                                Exit Sub
                            End If

                            ' Cannot collide here, because a duplicate key already left the method
                            ' above.
                            Loc_PosDBIndexCheckDoubleDB.Add(Loc_Pos, "")
                        Else
                            log_debug("FastMatch", "Ignoring EKPO Row with zero in column quantity or price")

                        End If
                    End If
                Next
                'einen Block weiter

                If Loc_ResultPosDictionary.Count > 0 Then
                    ' True only when the database search returned exactly one row, counted before
                    ' the zero-quantity or zero-price rows were dropped; used by the
                    ' single-position pass.
                    Dim Loc_Unique As Boolean

                    If UBound(Loc_ResultRowIndizes) = 0 Then
                        Loc_Unique = True
                    Else
                        Loc_Unique = False
                    End If

                    ' Row indexes of the document rows carrying this order number.
                    Loc_IndexArray = Loc_Pos2Index.Item(Loc_KeyOrderPos)

                    ' Table aufbauen
                    Loc_AlternativeIndexPosDictionary.Clear()
                    ' Builds the document-side record for each row of the order.
                    For Loc_idx = 0 To UBound(Loc_IndexArray)
                        currentRow = Loc_ResultTable.Rows(Loc_IndexArray(Loc_idx))
                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                        ' Alternatives of the order-item field are cleared so that only those
                        ' added at the end of this run remain.
                        currentField.Alternatives.Clear()

                        Loc_BestPos = New CPosData
                        Loc_BestPos.RowIndex = Loc_IndexArray(Loc_idx)

                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosSinglePrice).ToField
                        ' The price is taken from the field text without a state check; tDblVal
                        ' converts it.
                        Loc_BestPos.Einzelpreis = tDblVal(currentField.Value.Text)

                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosPricingUnit).ToField
                        ' Pricing unit, quantity and discount get -1 when the field is not set or
                        ' empty. Later checks treat a value below 0 as unknown and skip it.
                        If currentField.State >= EState.JustRegistered And currentField.Value.Text <> "" Then
                            Loc_BestPos.Preiseinheit = CInt(tDblVal(currentField.Value.Text))
                        Else
                            Loc_BestPos.Preiseinheit = -1
                        End If

                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosQuantity).ToField
                        If currentField.State >= EState.JustRegistered And currentField.Value.Text <> "" Then
                            Loc_BestPos.Menge = tDblVal(currentField.Value.Text)
                        Else
                            Loc_BestPos.Menge = -1
                        End If

                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosDiscountRate).ToField
                        If currentField.State >= EState.JustRegistered And currentField.Value.Text <> "" Then
                            Loc_BestPos.RabattSatz = tDblVal(currentField.Value.Text)
                        Else
                            Loc_BestPos.RabattSatz = -1
                        End If

                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                        ' An order item already read on the document makes the row a candidate for
                        ' the exact-item pass; empty here means the row must be matched by the
                        ' later passes.
                        If currentField.State >= EState.JustRegistered Then
                            Loc_BestPos.BestPos = String_DeleteLeadingZeros(currentField.Value.Text)
                        Else
                            Loc_BestPos.BestPos = ""
                        End If

                        'DB-Exras

                        If Not IsNothing(m_FastMatcherExtraDBFields) Then
                            Dim dbFields() As String = {}
                            ReDim dbFields(UBound(Loc_ResultRows))
                            For Loc_FieldIndex = 0 To UBound(Loc_ResultRows)
                                currentField = currentRow.Regions.Item(Loc_ResultRows(Loc_FieldIndex)).ToField
                                ' Here the state must be strictly above JustRegistered, stricter
                                ' than the >= tests used for quantity and price unit.
                                If currentField.State > EState.JustRegistered Then
                                    dbFields(Loc_FieldIndex) = currentField.Value.Text
                                Else
                                    dbFields(Loc_FieldIndex) = ""
                                End If
                            Next
                            Loc_BestPos.DBFields = dbFields
                        End If

                        'Filter-DB-Felder:
                        If Not IsNothing(m_FastMatcherFilterDBFields) Then
                            Dim Loc_FilterDBFields As New List(Of String)
                            ' Same filter selection as on the database side, so the two
                            ' FilterFields arrays line up index by index.
                            For Loc_FieldIndex = 0 To UBound(m_FastMatcherFilterDBFields) - 1 Step 2
                                Try
                                    CheckIfColumnExists(Result.Regions.Item(gFieldMapping.TableOfPositionData).ToTable(), m_FastMatcherFilterDBFields(Loc_FieldIndex))
                                Catch ex As Exception
                                    Continue For

                                End Try

                                ' A filter region below the required state contributes
                                ' String.Empty, keeping its slot so positions stay aligned.
                                currentField = currentRow.Regions.Item(m_FastMatcherFilterDBFields(Loc_FieldIndex)).ToField
                                If currentField.State > EState.JustRegistered Then
                                    Loc_FilterDBFields.Add(currentField.Value.Text)
                                Else
                                    Loc_FilterDBFields.Add(String.Empty)
                                End If
                            Next
                            Loc_BestPos.FilterFields = Loc_FilterDBFields.ToArray
                        Else
                            Loc_BestPos.FilterFields = New String() {}
                        End If

                        ' Every document row of the order starts as unmatched; the passes below
                        ' remove rows as they pair them.
                        Loc_AlternativeIndexPosDictionary.Add(Loc_BestPos.RowIndex, Loc_BestPos)

                    Next
                    ' The tPerfStart and tPerfStop calls with the same label bracket each pass for
                    ' timing; keep them paired when editing.
                    tPerfStart("FastMatch - Remove matched lines")
                    ' 1. Positionen entfernen, die bereits exakt auf positionszeile übereinstimmen
                    For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                        ' Pass for rows whose order item is already filled in: each such row
                        ' leaves the unmatched set whatever the outcome.
                        Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)

                        ' Rows with an empty item stay in the unmatched set for the later passes.
                        If Not Loc_BestPos.BestPos = "" Then
                            Loc_NewPos = Loc_BestPos.BestPos
                            Loc_HasFilterfieldMatch = False

                            ' Removed before the outcome is known, so even a rejected item is not
                            ' matched again by the other passes.
                            Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)

                            Loc_Pos = Loc_BestPos.BestPos

                            If Loc_BestPos.FilterFields.Length > 0 Then
                                For Each Loc_FilterDBField In Loc_BestPos.FilterFields
                                    Loc_Pos &= "_" & Loc_FilterDBField
                                Next
                            End If


                            ' Exact key hit: the row keeps its item, the pricing unit and quantity
                            ' may be adjusted to the database, and the pricing unit is checked.
                            If Loc_ResultPosDictionary.ContainsKey(Loc_Pos) Then
                                AdjustPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_Pos))
                                AdjustQuantityAndPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_Pos))

                                CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_Pos))

                                ' Consuming the database position here lets a second document row
                                ' with the same key be recognized as a duplicate below.
                                Loc_ResultPosDictionary.Remove(Loc_Pos)

                            Else
                                'It is not an order item
                                currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                ' The key was a real database position but is already consumed, so
                                ' the same position appears twice on the document.
                                If Loc_PosDBIndexCheckDoubleDB.ContainsKey(Loc_Pos) Then
                                    ' Position is found more than one time
                                    Loc_Message = gBooster.GetErrorPattern(60, "Position kommt mehrfach vor", "")
                                    gRegionMessages.Region_State_Set(currentField, EState.JustRegistered, EError.TDoc, Loc_Message)
                                Else
                                    'Position does not exist
                                    Loc_Message = Nothing
                                    ' Try to find some wrong filters
                                    Dim Loc_SearchString As String = Loc_Pos.Split(New String() {"_"}, StringSplitOptions.RemoveEmptyEntries)(0)
                                    ' Compares only the item-number part before the first "_".
                                    ' Example: the document key is "10_A" and the database has
                                    ' "10_B", so the item exists but the filter values differ.
                                    For Each Loc_DB_Position In Loc_PosDBIndexCheckDoubleDB
                                        ' Stops at the first database key with the same item
                                        ' number; one such key is enough to choose the filter
                                        ' message.
                                        If Loc_DB_Position.Key.Split(New String() {"_"}, StringSplitOptions.None)(0) = Loc_SearchString Then
                                            Loc_Message = gBooster.GetErrorPattern(413, "Position does not match filtering criteria", "")
                                            Exit For
                                        End If
                                    Next
                                    ' No database key shares the item number, so the item is
                                    ' reported as not part of the order.
                                    If Loc_Message Is Nothing Then
                                        Loc_Message = gBooster.GetErrorPattern(61, "Position nicht in der Bestellung vorhanden", "")
                                    End If
                                    gRegionMessages.Region_State_Set(currentField, EState.JustRegistered, EError.TDoc, Loc_Message)
                                End If
                            End If
                        End If

                    Next
                    tPerfStop("FastMatch - Remove matched lines")


                    ' Defaults mean "not in verification": no row is protected from automatic
                    ' assignment.
                    Dim Loc_IsToVerify As Boolean = False
                    Dim Loc_RowIndexCurrentCurrentRegion As Integer = -1

                    ' Only when the component role contains VERIFY, in any case, is the current
                    ' region inspected.
                    If InStr(UCase(CoreApplication.ComponentRole), "VERIFY") > 0 Then
                        Try
                            ' When the focused region is the order-item field, its row index is
                            ' remembered. Every later pass skips assigning to that row and leaves
                            ' it for manual entry. Any exception here keeps the defaults.
                            Dim Loc_CurrentRegion As VerifyCore = CoreApplication.Component.ToVerify
                            If Not Loc_CurrentRegion Is Nothing Then
                                If Not Loc_CurrentRegion.CurrentRegion Is Nothing Then
                                    If Loc_CurrentRegion.CurrentRegion.Name = gFieldMapping.PosOrderItem Then
                                        Loc_IsToVerify = True
                                        Loc_RowIndexCurrentCurrentRegion = Loc_CurrentRegion.CurrentRegion.ToField().RowIndex
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    End If

                    ' Pass using the extra database fields; runs only when pairs were configured.
                    If Not IsNothing(m_FastMatcherExtraDBFields) Then
                        'Matchen mit DB-Extras
                        '+++++++++++++++++++++ Cascade +++++++++++++++++++++++++++++++
                        tPerfStart("FastMatch - Match Step 1")
                        ' 2. Iterating through all positions of the orderbook and try to find a unique position match by DB-Extras
                        For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys

                            ' Each non-empty extra value of the row is tried in turn against the
                            ' same slot of every remaining database position.
                            Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)
                            ' Assumes DBFields is set, which holds because both sides fill it
                            ' under the same condition.
                            For Loc_FieldIndex = 0 To UBound(Loc_BestPos.DBFields)
                                ' Blank values, including database values blanked for being
                                ' shorter than three characters, never produce a match.
                                If Loc_BestPos.DBFields(Loc_FieldIndex) <> "" Then
                                    Loc_PosText = ""

                                    For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                        Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)

                                        ' An equal value in the same slot makes the position a
                                        ' candidate; FilterAndSetNewPos also requires equal filter
                                        ' values and clears the result on a second candidate.
                                        If Loc_ResultPosData.DBFields(Loc_FieldIndex) = Loc_BestPos.DBFields(Loc_FieldIndex) Then
                                            ' Adjust PricingUnit in database
                                            'matcht zum Teil
                                            If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                                Exit For
                                            End If
                                            If Loc_PosText <> "" Then
                                                ' Set only while a single candidate is held; after
                                                ' an ambiguity Loc_PosText is "" and the index keeps
                                                ' its older value.
                                                Loc_FieldWithMaximumMatches = Loc_FieldIndex
                                            End If

                                        End If
                                    Next Loc_Pos2Item

                                    'matcht

                                    If Loc_PosText <> "" Then
                                        ' wenn verify 

                                        If Loc_IsToVerify = False Or Loc_RowIndexCurrentCurrentRegion <> Loc_BestPos.RowIndex Then
                                            ' The region name for the log is found at index 2 ×
                                            ' field index in the pair array.
                                            log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " by database field match " & m_FastMatcherExtraDBFields(Loc_FieldWithMaximumMatches * 2) & "=" & Loc_BestPos.DBFields(Loc_FieldWithMaximumMatches))

                                            currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                            currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                            ' Only the item number, the text before the first "_",
                                            ' is written to the order-item field.
                                            tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))
                                            AdjustPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                            AdjustQuantityAndPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                            CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                            CheckQuantityAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                            ' After a match both entries are removed, so the
                                            ' database position cannot be given to another row.
                                            Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                            Loc_ResultPosDictionary.Remove(Loc_PosText)
                                            ' Stops trying further extra fields for this row once
                                            ' it is matched.
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next Loc_FieldIndex
                        Next Loc_MatchResultPosIndex

                        tPerfStop("FastMatch - Match Step 1")
                    End If

                    ' 3. match prices and the same pricing unit, ok we can even check the linequantity because it does plausi check for this document
                    tPerfStart("FastMatch - Match Step 2")
                    ' Price pass, always active: rows with a positive price are matched to a
                    ' single remaining position with an equal price.
                    For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                        Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)
                        ' The document price is compared as read, after discount, and after
                        ' discount rounded to two decimals.
                        Loc_Preis = Loc_BestPos.Einzelpreis
                        ' Rows with price 0 are skipped.
                        If Loc_Preis > 0 Then
                            Loc_PreisMENGE = Loc_Preis
                            If Loc_BestPos.RabattSatz > 0 Then
                                ' Discount is a percentage. Example: 19.99 with discount 5 gives
                                ' 18.9905.
                                Loc_PreisMENGE = Loc_Preis * (1 - Loc_BestPos.RabattSatz / 100)
                            End If
                            ' Continuing the example, 18.9905 rounds to 18.99, so a database price
                            ' of 18.99 still matches.
                            Loc_PreisR = Math.Round(Loc_PreisMENGE, 2)
                            Loc_PosText = ""
                            For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)

                                ' An exact match on the undiscounted price is tried first.
                                If Loc_ResultPosData.Einzelpreis = Loc_Preis Then

                                    ' Adjust PricingUnit in database
                                    'Status Loc_Pos1 - wenn Preis onLy net amount

                                    'matcht zum Teil
                                    If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                        Exit For
                                    End If
                                Else
                                    ' The first part accepts a database price equal to the
                                    ' discounted or the rounded value. When it holds, the second
                                    ' part holds too: either both values are equal, or the
                                    ' database price equals exactly one of them.
                                    If (Loc_ResultPosData.Einzelpreis = Loc_PreisMENGE Or Loc_ResultPosData.Einzelpreis = Loc_PreisR) AndAlso (Loc_PreisMENGE = Loc_PreisR Or ((Loc_ResultPosData.Einzelpreis = Loc_PreisMENGE) And (Loc_ResultPosData.Einzelpreis <> Loc_PreisR) Or (Loc_ResultPosData.Einzelpreis <> Loc_PreisMENGE) And Loc_ResultPosData.Einzelpreis = Loc_PreisR)) Then
                                        If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                            Exit For
                                        End If


                                    End If
                                End If
                            Next Loc_Pos2Item
                            ' Assigned only when exactly one candidate remained.
                            If Loc_PosText <> "" Then
                                ' The row being edited in verification is never overwritten.
                                If Loc_IsToVerify = False Or Loc_RowIndexCurrentCurrentRegion <> Loc_BestPos.RowIndex Then
                                    log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " by price ")

                                    currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                    currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                    tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))

                                    ' The return value is ignored here; with bit 8 the call may
                                    ' still rewrite quantity, price and pricing unit before the
                                    ' checks run.
                                    AdjustQuantityAndPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                    CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                    CheckQuantityAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                    Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                    Loc_ResultPosDictionary.Remove(Loc_PosText)

                                End If
                            End If

                        End If
                    Next Loc_MatchResultPosIndex

                    tPerfStop("FastMatch - Match Step 2")
                    ' 4. Match pricing unit and position
                    If (m_FastMatcherOptions And 2) = 2 Then
                        ' Pricing-unit pass: a database position counts as a candidate when
                        ' AdjustPricingUnitDB finds equal prices per unit under different pricing
                        ' units.
                        tPerfStart("FastMatch - Match Step 3")
                        ' With bit 8 set, each successful AdjustPricingUnitDB call already
                        ' rewrites the row's price and pricing unit while candidates are scanned,
                        ' before uniqueness is known.
                        For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                            Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)

                            Loc_PosText = ""
                            For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                ' Every remaining database position is tried against the current
                                ' row.
                                Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)

                                ' Adjust PricingUnit in database
                                If AdjustPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosData) Then
                                    'matcht zum Teil

                                    If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                        Exit For
                                    End If


                                End If
                            Next Loc_Pos2Item

                            'matcht


                            If Loc_PosText <> "" Then
                                ' The price and pricing unit were already compared by
                                ' AdjustPricingUnitDB, so only the checks follow the assignment.
                                If Loc_IsToVerify = False Or Loc_RowIndexCurrentCurrentRegion <> Loc_BestPos.RowIndex Then
                                    log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " by price adjusting pricing unit")

                                    currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                    currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                    tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))
                                    ' If bit 8 caused posData to take the database values, this
                                    ' check finds them equal and sets no message.
                                    CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                    CheckQuantityAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                    Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                    Loc_ResultPosDictionary.Remove(Loc_PosText)

                                End If
                            End If

                        Next Loc_MatchResultPosIndex
                        tPerfStop("FastMatch - Match Step 3")
                    End If


                    'choose lineitem with the same price and quantity
                    If (m_FastMatcherOptions And 1) = 1 Then
                        ' Price-and-quantity pass: the same price rules as the price pass, with
                        ' the quantity required to be exactly equal as well.
                        tPerfStart("FastMatch - Match Step 4")
                        For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                            Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)
                            Loc_Preis = Loc_BestPos.Einzelpreis
                            ' Needs positive price and positive quantity; rows left at -1 because
                            ' of an unset quantity are skipped.
                            If Loc_Preis > 0 And Loc_BestPos.Menge > 0 Then

                                Loc_PreisMENGE = Loc_Preis
                                If Loc_BestPos.RabattSatz > 0 Then
                                    Loc_PreisMENGE = Loc_Preis * (1 - Loc_BestPos.RabattSatz / 100)
                                End If

                                Loc_PreisR = Math.Round(Loc_PreisMENGE, 2)
                                Loc_PosText = ""

                                For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                    Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)
                                    ' Undiscounted price and quantity both equal.
                                    If Loc_ResultPosData.Einzelpreis = Loc_Preis And Loc_ResultPosData.Menge = Loc_BestPos.Menge Then
                                        'matcht zum Teil


                                        If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                            Exit For
                                        End If

                                    Else
                                        ' Discounted or rounded price equal, with equal quantity.
                                        If (Loc_ResultPosData.Einzelpreis = Loc_PreisMENGE Or Loc_ResultPosData.Einzelpreis = Loc_PreisR) And Loc_ResultPosData.Menge = Loc_BestPos.Menge Then

                                            ' Same either-value rule as in the price pass.
                                            If Loc_PreisMENGE = Loc_PreisR Or ((Loc_ResultPosData.Einzelpreis = Loc_PreisMENGE) And (Loc_ResultPosData.Einzelpreis <> Loc_PreisR) Or (Loc_ResultPosData.Einzelpreis <> Loc_PreisMENGE) And Loc_ResultPosData.Einzelpreis = Loc_PreisR) Then
                                                If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                                    Exit For
                                                End If


                                            End If
                                        End If
                                    End If

                                Next Loc_Pos2Item

                                If Loc_PosText <> "" Then
                                    If Loc_IsToVerify = False Or Loc_RowIndexCurrentCurrentRegion <> Loc_BestPos.RowIndex Then
                                        log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " by price and quantity ")

                                        currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                        tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))
                                        ' Quantity is already known to be equal, so only the
                                        ' pricing unit is checked.
                                        CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))

                                        Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                        Loc_ResultPosDictionary.Remove(Loc_PosText)
                                    End If
                                End If

                            End If
                        Next Loc_MatchResultPosIndex
                        tPerfStop("FastMatch - Match Step 4")
                    End If

                    ' 5. Match price and quantity adjust the pricing unit in database
                    If (m_FastMatcherOptions And 1) = 1 And (m_FastMatcherOptions And 2) = 2 Then
                        ' Quantity and pricing-unit pass; runs only when bits 1 and 2 are both
                        ' set.
                        tPerfStart("FastMatch - Match Step 5")
                        For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                            Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)
                            ' The document pricing unit, price and quantity must all be known and
                            ' positive.
                            If Loc_BestPos.Preiseinheit > 0 And Loc_BestPos.Einzelpreis > 0 And Loc_BestPos.Menge > 0 Then
                                Loc_PosText = ""

                                For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                    Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)

                                    ' Adjust PricingUnit in database
                                    If Loc_ResultPosData.Preiseinheit > 0 Then
                                        ' A candidate when the totals quantity × price ÷ pricing
                                        ' unit agree within 0.01 and the quantity rescaling is
                                        ' consistent. With bit 8 the row may be rewritten during
                                        ' the scan.
                                        If AdjustQuantityAndPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosData) Then
                                            'matcht zum Teil
                                            If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                                Exit For
                                            End If

                                        End If
                                        'matcht
                                    End If
                                Next Loc_Pos2Item
                                ' Assigned only when exactly one candidate remained.
                                If Loc_PosText <> "" Then
                                    If Loc_IsToVerify = False Or Loc_RowIndexCurrentCurrentRegion <> Loc_BestPos.RowIndex Then
                                        log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " by price and quantity adjusting pricing unit")

                                        currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                        tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))
                                        CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                        Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                        Loc_ResultPosDictionary.Remove(Loc_PosText)
                                    End If
                                End If
                            End If

                        Next Loc_MatchResultPosIndex
                        tPerfStop("FastMatch - Match Step 5")
                    End If

                    ' 6: If every option before was not successful and when the order has only one position, use it!
                    If (m_FastMatcherOptions And 4) = 4 Then
                        ' Single-position pass: when the database search returned exactly one row,
                        ' the remaining position is given to an unmatched row without comparing
                        ' prices or filters.
                        tPerfStart("FastMatch - Match Step 6")
                        For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                            Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)

                            ' Loc_Unique is fixed for the order, so this test is the same for
                            ' every row.
                            If Loc_Unique = True Then
                                'matcht

                                For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                    Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)
                                    ' Rebuilds the dictionary key from the entry so it can be
                                    ' removed after assignment.
                                    Loc_PosText = Loc_ResultPosData.BestPos
                                    If Loc_ResultPosData.FilterFields.Length > 0 Then
                                        For Each Loc_FilterDBField In Loc_ResultPosData.FilterFields
                                            Loc_PosText &= "_" & Loc_FilterDBField
                                        Next
                                    End If

                                    ' Adjust PricingUnit in database
                                    If Not (Loc_IsToVerify = True And Loc_RowIndexCurrentCurrentRegion = Loc_BestPos.RowIndex) Then


                                        ' The assignment happens inside the loop over positions;
                                        ' no FilterAndSetNewPos check is involved.
                                        log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " because it has only one position")

                                        currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                        ' As elsewhere, only the item-number part of the key is
                                        ' written.
                                        tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))

                                        ' Both adjust helpers run first, then both checks, so the
                                        ' checks see any values bit 8 let the helpers write.
                                        AdjustPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                        AdjustQuantityAndPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                        CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                        CheckQuantityAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                        Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                        Loc_ResultPosDictionary.Remove(Loc_PosText)

                                    End If

                                Next Loc_Pos2Item

                            End If
                        Next Loc_MatchResultPosIndex
                        tPerfStop("FastMatch - Match Step 6")
                    End If

                    ' 7. Verszuchte zu matchen durch unique Items
                    If (m_FastMatcherOptions And 32) = 32 Then
                        ' Unique-quantity pass: a row whose positive quantity equals that of
                        ' exactly one remaining position is matched to it.
                        tPerfStart("FastMatch - Match Step 7")
                        For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                            Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)

                            ' Rows with unknown quantity (-1) or zero quantity are skipped.
                            If Loc_BestPos.Menge > 0 Then
                                Loc_PosText = ""

                                For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                    Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)
                                    ' Only quantity and filter values are compared; price plays no
                                    ' part.
                                    If Loc_ResultPosData.Menge = Loc_BestPos.Menge Then
                                        If Not FilterAndSetNewPos(Loc_PosText, Loc_BestPos, Loc_ResultPosData) Then
                                            Exit For
                                        End If
                                    End If

                                Next Loc_Pos2Item
                                If Loc_PosText <> "" Then
                                    'matcht

                                    If Loc_IsToVerify = False Or Loc_RowIndexCurrentCurrentRegion <> Loc_BestPos.RowIndex Then
                                        log_debug("FastMatch", "Row " & Loc_MatchResultPosIndex & " matched pos " & Loc_PosText & " of order " & Loc_KeyOrderPos & " by unique quantity ")

                                        currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                        tRegionSet(currentField, Loc_PosText.Split(New String() {"_"}, StringSplitOptions.None)(0))

                                        ' The return value is ignored; it only gives the pricing
                                        ' unit a chance to be adjusted before the check.
                                        AdjustPricingUnitDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))

                                        CheckPricingUnitAgainstDB(Result, Loc_BestPos, Loc_ResultPosDictionary.Item(Loc_PosText))
                                        Loc_AlternativeIndexPosDictionary.Remove(Loc_MatchResultPosIndex)
                                        Loc_ResultPosDictionary.Remove(Loc_PosText)
                                    End If
                                End If
                            End If
                        Next Loc_MatchResultPosIndex
                        tPerfStop("FastMatch - Match Step 7")
                    End If

                    ' Rows still unmatched get one alternative on their order-item field for each
                    ' remaining position whose price fits. Nothing is assigned here.
                    tPerfStart("FastMatch - Set alternatives")
                    For Each Loc_MatchResultPosIndex In Loc_AlternativeIndexPosDictionary.Keys
                        Loc_BestPos = Loc_AlternativeIndexPosDictionary.Item(Loc_MatchResultPosIndex)
                        Loc_Preis = Loc_BestPos.Einzelpreis
                        ' Price 0 is included here, unlike in the matching passes.
                        If Loc_Preis >= 0 Then
                            Loc_PreisMENGE = Loc_Preis
                            If Loc_BestPos.RabattSatz > 0 Then
                                Loc_PreisMENGE = Loc_Preis * (1 - Loc_BestPos.RabattSatz / 100)
                            End If
                            Loc_PreisR = Math.Round(Loc_PreisMENGE, 2)
                            For Each Loc_Pos2Item In Loc_ResultPosDictionary.Keys
                                Loc_ResultPosData = Loc_ResultPosDictionary.Item(Loc_Pos2Item)

                                ' Uses the same price rules as the price pass, but every fitting
                                ' position is offered, not just a single one.
                                If Loc_ResultPosData.Einzelpreis = Loc_Preis Then
                                    currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                    currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                    ' Each alternative is created with -1 as its argument.
                                    Dim Loc_Alternative = currentField.Alternatives.Create(-1)
                                    ' Text is the item number, two spaces, "#", then the position
                                    ' text from the database.
                                    Loc_Alternative.Text = Loc_ResultPosData.BestPos & "  #" & Loc_ResultPosData.Text

                                ElseIf (Loc_ResultPosData.Einzelpreis = Loc_PreisMENGE Or Loc_ResultPosData.Einzelpreis = Loc_PreisR) AndAlso (Loc_PreisMENGE = Loc_PreisR Or ((Loc_ResultPosData.Einzelpreis = Loc_PreisMENGE) And (Loc_ResultPosData.Einzelpreis <> Loc_PreisR) Or (Loc_ResultPosData.Einzelpreis <> Loc_PreisMENGE) And Loc_ResultPosData.Einzelpreis = Loc_PreisR)) Then
                                    currentRow = Loc_ResultTable.Rows(Loc_BestPos.RowIndex)
                                    currentField = GetOutputRegion(currentRow, gFieldMapping.PosOrderItem).ToField
                                    Dim Loc_Alternative = currentField.Alternatives.Create(-1)
                                    Loc_Alternative.Text = Loc_ResultPosData.BestPos & "  #" & Loc_ResultPosData.Text

                                End If
                            Next Loc_Pos2Item
                        End If
                    Next Loc_MatchResultPosIndex


                    tPerfStop("FastMatch - Set alternatives")
                End If
            End If
        Next Loc_KeyOrderPos
    End Sub
    ''' <summary>
    ''' Shared uniqueness rule for all matching passes. newPos accumulates the key of the first
    ''' candidate whose filter values all equal the row's; a second such candidate resets newPos to
    ''' "" and returns False so the caller leaves its loop. Returns True otherwise, including when
    ''' filters differ, which leaves newPos unchanged. Example: the first candidate sets "10_A"; a
    ''' second equal candidate clears it and no match is made.
    ''' </summary>
    Private Function FilterAndSetNewPos(ByRef newPos As String, ByVal posData As CPosData, ByVal dbData As CPosData) As Boolean
        Dim Loc_HasFilterfieldMatch As Boolean = True
        ' Loops over the database filter values and indexes the row's array the same way; both
        ' sides were built from the same filter selection and must line up.
        For Loc_FilterDBField = 0 To dbData.FilterFields.Length - 1
            If Not dbData.FilterFields(Loc_FilterDBField) = posData.FilterFields(Loc_FilterDBField) Then
                Loc_HasFilterfieldMatch = False
                Exit For
            End If
        Next Loc_FilterDBField
        ' A filter mismatch is not an error; the position is just not a candidate.
        If Loc_HasFilterfieldMatch Then
            If newPos = "" Then
                newPos = dbData.BestPos
                If dbData.FilterFields.Length > 0 Then
                    For Each Loc_FilterDBField In dbData.FilterFields
                        newPos &= "_" & Loc_FilterDBField
                    Next
                End If
            Else ' two possible matches
                ' Clearing newPos makes the caller's "is it matched" test fail, so an ambiguous
                ' row stays unmatched.
                newPos = ""
                Return False
            End If
        End If
        ' True also covers the mismatch case, so the caller keeps scanning.
        Return True
    End Function
    ''' <summary>
    ''' Sets an error on the document pricing-unit field when it differs from the database. The
    ''' message depends on which of the two units fails IsValidPricingUnit, with the document unit
    ''' tested first; a plain mismatch is reported only when both are valid.
    ''' </summary>
    Private Sub CheckPricingUnitAgainstDB(ByVal Result As RID, ByVal posData As CPosData, ByVal dbData As CPosData)
        '+++VERSION+++
        '++ 2.1.6.3
        '+++ENDE+++
        If (m_FastMatcherOptions And 16) = 16 Then
            ' Bit 16 disables this check before the timer starts, so no tPerfStop is needed on
            ' this path.
            Exit Sub
        End If

        ' geht um falsche Preiseinheiten
        'hole Liste aus der Bestellung
        'wenn die Preiseinheit von unserem Satz ist, werden die Rabatte nicht verglichen
        'nur die Menge muss übereinstimmen
        tPerfStart("FastMatch - CheckPricingUnitAgainstDB")
        ' -1 marks a pricing unit that was not read from the document; nothing can be compared.
        If posData.Preiseinheit < 0 Then
            tPerfStop("FastMatch - CheckPricingUnitAgainstDB")
            Exit Sub
        End If

        ' Equal units need no message; every other exit below stops the timer before leaving.
        If posData.Preiseinheit = dbData.Preiseinheit Then

        Else
            Dim Loc_ResultTable As Zendelor.AddIn.DRID.Table
            Dim currentRow As Row
            Dim currentField As Field
            Dim Loc_Message As CLanguageTransformer

            Loc_ResultTable = GetOutputRegionTable(Result, gFieldMapping.TableOfPositionData)
            currentRow = Loc_ResultTable.Rows(posData.RowIndex)
            currentField = GetOutputRegion(currentRow, gFieldMapping.PosPricingUnit).ToField
            If Not Utils.Document.IsValidPricingUnit(posData.Preiseinheit) Then
                Loc_Message = gBooster.GetErrorPattern(57, "PE ungültig", "")
                gRegionMessages.Region_State_Set(currentField, EState.JustRegistered, EError.TDoc, Loc_Message)
                tPerfStop("FastMatch - CheckPricingUnitAgainstDB")
                Exit Sub
            ElseIf Not Utils.Document.IsValidPricingUnit(dbData.Preiseinheit) Then
                ' The database value is passed to the message as a string argument.
                Loc_Message = gBooster.GetErrorPattern(58, "PE in DB ungültig: |1~S", CStr(dbData.Preiseinheit))
                gRegionMessages.Region_State_Set(currentField, EState.JustRegistered, EError.TDoc, Loc_Message)
                tPerfStop("FastMatch - CheckPricingUnitAgainstDB")
                Exit Sub
            Else
                ' Both units are valid but differ; the expected database unit is included in the
                ' message.
                Loc_Message = gBooster.GetErrorPattern(59, "PE weicht von Bestelldaten ab: |1~S", CStr(dbData.Preiseinheit))
                gRegionMessages.Region_State_Set(currentField, EState.JustRegistered, EError.TDoc, Loc_Message)
            End If
        End If
        tPerfStop("FastMatch - CheckPricingUnitAgainstDB")
    End Sub
    ''' <summary>
    ''' Sets an error on the quantity field when the document quantity differs from the database
    ''' one. Bit 16 and an unknown quantity (-1) both skip the check.
    ''' </summary>
    Private Sub CheckQuantityAgainstDB(ByVal Result As RID, ByVal posData As CPosData, ByVal dbData As CPosData)
        '+++VERSION+++
        '++ 2.1.8
        '+++ENDE+++
        If (m_FastMatcherOptions And 16) = 16 Then
            Exit Sub
        End If

        ' geht um falsche Preise
        'hole Liste aus der Bestellung
        'wenn die preiseinheit von unserem satz ist, werden die rabatte nicht verglichen
        'nur die menge muss übereinstimmen
        tPerfStart("FastMatch - CheckQuantityAgainstDB")
        ' Quantity -1 means it was not read from the document; the timer is stopped before
        ' leaving.
        If posData.Menge < 0 Then
            tPerfStop("FastMatch - CheckQuantityAgainstDB")
            Exit Sub
        End If

        ' Compares the two Double values with plain equality.
        If posData.Menge = dbData.Menge Then

        Else
            Dim Loc_ResultTable As Zendelor.AddIn.DRID.Table
            Dim currentRow As Row
            Dim currentField As Field
            Dim Loc_Message As CLanguageTransformer

            Loc_ResultTable = GetOutputRegionTable(Result, gFieldMapping.TableOfPositionData)
            currentRow = Loc_ResultTable.Rows(posData.RowIndex)
            currentField = GetOutputRegion(currentRow, gFieldMapping.PosQuantity).ToField
            ' The database quantity is passed to the message via ToString.
            Loc_Message = gBooster.GetErrorPattern(318, "Menge weicht von Bestelldaten ab: |1~S", dbData.Menge.ToString)
            gRegionMessages.Region_State_Set(currentField, EState.JustRegistered, EError.TDoc, Loc_Message)
        End If
        tPerfStop("FastMatch - CheckQuantityAgainstDB")
    End Sub
    ''' <summary>
    ''' Returns True when the document and database prices are the same per single unit under
    ''' different valid pricing units. Example: document 5.00 for unit 1 and database 500 for unit
    ''' 100 give 5 = 5. With bit 8 set, posData and the price and pricing-unit fields take the
    ''' database values. Every other path leaves the function result False.
    ''' </summary>
    Private Function AdjustPricingUnitDB(ByVal Result As RID, ByVal posData As CPosData, ByVal dbData As CPosData) As Boolean
        '+++VERSION+++
        '++ 2.1.9
        '++ 2.1.3
        '+++ENDE+++
        Dim Loc_ResultTable As Zendelor.AddIn.DRID.Table
        Dim currentRow As Row
        Dim currentField As Field
        Dim Loc_PU As Integer
        Dim Loc_Preis As Double
        Dim Loc_DB_PU As Integer
        Dim Loc_Preis_DB As Double
        Dim Loc_PreisR As Double
        Dim Loc_PreisMENGE As Double
        Dim Loc_PreisMENGER As Double
        Dim Loc_DB_PreisMENGE As Double

        tPerfStart("FastMatch - AdjustPricingUnitDB")
        ' Works on local copies until a match is certain; posData changes only inside the bit 8
        ' branch.
        Loc_PU = posData.Preiseinheit
        Loc_Preis = posData.Einzelpreis
        Loc_DB_PU = dbData.Preiseinheit
        Loc_Preis_DB = dbData.Einzelpreis

        ' Equal units, an invalid unit on either side or a non-positive document price all give
        ' False.
        If Not Loc_PU = Loc_DB_PU And Utils.Document.IsValidPricingUnit(Loc_PU) And Utils.Document.IsValidPricingUnit(Loc_DB_PU) And Loc_Preis > 0 Then
            If posData.RabattSatz > 0 Then
                ' The discount is applied before dividing by the pricing unit, as in the price
                ' pass.
                Loc_Preis *= (1 - posData.RabattSatz / 100)
            End If
            Loc_PreisR = Math.Round(Loc_Preis, 2)

            ' The per-unit price is computed both unrounded and from the price rounded to two
            ' decimals; the database per-unit price uses no discount.
            Loc_PreisMENGE = Loc_Preis / Loc_PU
            Loc_PreisMENGER = Loc_PreisR / Loc_PU
            Loc_DB_PreisMENGE = Loc_Preis_DB / Loc_DB_PU


            ' Accepts when either per-unit document price equals the database per-unit price; the
            ' second part follows from the first, as in the price pass.
            If (Loc_PreisMENGE = Loc_DB_PreisMENGE Or Loc_PreisMENGER = Loc_DB_PreisMENGE) AndAlso (Loc_PreisMENGE = Loc_PreisMENGER Or ((Loc_PreisMENGE = Loc_DB_PreisMENGE) And (Loc_PreisMENGER <> Loc_DB_PreisMENGE) Or (Loc_PreisMENGE <> Loc_DB_PreisMENGE) And Loc_PreisMENGER = Loc_DB_PreisMENGE)) Then
                ' Set even when bit 8 is off, so passes can use the result as a match test without
                ' writing anything.
                AdjustPricingUnitDB = True
                ' Bit 8 allows writing the database price and pricing unit back to posData and to
                ' the row's fields.
                If (m_FastMatcherOptions And 8) = 8 Then
                    log_debug("AdjustPricingUnitDB", "Adjusting price unit " & posData.Preiseinheit & " for " & posData.Einzelpreis & " to db price unit " & dbData.Preiseinheit & ": " & dbData.Einzelpreis)

                    ' posData is changed too, so later checks in the same pass compare the new
                    ' values.
                    posData.Preiseinheit = dbData.Preiseinheit
                    posData.Einzelpreis = dbData.Einzelpreis

                    Loc_ResultTable = GetOutputRegionTable(Result, gFieldMapping.TableOfPositionData)
                    currentRow = Loc_ResultTable.Rows(posData.RowIndex)
                    currentField = GetOutputRegion(currentRow, gFieldMapping.PosSinglePrice).ToField
                    ' The price is formatted for the price field through gSPCore before it is
                    ' written.
                    tRegionSet(currentField, gSPCore.GetJalnevoFormatFromVariant(posData.Einzelpreis, CType(currentField, Region).Name))
                    currentField = GetOutputRegion(currentRow, gFieldMapping.PosPricingUnit).ToField
                    tRegionSet(currentField, CStr(posData.Preiseinheit))
                End If
            End If
        End If
        tPerfStop("FastMatch - AdjustPricingUnitDB")
    End Function
    ''' <summary>
    ''' Returns True when quantity × price ÷ pricing unit on the document matches the database total
    ''' within 0.01 and the two quantities differ by a whole power of ten. The power is taken from
    ''' rounded base-10 logs, the document values are rescaled to the database pricing unit, and the
    ''' total is tested again. With bit 8 the database quantity, price and pricing unit are written
    ''' to posData and the fields. Example: document 1000 × 5 ÷ 1000 = 5 against database 1 × 5 ÷ 1
    ''' = 5, so the first test passes.
    ''' </summary>
    Private Function AdjustQuantityAndPricingUnitDB(ByVal Result As RID, ByVal posData As CPosData, ByVal dbData As CPosData) As Boolean
        '+++VERSION+++
        '++ 2.1.9
        '++ 2.1.3
        '+++ENDE+++
        Dim Loc_ResultTable As Zendelor.AddIn.DRID.Table
        Dim currentRow As Row
        Dim currentField As Field
        Dim Loc_PU As Integer
        Dim Loc_Preis As Double
        Dim Loc_Menge As Double
        Dim Loc_DB_PU As Integer
        Dim Loc_Preis_DB As Double
        Dim Loc_Menge_DB As Double
        Dim Loc_PreisR As Double
        Dim Loc_MengePU As Double
        Dim Loc_MengePUR As Double
        Dim Loc_DB_MengePU As Double
        Dim Loc_DiffPUs As Double

        tPerfStart("FastMatch - AdjustQuantityAndPricingUnitDB")
        Loc_PU = posData.Preiseinheit
        Loc_Preis = posData.Einzelpreis
        Loc_Menge = posData.Menge
        Loc_DB_PU = dbData.Preiseinheit
        Loc_Preis_DB = dbData.Einzelpreis
        Loc_Menge_DB = dbData.Menge


        ' Both pricing units must be valid and the document price and quantity positive; otherwise
        ' the function result stays False.
        If Utils.Document.IsValidPricingUnit(Loc_PU) And Utils.Document.IsValidPricingUnit(Loc_DB_PU) And Loc_Preis > 0 And Loc_Menge > 0 Then
            If posData.RabattSatz > 0 Then
                Loc_Preis *= (1 - posData.RabattSatz / 100)
            End If
            Loc_PreisR = Math.Round(Loc_Preis, 2)

            ' Line totals per pricing unit. The document total is computed from the discounted
            ' price and from its rounded form; the database total is computed without discount.
            Loc_MengePU = Loc_Menge * Loc_Preis / Loc_PU
            Loc_MengePUR = Loc_Menge * Loc_PreisR / Loc_PU
            Loc_DB_MengePU = Loc_Menge_DB * Loc_Preis_DB / Loc_DB_PU

            ' 0.01 absolute tolerance on the line total absorbs rounding of the document price.
            If Math.Abs(Loc_MengePU - Loc_DB_MengePU) < 0.01 Or Math.Abs(Loc_MengePUR - Loc_DB_MengePU) < 0.01 Then
                ' Difference in quantity magnitude, rounded to a whole number. In the example,
                ' log10(1000) − log10(1) = 3.
                Loc_DiffPUs = Math.Round(Math.Log10(Loc_Menge) - Math.Log10(Loc_Menge_DB))

                ' Same magnitude and the same pricing unit: the totals already agree, so this is
                ' accepted without rescaling or writing anything.
                If Loc_DiffPUs = 0 And Loc_PU = Loc_DB_PU Then 'es sind dieselben preisheiten!
                    'Das kann ja nicht sein da der preis unterschiedlich ist denn sonst hätte es den pos nicht gegeben
                    AdjustQuantityAndPricingUnitDB = True
                    tPerfStop("FastMatch - AdjustQuantityAndPricingUnitDB")
                    Exit Function
                End If

                ' Moves the document price to the database pricing unit and scales price and
                ' quantity by Exp10 of the difference. In the example the pricing unit becomes 1
                ' and the quantity is divided by Exp10(3).
                Loc_Preis = (Loc_Preis / Loc_PU) * Loc_DB_PU * Exp10(Loc_DiffPUs)
                Loc_Menge = Loc_Menge / Exp10(Loc_DiffPUs)
                Loc_PU = Loc_DB_PU

                ' The rounded variant still uses Loc_PreisR, which was computed before the
                ' rescaling.
                Loc_MengePU = Loc_Menge * Loc_Preis / Loc_PU
                Loc_MengePUR = Loc_Menge * Loc_PreisR / Loc_PU

                ' Uses the same 0.01 tolerance as the first test.
                If Math.Abs(Loc_MengePU - Loc_DB_MengePU) < 0.01 Or Math.Abs(Loc_MengePUR - Loc_DB_MengePU) < 0.01 Then

                    AdjustQuantityAndPricingUnitDB = True
                    If (m_FastMatcherOptions And 8) = 8 Then

                        log_debug("AdjustQuantityAndPricingUnitDB", "Adjusting quantity/price/price unit from " & posData.Menge & "/" & posData.Einzelpreis & "/" & posData.Preiseinheit & " to db: " & dbData.Menge & "/" & dbData.Einzelpreis & "/" & dbData.Preiseinheit)

                        ' With bit 8 all three values are replaced by the database ones, both in
                        ' posData and, below, in the row's fields.
                        posData.Menge = dbData.Menge
                        posData.Einzelpreis = dbData.Einzelpreis
                        posData.Preiseinheit = dbData.Preiseinheit

                        Loc_ResultTable = GetOutputRegionTable(Result, gFieldMapping.TableOfPositionData)
                        currentRow = Loc_ResultTable.Rows(posData.RowIndex)
                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosQuantity).ToField
                        ' Quantity and pricing unit are written with CStr, and the price through
                        ' the gSPCore formatter.
                        tRegionSet(currentField, CStr(posData.Menge))
                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosSinglePrice).ToField
                        tRegionSet(currentField, gSPCore.GetJalnevoFormatFromVariant(posData.Einzelpreis, CType(currentField, Region).Name))
                        currentField = GetOutputRegion(currentRow, gFieldMapping.PosPricingUnit).ToField
                        tRegionSet(currentField, CStr(posData.Preiseinheit))
                    End If

                End If
            End If
        End If
        tPerfStop("FastMatch - AdjustQuantityAndPricingUnitDB")

    End Function
    ''' <summary>
    ''' Forwards to gRegionMessages.Region_State_Set unchanged; the duplicate-position branch of
    ''' InternalFastMatch calls it without the gRegionMessages prefix.
    ''' </summary>
    Private Sub Region_State_Set(ByVal Region As Zendelor.AddIn.DRID.Region, ByVal EState As Zendelor.AddIn.DRID.EState, Optional ByVal EError As Zendelor.AddIn.DRID.EError = 0, Optional ByVal Message As CLanguageTransformer = Nothing)
        '+++VERSION+++
        '++ 2.1.8
        '+++ENDE+++
        gRegionMessages.Region_State_Set(Region, EState, EError, Message)
    End Sub

End Class
End Namespace
