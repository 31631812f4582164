' Resolves the creditor number read from a recognition result to a row in a creditor table.
' LookupCreditorRowId returns the row index, and LookupCreditorTableSearchValue returns that row's
' table-search column. Both skip the lookup when running without a database or when the creditor
' field is disabled. Otherwise they trim the number and match it, with or without leading zeros
' depending on configuration. With company-code filtering on, a match is accepted only if all
' matched rows share one company code that fits the result's; otherwise they fall back to the
' first row whose company code equals the result's.
Namespace SPAP.Utils

Friend Class Creditor
    ''' <summary>
    ''' Builds a message object that is then thrown away, so callers get only the row index and no
    ''' error text.
    ''' </summary>
    Public Shared Function LookupCreditorRowId(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal XBooster As CBoost) As Integer
        Dim msg As New CLanguageTransformer
        Return LookupCreditorRowId(Result, XBooster, msg)
    End Function

    ''' <summary>
    ''' Returns a creditor-data row index, or -1. Some failure paths set msg to an error pattern;
    ''' the company-code filter path that finds no row returns -1 and leaves msg as it was.
    ''' </summary>
    Public Shared Function LookupCreditorRowId(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal XBooster As CBoost, ByRef msg As CLanguageTransformer) As Integer
        If (Globals.SPAP.Config.gl_Databaseless Or Not Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled) Then
            Return -1
        End If

        ' Starting from an empty array makes UBound return -1 when the id is blank and no match is
        ' run, so the check below handles both cases the same way.
        Dim Rows() As Integer = {}
        Dim CreditorId As String = Global.BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)
        Dim CompanyCode As String = Global.BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CompanyCode)

        CreditorId = Trim(CreditorId)
        If CreditorId.Length > 0 Then
            If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                Rows = XBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorId)
            Else
                Rows = XBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorId)
            End If
        Else
            'Do Nothing
        End If

        ' An empty id gives error pattern 1, asking for a supplier to be chosen. A non-empty id
        ' with no matching rows gives pattern 2, with the id passed as its parameter.
        If Len(CreditorId) = 0 Or UBound(Rows) < 0 Then
            If CreditorId = "" Then
                msg = XBooster.GetErrorPattern(1, "Bitte Lieferant auswählen")
            Else
                msg = XBooster.GetErrorPattern(2, "Kein Lieferant mit der Nummer |1~S| gefunden", CreditorId)
            End If
            log_debug("LookupCreditorRowId", msg.Text)
            Return -1
        Else
            'Do nothing
        End If
        log_debug("LookupCreditorRowId", "Set creditor data on the base of the id")

        Dim AreAllRowsCorrect As Boolean
        ' The first row passes if its company code is blank, equals the result's, or the result
        ' has none; every further row must then carry the same code as the first. Example: row
        ' codes "", "1000" fail on the second row, and "1000" against a result of "2000" fails at
        ' once.
        If (Globals.SPAP.Config.gl_FilterOnCompanyCode) Then
            Dim OSelection As String
            OSelection = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, Rows(0))

            AreAllRowsCorrect = OSelection = "" OrElse OSelection = CompanyCode OrElse CompanyCode = ""
            If (AreAllRowsCorrect) Then
                For i As Integer = 1 To Rows.Length - 1
                    If (OSelection <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, Rows(i))) Then
                        AreAllRowsCorrect = False
                    End If
                Next
            End If
        Else
            AreAllRowsCorrect = True
        End If

        ' When the set is accepted, the first matched row wins even if several rows matched.
        If (AreAllRowsCorrect) Then
            Return Rows(0)
        End If

        If (Globals.SPAP.Config.gl_FilterOnCompanyCode) Then
            Dim position As Integer = -1
            ' Len returns an Integer that is used as a Boolean here, so any non-zero length counts
            ' as true. The loop keeps the first row whose company code equals the result's.
            If Len(CompanyCode) Then
                For Each index As Integer In Rows
                    Dim OSelection As String
                    OSelection = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, index)
                    If OSelection = CompanyCode Then
                        position = index
                        Exit For
                    End If
                Next
            End If
            ' This bitwise And mixes an Integer and a Boolean. True converts to -1, so a length of
            ' 4 And -1 gives 4, which is true. A false comparison gives 0.
            If Len(CompanyCode) And position >= 0 Then
                Return position
            End If
            Return -1
        Else
            If CreditorId = "" Then
                msg = XBooster.GetErrorPattern(1, "Bitte Lieferant auswählen")
            Else
                If Rows.Length > 0 Then
                    If (Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled) Then
                        msg = XBooster.GetErrorPattern(3, "Unbekannter Buchungskreis")
                    Else
                        Return Rows(0)
                    End If
                Else
                    msg = XBooster.GetErrorPattern(2, "Kein Lieferant mit der Nummer |1~S| gefunden", CreditorId)
                End If
            End If
            log_debug("LookupCreditorRowId", msg.Text)
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Follows the same matching steps against the table-search table. It returns the table-search
    ''' column of the chosen row, or an empty string when the lookup is skipped or no row fits, and
    ''' it produces no error message.
    ''' </summary>
    Public Shared Function LookupCreditorTableSearchValue(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal XBooster As CBoost) As String
        If (Globals.SPAP.Config.gl_Databaseless Or Not Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled) Then
            Return String.Empty
        End If

        Dim Rows() As Integer = {}
        Dim CreditorId As String = Global.BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)
        Dim CompanyCode As String = Global.BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CompanyCode)

        CreditorId = Trim(CreditorId)
        If CreditorId.Length > 0 Then
            If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                Rows = XBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnId, CreditorId)
            Else
                Rows = XBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnId, CreditorId)
            End If
        Else
            ' Do Nothing
        End If

        ' Covers both a blank id and an id with no matching rows.
        If UBound(Rows) < 0 Then
            Return String.Empty
        End If

        Dim AreAllRowsCorrect As Boolean
        If (Globals.SPAP.Config.gl_FilterOnCompanyCode) Then
            Dim OSelection As String
            OSelection = gCatDB.Select(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnCompanyCode, Rows(0))

            ' This is the same company-code check as in LookupCreditorRowId: blank first code,
            ' equal codes or no result code accepts the first row, and any later row with a
            ' different code rejects the set.
            AreAllRowsCorrect = OSelection = "" OrElse OSelection = CompanyCode OrElse CompanyCode = ""
            If (AreAllRowsCorrect) Then
                For i As Integer = 1 To Rows.Length - 1
                    If (OSelection <> gCatDB.Select(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnCompanyCode, Rows(i))) Then
                        AreAllRowsCorrect = False
                    End If
                Next
            End If
        Else
            AreAllRowsCorrect = True
        End If

        If (AreAllRowsCorrect) Then
            Dim OTableSearch As String
            OTableSearch = gCatDB.Select(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnTableSearch, Rows(0))

            Return OTableSearch
        End If

        ' This is reached only with company-code filtering on, because with it off every matched
        ' set is accepted above.
        Dim position As Integer = -1
        If Len(CompanyCode) Then
            For Each index As Integer In Rows
                Dim OSelection As String
                OSelection = gCatDB.Select(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnCompanyCode, index)
                If OSelection = CompanyCode Then
                    position = index
                    Exit For
                End If
            Next
        End If
        If Len(CompanyCode) And position >= 0 Then
            Dim OSelection As String
            ' position holds a row index rather than an index into Rows, so it is passed straight
            ' to the select.
            OSelection = gCatDB.Select(gDatabaseMapping.CreditorTableSearch.Name, gDatabaseMapping.CreditorTableSearch.ColumnTableSearch, position)
            Return OSelection
        End If

        Return String.Empty
    End Function
End Class

End Namespace
