' Applies two field constraints to a recognized document's regions, changing region states and
' messages through gRegionMessages; every exit of both functions returns Nothing. The
' document-type check first decides whether an order reference exists, from the header order
' number or the position order numbers. It then switches the document type between its with-order
' and without-order variants and judges an empty position table. Next it tests whether the type
' needs an order number, and finally looks the number up in the position database, optionally
' matching the creditor. Later steps read the document type after the switch, so the switch must
' run first.
Imports Zendelor.AddIn.DRID

Namespace SPAP
Partial Friend Class ConstraintHandler

#Region "Belegart und Bestellung"
    ''' <summary>
    ''' Überprüfung der Belegart und Auswirkung der Bestellnummer auf Belegart und umgekehrt
    ''' </summary>
    ''' <remarks>Darf nur laufen wenn Bestellnummer aktiviert ist</remarks>
    Friend Function FieldConstrain_CheckDocTypAndOrderreference(ByVal Result As RID, ByVal Regions As RegionsDictionary) _
    As Zendelor.AddIn.EGeneratingConstraintReturnValue

        ' Runs only when the document type field and at least one of the header or position
        ' order-number fields are enabled; otherwise it returns Nothing without touching any
        ' region.
        If Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.DocumentType.isEnabled Or _
            (Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled And _
             Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.PosOrderNumber.isEnabled) Then Return Nothing

        log_debug("FieldConstrain_CheckDocTypAndOrderreference", "Start")
        Dim regOrigionalDocType As Field = Nothing
        Dim regOrderNumber As Field = Nothing
        Dim regCreditorIdIR As Field = Nothing

        Dim OrigionalDocType As String = ""
        Dim OrderNumber As String = ""
        Dim CreditorIdIR As String = ""
        Dim errMsg As String = ""

        Region_GetRegionAndValue("FieldConstrain_CheckDocTypAndOrderreference", Regions, gFieldMapping.DocumentType, regOrigionalDocType, OrigionalDocType, errMsg)
        ' OrderNumber is read once here, and every later blank or non-blank test uses this copy,
        ' not the field's current text.
        Region_GetRegionAndValue("FieldConstrain_CheckDocTypAndOrderreference", Regions, gFieldMapping.OrderNumber, regOrderNumber, OrderNumber, errMsg)
        Dim arrPosOrderNumberRegions() As Field = Nothing
        ' Stays Nothing when position order numbers are disabled, which decides several branches
        ' below.
        If AccPayGlobals.Globals.SPAP.Config.EnabledFields.PosOrderNumber.isEnabled Then arrPosOrderNumberRegions = Regions_GetArrayRegion(Regions, gFieldMapping.PosOrderNumber)

        Dim HasOrderPositions As Boolean = False
        ' An order reference exists when the trimmed header order number is non-blank, or else
        ' when any position order-number region has non-empty text; for example, a blank header
        ' with positions "" and "4711" gives True.
        If Trim(OrderNumber) <> "" Then
            HasOrderPositions = True
        ElseIf Not IsNothing(arrPosOrderNumberRegions) Then 'Es kann maximal ein arrPosOrderNumberRegions verfügbar seind
            For Each RegPosOrderNumber As Field In arrPosOrderNumberRegions
                If RegPosOrderNumber.Value.Text <> "" Then
                    HasOrderPositions = True
                    Exit For
                End If
            Next
        ElseIf IsNothing(arrPosOrderNumberRegions) AndAlso Not AccPayGlobals.Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled Then
            ' Reached only when the header order number is blank, position order numbers are
            ' disabled and the position table is disabled.
            Utils.Table.SetTabelApprove(Result, gFieldMapping.TableOfPositionData)
        End If

        Dim errTxt As CLanguageTransformer
        If HasOrderPositions Then
            ' With an order reference, gl_Invoice_RMB and gl_Invoice_GMB are kept, gl_Invoice_ROB
            ' and gl_Invoice_GOB are switched to them, and any other type is flagged.
            If (OrigionalDocType = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_RMB) Or (OrigionalDocType = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_GMB) Then
            ElseIf OrigionalDocType = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_ROB Then
                regOrigionalDocType.Value.Text = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_RMB
            ElseIf OrigionalDocType = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_GOB Then
                regOrigionalDocType.Value.Text = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_GMB
            Else
                ' Only a field whose state ranks above Confirmed is downgraded to Unconfirmed with
                ' error pattern 5; a field at a lower state keeps it.
                If regOrigionalDocType.State > EState.Confirmed Then
                    errTxt = gBooster.GetErrorPattern(5, "Kein Bestellbezug bei dieser Belegart erlaubt", "")
                    gRegionMessages.Region_State_Set(regOrigionalDocType, EState.Unconfirmed, EError.WrongValue, errTxt)
                End If
            End If
        Else
            ' Without an order reference the reverse mapping applies: RMB becomes ROB and GMB
            ' becomes GOB, and other types are left alone.
            If OrigionalDocType = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_RMB Then
                regOrigionalDocType.Value.Text = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_ROB
            ElseIf OrigionalDocType = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_GMB Then
                regOrigionalDocType.Value.Text = AccPayGlobals.Globals.SPAP.Config.gl_Invoice_GOB
            End If
        End If

        ' Re-read so the checks below see the switched type; for example, ROB with an order number
        ' is compared as RMB from here on.
        OrigionalDocType = regOrigionalDocType.Value.Text

        'ENDE Logik "PositionData leer wegen Bestellbezug"

        'Logik "PositionData nicht leer wegen Bestellbezug"
        If AccPayGlobals.Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled And AccPayGlobals.Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled Then

            ' Only a table that exists and has zero rows is judged; a table with rows or no table
            ' skips this block.
            Dim tblPositionData As Table = Result_GetRegion_ITable(Result, gFieldMapping.TableOfPositionData)

            If Not IsNothing(tblPositionData) AndAlso _
                tblPositionData.Rows.Count = 0 Then

                ' Patterns 6 and 7 need table search mode TS_On and the matching allow-empty flag
                ' off; the table is then left Confirmed with MissingValue and a warning is logged.
                If HasOrderPositions = True And Not AccPayGlobals.Globals.SPAP.Config.gl_AllowEmptyTableIfOrderRef _
                   And AccPayGlobals.Globals.SPAP.Config.TableSearchMode. _
                    GetMode() = SPAPTableSarchMode.Mode.TS_On Then

                    errTxt = gBooster.GetErrorPattern(6, "Bei Bestellbezug ist mindestens eine Position nötig", "")
                    LogMessage("FieldConstrain_CheckDocTypAndOrderreference", errTxt.Text, False, Zendelor.AddIn.DCore.ELogMsgCategory.Warning)
                    gRegionMessages.Region_State_Set(tblPositionData, EState.Confirmed, EError.MissingValue, errTxt)

                ElseIf HasOrderPositions = False And Not AccPayGlobals.Globals.SPAP.Config.gl_AllowEmptyTableWithoutOrderRef _
                    And AccPayGlobals.Globals.SPAP.Config.TableSearchMode. _
                    GetMode() = SPAPTableSarchMode.Mode.TS_On Then

                    errTxt = gBooster.GetErrorPattern(7, "Es ist mindestens eine Position nötig", "")
                    LogMessage("FieldConstrain_CheckDocTypAndOrderreference", errTxt.Text, False, Zendelor.AddIn.DCore.ELogMsgCategory.Warning)
                    gRegionMessages.Region_State_Set(tblPositionData, EState.Confirmed, EError.MissingValue, errTxt)
                Else
                    ' Otherwise the empty table is accepted as Filled, though with table search
                    ' not TS_On it is set back to NotFilled further down.
                    gRegionMessages.Region_State_Set(tblPositionData, EState.Filled, EError.NoError, Nothing)  '2014-10-29
                    'Tabellensuche Aus und kC TableSearch
                    If AccPayGlobals.Globals.SPAP.Config.TableSearchMode. _
                            GetMode() <> SPAPTableSarchMode.Mode.TS_On _
                        And AccPayGlobals.Globals.SPAP.Config.gl_IfNoTableSearch_OrderNumberMustBeEmpty _
                        And Len(Trim(OrderNumber)) > 0 Then
                        ' With table search off, gl_IfNoTableSearch_OrderNumberMustBeEmpty set and
                        ' a non-blank header order number, the order number gets pattern 8.
                        errTxt = gBooster.GetErrorPattern(8, "Bestellnummer muss leer sein, wenn keine Tabellensuche", "")
                        gRegionMessages.Region_State_Set(regOrderNumber, EState.Unconfirmed, EError.WrongValue, errTxt)
                    End If

                    If AccPayGlobals.Globals.SPAP.Config.TableSearchMode. _
                            GetMode() <> SPAPTableSarchMode.Mode.TS_On Then
                        tblPositionData.State = EState.NotFilled
                    End If

                End If

            End If
        End If

        'ENDE Logik "PositionData nicht leer wegen Bestellbezug"

        ' Bestellbezug angegeben
        If OrigionalDocType <> AccPayGlobals.Globals.SPAP.Config.gl_Invoice_RMB And _
             OrigionalDocType <> AccPayGlobals.Globals.SPAP.Config.gl_Invoice_GMB And _
             Trim(OrderNumber) = "" Then

            ' The document type needs no order and none is given, so the header order number is
            ' accepted and checking ends.
            If AccPayGlobals.Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled Then
                gRegionMessages.Region_State_Set(regOrderNumber, EState.Filled, EError.NoError, Nothing)
            End If
            Return Nothing


        ElseIf Trim(OrderNumber) = "" Then 'Belegart erfordert Bestellbezug, aber Bestellnummer nicht ausgefüllt

            ' Here the type is RMB or GMB with a blank header order number. Position order numbers
            ' alone satisfy it; otherwise pattern 9 goes to the header field or, when that field
            ' is disabled, to every position order-number region.
            If Not HasOrderPositions Then
                errTxt = gBooster.GetErrorPattern(9, "Bestellbezug fehlt", "")

                If AccPayGlobals.Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled Then
                    gRegionMessages.Region_State_Set(regOrderNumber, EState.Unconfirmed, EError.WrongValue, errTxt)
                Else

                    gRegionMessages.Regions_State_Set(arrPosOrderNumberRegions, EState.Unconfirmed, EError.WrongValue, errTxt)

                End If
            ElseIf AccPayGlobals.Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled Then
                gRegionMessages.Region_State_Set(regOrderNumber, EState.Filled, EError.NoError, Nothing)
            End If
            Return Nothing

        End If

        ' From here the header order number is non-blank. With table search off and
        ' gl_IfNoTableSearch_OrderNumberMustBeEmpty set, the database lookup is skipped.
        If Not AccPayGlobals.Globals.SPAP.Config.TableSearchMode. _
            GetMode() = SPAPTableSarchMode.Mode.TS_On And _
            AccPayGlobals.Globals.SPAP.Config.gl_IfNoTableSearch_OrderNumberMustBeEmpty Then
            Return Nothing
        End If

        ' The database lookup runs only for gl_OrderNumberSearchMode 1 or 2, and only while
        ' gl_Databaseless is off.
        If (AccPayGlobals.Globals.SPAP.Config.gl_OrderNumberSearchMode = 1 _
           OrElse AccPayGlobals.Globals.SPAP.Config.gl_OrderNumberSearchMode = 2) _
           AndAlso Not AccPayGlobals.Globals.SPAP.Config.gl_Databaseless Then ' 0: kein Zusammenspiel mit DB; 1: DB voll filter aktiv; 2: DB kaufmaß

            Dim arrRows() As Integer
            ' Holds the matching row indices of the position data table, compared without leading
            ' zeros; an empty array (UBound -1) means the order number is unknown.
            arrRows = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnOrderNumber, OrderNumber)

            'Bestellnummer prüfen
            If UBound(arrRows) < 0 Then 'no Ordernumbers found
                ' An unknown order number gets pattern 10 with state Confirmed and MissingValue
                ' rather than Unconfirmed.
                errTxt = gBooster.GetErrorPattern(10, "Bestellnummer unbekannt", "")
                gRegionMessages.Region_State_Set(regOrderNumber, EState.Confirmed, EError.MissingValue, errTxt)
            Else
                'Liste der Bestellnummern ist nicht leer
                If AccPayGlobals.Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled AndAlso AccPayGlobals.Globals.SPAP.Config.gl_CheckCreditorOdernumber Then

                    Region_GetRegionAndValue("FieldConstrain_CheckDocTypAndOrderreference", Regions, gFieldMapping.CreditorId, regCreditorIdIR, CreditorIdIR, errMsg)

                    ' Leading zeros are stripped only from a non-empty creditor, matching the
                    ' stripped database values below.
                    If Len(CreditorIdIR) > 0 Then 'ohne Führende Nullen
                        CreditorIdIR = String_DeleteLeadingZeros(CreditorIdIR)
                    End If
                    Dim LiferantKorrekt As Boolean = False

                    ' Liste der im Kreditorenstamm eingetragenen Debitorennummern für alle gefundenen Bestellnummer mit 'Liefent_ausgewählt' vergleichen
                    For Each row As Integer In arrRows
                        ' Each found row's creditor loses its leading zeros before the comparison;
                        ' for example, document creditor "00123" becomes "123" and matches a row
                        ' holding "0123". The first match ends the search.
                        If String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, row)) = CreditorIdIR Then
                            LiferantKorrekt = True
                            Exit For
                        End If
                    Next

                    If LiferantKorrekt Then
                        gRegionMessages.Region_State_Set(regOrderNumber, EState.Filled, EError.NoError, Nothing)
                    Else
                        ' On a mismatch the creditor of the first found row, without leading
                        ' zeros, is passed as the argument of pattern 11.
                        errTxt = gBooster.GetErrorPattern(11, "Bestell-Lieferant weicht ab. Nr: |1~S",
                                                          String_DeleteLeadingZeros(gCatDB.Select(gDatabaseMapping.PositionData.Name, gDatabaseMapping.PositionData.ColumnCreditorId, arrRows(0))))
                        gRegionMessages.Region_State_Set(regOrderNumber, EState.Unconfirmed, EError.MissingValue, errTxt)
                    End If
                Else
                    'Bestellnummer ist korrekt aber es wird nicht auf Liferanten geprüft
                    gRegionMessages.Region_State_Set(regOrderNumber, EState.Filled, EError.NoError, Nothing)
                End If
            End If

        ElseIf AccPayGlobals.Globals.SPAP.Config.gl_OrderNumberSearchMode = 0 Then
            ' Mode 0 accepts the order number without any database lookup.
            gRegionMessages.Region_State_Set(regOrderNumber, EState.Filled, EError.NoError, Nothing)
        Else
            ' Any other case, such as mode 1 or 2 with gl_Databaseless on, is accepted the same
            ' way.
            gRegionMessages.Region_State_Set(regOrderNumber, EState.Filled, EError.NoError, Nothing)
        End If

        Return Nothing

    End Function
#End Region

    ''' <summary>
    ''' Checks the service date only when that field is enabled, and returns Nothing in every case.
    ''' </summary>
    Friend Function FieldConstrain_CheckServiceDate(ByVal Result As RID, ByVal Regions As RegionsDictionary) _
    As Zendelor.AddIn.EGeneratingConstraintReturnValue

        If AccPayGlobals.Globals.SPAP.Config.EnabledFields.ServiceDate.isEnabled Then
            Dim regServiceDate As Field = Result.Regions(gFieldMapping.ServiceDate).ToField()
            ' Empty text is marked Confirmed with EmptyValue and an empty message, "1" or "0" is
            ' marked Filled with no error, and any other text keeps its current state.
            If regServiceDate.Value.Text = "" Then
                gRegionMessages.Region_State_Set(regServiceDate, EState.Confirmed, EError.EmptyValue, New CLanguageTransformer(""))
            ElseIf regServiceDate.Value.Text = "1" Or regServiceDate.Value.Text = "0" Then
                gRegionMessages.Region_State_Set(regServiceDate, EState.Filled, EError.NoError, Nothing)
            End If
        End If
        Return Nothing

    End Function

End Class
End Namespace
