' Holds the module-wide regular-expression patterns for dates, amounts, quantities and percentage
' rates, plus small helpers for looking up regions, measuring overlap between boxes and lines,
' parsing numbers and checking configuration. InitContextGlobals must run before the non-constant
' patterns or FormatDateFieldEx are used: it reads the reject character from the configuration,
' builds the patterns from it and creates the month mapping that FormatDateFieldEx reads.
' CheckIfSegmentIsUsed builds on tGetRectPercentageCoverage, and TableRegionIsDesigned builds on
' RegionIsDesigned. Most methods catch any exception and rethrow it as an ApplicationException, so
' nested calls stack several wrapping layers.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.LibDGraph2


Namespace SPAP
Friend Module modBase

    Public Const NotUsable As Double = -7.2E-72
    
    ''' <summary>
    ''' Holds the arithmetic operator characters and parentheses, one character per entry.
    ''' </summary>
    Public Const trenner As String = "*+-/()"
    ''' <summary>
    ''' Holds the logical operator characters and parentheses, in the same one-character-per-entry
    ''' form as trenner.
    ''' </summary>
    Public Const ltrenner As String = "!&|()"

    ''' <summary>
    ''' Matches a numeric date that starts with a four-digit year beginning with 20. Inside each
    ''' bracket, ",-/" is a character range from comma to slash, so comma, hyphen, dot and slash are
    ''' all accepted as separators.
    ''' </summary>
    Public Const csDatRE1 As String = "(20[0-9]{2}[ .,-/][0-9]{1,2}[ .,-/][0-9]{2})"
    ''' <summary>
    ''' Matches a numeric date with day or month first and a year of two digits or four digits
    ''' beginning with 20, for example "12.05.23" or "1/5/2023".
    ''' </summary>
    Public Const csDatRE2 As String = "([0-9]{1,2}[ .,-/][0-9]{1,2}[ .,-/](20)?[0-9]{2})"
    Public Const csDatRE3a As String = "([0-9]{2})[ .,-/]*("
    Public Const csDatRE3b As String = ")[ .,-/]*(20)?([0-9]{2})"
    ''' <summary>
    ''' Lists the month names with their short forms and optional trailing dot. Concatenating
    ''' csDatRE3a, this list and csDatRE3b gives exactly the text that InitContextGlobals assigns to
    ''' csDatRE3de, so edits must be made in both places.
    ''' </summary>
    Public Const csDatRE3mde As String = "jan(\.|uar)?|feb(\.|ruar)?|mär(\.|z)?|apr(\.|il)?|mai|jun(\.|i)?|jul(\.|i)?|aug(\.|ust)?|sep(\.|t\.|tember)?|okt(\.|tober)?|nov(\.|ember)?|dez(\.|ember)?"
    Public csDatRE3de As String
    Public csDatRE As String
    ''' <summary>
    ''' Maps month text to a month number for FormatDateFieldEx. InitContextGlobals replaces it with
    ''' a new, empty dictionary.
    ''' </summary>
    Public gMonthMapping As CDictionary(Of String, Integer)
    ''' <summary>
    ''' The reject character read from configuration. GetRejectChar escapes it before it is placed
    ''' into the digit classes of the patterns.
    ''' </summary>
    Public gRejectChar As String

    Public csAmountRE As String
    Public csAmountRE3 As String
    Public csAmountRE_All As String

    Public csQuantityRE As String
    Public Const csQuantityRE1 As String = "[-\+]?[0-9]{1,3}([,\.]?[0-9]{3})*([,\.][0-9]{1,5})?"

    Public csPercentRateRE As String
    Public Const csPercentRateRE1 As String = "[-\+]?1?[0-9]{1,2}([,\.][0-9]{1,2})?"

    Public Const csFilterChars As String = "&., /'°|-+;:*#()[]""" 'Filterzeichen nach SplitUp!
    ''' <summary>
    ''' VB strings have no escape sequences, so the "\\" here holds two backslash characters.
    ''' </summary>
    Public Const csSeparatorDateMerge As String = ".,;:+-*/\\="

    ''' <summary>
    ''' Declares the ANSI entry point, so the string is marshalled to ANSI before it reaches
    ''' kernel32.
    ''' </summary>
    Friend Declare Sub OutputDebugString Lib "kernel32" Alias "OutputDebugStringA" (ByVal lpOutputString As String)


    Public Function GetRejectChar() As String
        ' The character is escaped only when it appears in this list of regex metacharacters, for
        ' example "*" becomes "\*" while "#" is returned unchanged. When the value is empty or
        ' Nothing it is returned as it is, and each "[0-9" & ... & "]" then becomes a plain
        ' "[0-9]".
        If Not String.IsNullOrEmpty(gRejectChar) AndAlso "?.-+*|{}[]()^".IndexOf(gRejectChar) >= 0 Then
            Return "\" & gRejectChar
        Else
            Return gRejectChar
        End If
    End Function

    Public Sub InitContextGlobals()
        Try
            ' This is read first because every pattern built below calls GetRejectChar.
            gRejectChar = AccPayGlobals.CoreApplication.Config.CID.BaseConfiguration.GlobalParameter.RejectChar

            csDatRE3de = "([0-9]{2})[ .,-/]*(" & "jan(\.|uar)?|feb(\.|ruar)?|mär(\.|z)?|apr(\.|il)?|mai|jun(\.|i)?|jul(\.|i)?|aug(\.|ust)?|sep(\.|t\.|tember)?|okt(\.|tober)?|nov(\.|ember)?|dez(\.|ember)?" & ")[ .,-/]*(20)?([0-9]{2})"
            ' The first two alternatives repeat csDatRE1 and csDatRE2 character for character. The
            ' third alternative allows a month name, for example "12 mai 2023" captures 12, mai,
            ' 20 and 23.
            csDatRE = "((20[0-9]{2}[ .,-/][0-9]{1,2}[ .,-/][0-9]{2})|([0-9]{1,2}[ .,-/][0-9]{1,2}[ .,-/](20)?[0-9]{2})|" & csDatRE3de & ")"

            ' While the dictionary is empty, FormatDateFieldEx skips month-name handling and
            ' formats the input directly.
            gMonthMapping = New CDictionary(Of String, Integer)()

            ' There are two alternatives: an optional leading sign or an optional trailing sign,
            ' around 1–3 digits, then groups of three digits with an optional separator, then
            ' exactly two decimals. "-1.234,56" matches the first alternative and "12,50-" matches
            ' the second. The reject character counts wherever a digit does.
            csAmountRE = "([-\+]?[0-9" & GetRejectChar() & "]{1,3}([,\.]?[0-9" & GetRejectChar() & "]{3})*[,\.][0-9" & GetRejectChar() & "]{2})|([0-9" & GetRejectChar() & "]{1,3}([,\.]?[0-9" & GetRejectChar() & "]{3})*[,\.][0-9" & GetRejectChar() & "]{2}[-\+]?)"
            ' This is the same shape as csAmountRE but with 3–5 decimals. Here the trailing sign
            ' sits outside the second group, for example "1,234" or "12.34567+".
            csAmountRE3 = "([-\+]?[0-9" & GetRejectChar() & "]{1,3}([,\.]?[0-9" & GetRejectChar() & "]{3})*[,\.][0-9" & GetRejectChar() & "]{3,5})|([0-9" & GetRejectChar() & "]{1,3}([,\.]?[0-9" & GetRejectChar() & "]{3})*[,\.][0-9" & GetRejectChar() & "]{3,5})[-\+]?"
            ' Either amount form matches. The alternation tries the two-decimal pattern first.
            csAmountRE_All = "(" & csAmountRE & "|" & csAmountRE3 & ")"

            ' Unlike csQuantityRE1, the reject character is accepted in the integer digits but not
            ' in the optional 1–5 decimals.
            csQuantityRE = "[-\+]?[0-9" & GetRejectChar() & "]{1,3}([,\.]?[0-9" & GetRejectChar() & "]{3})*([,\.][0-9]{1,5})?"
            ' Allows an optional sign, an optional leading 1, then one or two digits and up to two
            ' decimals, so values run up to 199.99, for example "19,5" or "100".
            csPercentRateRE = "[-\+]?1?[0-9" & GetRejectChar() & "]{1,2}([,\.][0-9" & GetRejectChar() & "]{1,2})?"
        Catch ex As Exception
            ' Every catch in this module rethrows as an ApplicationException with the same
            ' message, wrapping the caught exception. When that exception already has an inner
            ' one, its stack trace is appended to the message, so each nested call adds a layer.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Function FormatDateFieldEx(ByVal sDate As String) As String
        Dim sGermanDate As String, sFormatedGermanDate As String

        Try
            FormatDateFieldEx = ""
            ' With no month names configured, the text goes straight to the platform date
            ' formatter.
            If gMonthMapping.Count = 0 Then
                FormatDateFieldEx = AccPayGlobals.CoreApplication.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.ERegionDate, sDate, 0, Nothing)

                Exit Function
            End If

            sGermanDate = sDate
            ' Keys are tested against the original sDate, but replacements accumulate in
            ' sGermanDate. A key whose formatted result fails the check still leaves its
            ' replacement in place for the next key.
            For Each monthAsText As String In gMonthMapping.Keys
                If InStr(sDate, monthAsText) > 0 Then
                    ' The month text becomes ".N." and doubled dots are then collapsed. For
                    ' example, with "mai" mapped to 5, "12.mai.2023" becomes "12..5..2023" and
                    ' then "12.5.2023".
                    sGermanDate = Replace(sGermanDate, monthAsText, "." & gMonthMapping(monthAsText) & ".")
                    sGermanDate = Replace(sGermanDate, ". .", ".")
                    sGermanDate = Replace(sGermanDate, "..", ".")
                    sFormatedGermanDate = AccPayGlobals.CoreApplication.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.ERegionDate, sGermanDate, 0, Nothing)
                    ' A negative result from CheckRegionBuiltins is taken as acceptance: the
                    ' formatted value is kept and the search stops.
                    If AccPayGlobals.CoreApplication.Utilities.CheckRegionBuiltins(Zendelor.AddIn.DCID.ERegionType.ERegionDate, sFormatedGermanDate) < 0 Then
                        sGermanDate = sFormatedGermanDate
                        Exit For
                    End If
                End If
            Next

            ' The text is formatted once more in every case. An accepted value is therefore
            ' formatted a second time.
            FormatDateFieldEx = AccPayGlobals.CoreApplication.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.ERegionDate, sGermanDate, 0, Nothing)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the fraction (0 to 1, not a percentage) of the second rectangle's area that the
    ''' first rectangle covers. Coordinates are left, top, right, bottom, with bottom greater than
    ''' top.
    ''' </summary>
    Public Function tGetRectPercentageCoverage(ByVal l1 As Integer, ByVal t1 As Integer, ByVal r1 As Integer, ByVal b1 As Integer, _
                                               ByVal l2 As Integer, ByVal t2 As Integer, ByVal r2 As Integer, ByVal b2 As Integer) As Double
        Try
            tGetRectPercentageCoverage = 0
            ' The four strict tests require a real overlap, so rectangles that only touch at an
            ' edge give 0.
            If l1 < r2 Then
                If t1 < b2 Then
                    If r1 > l2 Then
                        If b1 > t2 Then
                            Dim lx As Integer, ly As Integer, rx As Integer, ry As Integer
                            lx = Math.Max(l1, l2)
                            ly = Math.Max(t1, t2)
                            rx = Math.Min(r1, r2)
                            ry = Math.Min(b1, b2)

                            Dim iArea As Double, iTotalArea As Double
                            iArea = (rx - lx) * (ry - ly)
                            iTotalArea = (r2 - l2) * (b2 - t2)

                            ' For example, the first rectangle (0,0,10,10) and the second
                            ' (5,5,15,15) overlap in (5,5,10,10): 25 / 100 = 0.25.
                            tGetRectPercentageCoverage = iArea / iTotalArea
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function GetLinePercentageCoverage(ByVal x1 As Integer, ByVal x2 As Integer, ByVal x3 As Integer, ByVal x4 As Integer) As Double
        '' Returns the percentage coverage of line 2 vs line 1
        Try
            GetLinePercentageCoverage = 0
            If x1 < x4 Then
                If x2 > x3 Then
                    Dim lx As Integer, rx As Integer
                    lx = Math.Max(x1, x3)
                    rx = Math.Min(x2, x4)

                    Dim iLength As Double, iTotalLength As Double
                    iLength = rx - lx
                    iTotalLength = x4 - x3

                    ' For example, 0..10 against 5..20 overlaps in 5..10: 5 / 15 ≈ 0.333. Lines
                    ' that only touch give 0.
                    GetLinePercentageCoverage = iLength / iTotalLength
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function CheckIfSegmentIsUsed(ByVal iLeft As Integer, ByVal iTop As Integer, ByVal iRight As Integer, ByVal iBottom As Integer, ByVal SheetIndex As Integer, ByVal SheetSide As Integer, ByVal result As RID, ByVal NameList As String) As Boolean
        Dim sName As String, Field As Field, vArray() As String

        Try
            CheckIfSegmentIsUsed = False
            ' An empty list means no region can claim the segment.
            If Len(NameList) = 0 Then Exit Function
            ' Names are comma-separated and trimmed, and names with no region in the result are
            ' skipped.
            vArray = Split(NameList, ",")

            For Each sName In vArray
                sName = Trim(sName)
                If ((result.Regions.ItemExists(sName))) Then
                    Field = result.Regions.Item(sName).ToField()
                    ' Only fields on the same sheet index and side are compared, because
                    ' coordinates on other pages are unrelated.
                    If Field.SheetIndex = SheetIndex And (Field.SheetSide = SheetSide) Then
                        ' Any overlap at all counts, no matter how small. The first match ends the
                        ' search.
                        If (tGetRectPercentageCoverage(iLeft, iTop, iRight, iBottom, Field.BoundingBox.Left, Field.BoundingBox.Top, Field.BoundingBox.Right, Field.BoundingBox.Bottom) > 0) Then
                            CheckIfSegmentIsUsed = True
                            Exit Function
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function RegionIsDesigned(ByVal result As RID, ByVal Name As String) As Boolean
        Dim Page As Zendelor.AddIn.DCID.Page
        Dim RegionTemplate As RegionTemplateLink

        Try
            RegionIsDesigned = False
            ' The document configuration is looked up by the result's name. An unknown document or
            ' a region missing from its template gives False.
            If AccPayGlobals.CoreApplication.Config.CID.Documents.ItemExists(result.Name) Then
                Dim doc As Zendelor.AddIn.DCID.Document = AccPayGlobals.CoreApplication.Config.CID.Documents.Item(result.Name)
                Dim DocTemplate As DocumentTemplate = doc.Template
                If DocTemplate.Regions.ItemExists(Name) Then
                    RegionTemplate = DocTemplate.Regions.Item(Name)
                Else
                    Exit Function
                End If


                ' A document region must appear in the document's own regions, while a page region
                ' counts as designed if any page defines it.
                If RegionTemplate.IsDocumentRegion Then
                    'Document Region
                    If doc.Regions.ItemExists(Name) Then
                        RegionIsDesigned = True
                    End If
                Else
                    'PageRegion
                    For Each Page In doc.Pages
                        If Page.Regions.ItemExists(Name) Then
                            RegionIsDesigned = True
                            Exit Function
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function TableRegionIsDesigned(ByVal result As RID, ByVal tableName As String, ByVal Name As String) As Boolean
        Try
            TableRegionIsDesigned = False
            ' Both the table and the named column must be designed. Errors from the inner calls
            ' arrive wrapped twice.
            If Not RegionIsDesigned(result, tableName) Then Exit Function
            If Not RegionIsDesigned(result, Name) Then Exit Function

            TableRegionIsDesigned = True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function GetOutputRegion(ByVal region As Row, ByVal fieldName As String) As Zendelor.AddIn.DRID.Region
        Try
            GetOutputRegion = Nothing
            ' Returns Nothing instead of throwing when the row lacks the field.
            If region.Regions.ItemExists(fieldName) Then
                GetOutputRegion = region.Regions.Item(fieldName)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function GetOutputRegion(ByVal region As RID, ByVal fieldName As String) As Field
        Try
            ' Returns a field only for free-field regions. A region of another type under the same
            ' name gives Nothing, just like a missing one.
            If region.Regions.ItemExists(fieldName) AndAlso region.Regions.Item(fieldName).RegionType = Zendelor.AddIn.DRID.ERegionType.ERegionFreeField Then
                GetOutputRegion = region.Regions.Item(fieldName).ToField()
            Else
                GetOutputRegion = Nothing
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function GetOutputRegionTable(ByVal region As RID, ByVal fieldName As String) As Zendelor.AddIn.DRID.Table
        Try
            ' This is the table counterpart of GetOutputRegion: a name that exists but is not a
            ' table gives Nothing.
            If region.Regions.ItemExists(fieldName) AndAlso region.Regions.Item(fieldName).RegionType = Zendelor.AddIn.DRID.ERegionType.ERegionTable Then
                GetOutputRegionTable = region.Regions.Item(fieldName).ToTable()
            Else
                GetOutputRegionTable = Nothing
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Sub CheckIfFieldExists(ByVal result As RID, ByVal fieldName As String)
        Try
            ' An empty name skips the check instead of failing.
            If Len(fieldName) > 0 Then
                If Not result.Regions.ItemExists(fieldName) Then
                    ' The catch below wraps this exception, so callers receive an
                    ' ApplicationException whose inner exception carries the same message.
                    Throw New ApplicationException("Region " & fieldName & " does not exist in result")
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub CheckIfColumnExists(ByVal Table As Zendelor.AddIn.DRID.Table, ByVal fieldName As String)
        Try
            ' Empty names and names starting with "ZZZZZ" are not checked.
            If Len(fieldName) > 0 And Left(fieldName, 5) <> "ZZZZZ" Then
                If Not Table.Columns.ItemExists(fieldName) Then
                    Throw New ApplicationException("Column " & fieldName & " does not exist in table " & Table.Name)
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub CheckIfDatabaseColumnExists(ByVal tableName As String, ByVal columnName As String, ByVal bAllowEmpty As Boolean)
        Try
            With AccPayGlobals.CoreApplication.Config.CID.BaseConfiguration.DBLayout.MasterDataTables
                If Not .ItemExists(tableName) Then
                    ' With bAllowEmpty set, a missing table or column returns quietly instead of
                    ' throwing.
                    If bAllowEmpty Then Exit Sub
                    Throw New ApplicationException("Table " & tableName & " does not exist")
                End If

                If Not .Item(tableName).MasterDataColumns.ItemExists(columnName) Then
                    If bAllowEmpty Then Exit Sub
                    Throw New ApplicationException("Column " & columnName & " does not exist in table" & tableName)
                End If
            End With
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Caches the current culture's decimal separator on first use, so later culture changes are
    ''' not picked up.
    ''' </summary>
    Private DecimalSeparator As String
    Public Function tDblVal(ByVal expr As String) As Double
        Try
            tDblVal = 0
            If IsNothing(DecimalSeparator) Then
                ' Formats 1.1 with the current culture and removes the ones, leaving "." or "," as
                ' the separator.
                DecimalSeparator = Replace(1.1, "1", "")
            End If
            If Not String.IsNullOrEmpty(expr) Then
                ' Both "," and "." are mapped to the culture's separator, so "12,50" and "12.50"
                ' both give 12.5. Parse failures return 0, which cannot be told apart from a real
                ' zero.
                If Not Double.TryParse(Replace(Replace(expr, ",", DecimalSeparator), ".", DecimalSeparator), tDblVal) Then
                    tDblVal = 0
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' The five values are set in order. If one assignment throws, the earlier ones stay set.
    ''' A value set with no state counts as validated, with no error.
    ''' </summary>
    Public Sub tRegionSet(ByVal region As Field, ByVal value As String, Optional ByVal state As EState = EState.riValidated, Optional ByVal errorState As EError = EError.riNoError, Optional ByVal errorDesc As String = "", Optional ByVal conMessage As String = "")
        Try
            region.Value.Text = value
            region.State = state
            region.ErrorState = errorState
            region.ErrorDescription = errorDesc
            region.ConstraintMessage = conMessage
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Function Exp10(ByVal x As Double) As Double
        Try
            ' Computes 10^x as e^(x·ln 10). For example, Exp10(2) gives a value close to 100,
            ' subject to floating-point rounding.
            Exp10 = Math.Exp(x * Math.Log(10))
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function IsAlpha(ByVal s As String) As Boolean
        Dim ch As String, i As Integer

        Try
            If Len(s) = 0 Then
                IsAlpha = False
                Exit Function
            End If

            IsAlpha = True
            For i = 1 To Len(s)
                ch = LCase$(Mid$(s, i, 1))
                ' Accepts only a–z after lower-casing, plus the German umlauts and ß. Digits,
                ' spaces and punctuation make the result False.
                If ((InStr("äöüÄÖÜß", ch) = 0) And (ch < "a" Or ch > "z")) Then
                    IsAlpha = False
                    Exit Function
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function IsDigit(ByVal s As String) As Boolean
        Dim i As Integer

        Try
            If Len(s) = 0 Then
                IsDigit = False
                Exit Function
            End If

            IsDigit = True
            For i = 1 To Len(s)
                ' Only the ASCII digits 0–9 pass. Signs, separators and spaces make the result
                ' False, and an empty string is also False.
                If Mid$(s, i, 1) < "0" Or Mid$(s, i, 1) > "9" Then
                    IsDigit = False
                    Exit Function
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function tStammColumnExists(ByVal tableName As String, ByVal columnName As String) As Boolean
        Try
            tStammColumnExists = False
            With AccPayGlobals.CoreApplication.Config.CID.BaseConfiguration.DBLayout.MasterDataTables
                If Not .ItemExists(tableName) Then Exit Function
                ' This gives the same check as CheckIfDatabaseColumnExists, but reports it as a
                ' Boolean instead of throwing.
                tStammColumnExists = .Item(tableName).MasterDataColumns.ItemExists(columnName)
            End With
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function tResult_GetRegion(ByVal result As RID, ByVal region_name As String) As Zendelor.AddIn.DRID.Region
        Try
            ' Returns Nothing for an unknown name. The Row overload below does the same for table
            ' rows.
            If result.Regions.ItemExists(region_name) Then
                Return (result.Regions.Item(region_name))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function tResult_GetRegion(ByVal result As Row, ByVal region_name As String) As Zendelor.AddIn.DRID.Region
        Try
            If result.Regions.ItemExists(region_name) Then
                Return (result.Regions.Item(region_name))
            Else
                Return Nothing
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Collects, in row order, the field named Name from every row of the table tabname. Rows
    ''' without that column are skipped, so positions in outobjs need not match row positions. There
    ''' is no Try block, so errors reach the caller unwrapped.
    ''' </summary>
    Public Function tResult_GetTableRegion(ByVal result As RID, ByVal tabname As String, ByVal Name As String, ByRef outobjs() As Field) As Boolean
        Dim i As Integer, tab As Zendelor.AddIn.DRID.Table, row As Row, tabRegion As Zendelor.AddIn.DRID.Region
        tResult_GetTableRegion = False
        ' Starting at -1 makes the first match land at index 0 and lets i >= 0 signal that
        ' something was found.
        i = -1
        tabRegion = tResult_GetRegion(result, tabname)
        If Not tabRegion Is Nothing Then tab = tabRegion.ToTable()

        If Not tab Is Nothing Then
            For Each row In tab.Rows
                If row.Regions.ItemExists(Name) Then
                    i = i + 1
                    ' The array grows by one element per match, and earlier entries are kept.
                    ReDim Preserve outobjs(i)
                    outobjs(i) = row.Regions.Item(Name).ToField()
                End If
            Next
        End If

        ' When nothing matches, the result is False and outobjs is left exactly as the caller
        ' passed it.
        If i >= 0 Then
            tResult_GetTableRegion = True
        End If
    End Function

    Public Function ttGetCurrentUser() As String
        Try
            ttGetCurrentUser = Left(System.Environment.UserDomainName & "\" & System.Environment.UserName & " On " & System.Environment.MachineName, 30)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function ttDocModPropertyExists(ByVal DocLevel As Integer, ByVal PropertyName As String) As Boolean
        Dim DocLevelEnum As DNode
        Dim XPath As String, Desc As DNode

        Try
            ttDocModPropertyExists = False
            DocLevelEnum = AccPayGlobals.CoreApplication.Config.DocLevelInfo
            ' LEVEL[n] is a one-based XPath position. The property name is wrapped in double
            ' quotes for the attribute comparison.
            XPath = "LEVEL[" & DocLevel & "]/PROPERTY[@Name=" & Chr(34) & PropertyName & Chr(34) & "]"
            Desc = DocLevelEnum.GetDescendant(XPath)
            If Not Desc Is Nothing Then
                ttDocModPropertyExists = True
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function ConvertToStringArray(ByVal arr As Object) As String()
        Dim tmp() As String, i As Integer, tmpArr() As Object
        Try
            If arr Is Nothing Then
                ConvertToStringArray = Nothing
                Exit Function
            End If
            ' The argument must be an array whose elements are reference types. A value-type array
            ' such as Integer() fails this cast and surfaces as an ApplicationException.
            tmpArr = CType(arr, Object())
            ReDim tmp(UBound(tmpArr))
            For i = 0 To UBound(tmpArr)
                tmp(i) = CStr(tmpArr(i))
            Next
            ConvertToStringArray = tmp
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function ConvertToIntArray(ByVal arr As Object) As Integer()
        Dim tmp() As Integer, i As Integer, tmpArr() As Object
        Try
            If arr Is Nothing Then
                ConvertToIntArray = Nothing
                Exit Function
            End If
            ' An Integer() argument is returned as the same array instance, not converted.
            If TypeOf (arr) Is Integer() Then
                ConvertToIntArray = arr
                Exit Function
            End If
            tmpArr = CType(arr, Object())
            ReDim tmp(UBound(tmpArr))
            For i = 0 To UBound(tmpArr)
                ' CInt rounds to the nearest even integer on halves, so 2.5 becomes 2 and "7"
                ' becomes 7.
                tmp(i) = CInt(tmpArr(i))
            Next
            ConvertToIntArray = tmp
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function String_DeleteLeadingZeros(ByVal value As String) As String
        If value Is Nothing Then Return Nothing

        ' Removes every leading zero, so "0012" gives "12" and "000" gives an empty string.
        Return value.TrimStart("0"c)
    End Function

    Public Function Is64BitOS() As Boolean
        ' Prefixing "" turns a missing value into an empty string.
        Dim cProcessorArchitecture As String = ("" & System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE")).ToUpper()
        ' This variable is set only for a 32-bit process running on 64-bit Windows, and there it
        ' names the real architecture.
        Dim cProcessorArchitectureW6432 As String = ("" & System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITEW6432")).ToUpper()

        'cProcessorArchitecture == 'AMD64 oder
        'cProcessorArchitecture == 'X86 und CProcessorArchitectureW6432 == 'AMD64

        If cProcessorArchitecture = "AMD64" OrElse cProcessorArchitecture = "X86" AndAlso cProcessorArchitectureW6432 = "AMD64" Then
            ' AndAlso binds tighter than OrElse, so this branch runs for a native AMD64 process or
            ' for X86 with AMD64 underneath. Other architectures, such as ARM64, give False.
            Return True
        Else
            Return False
        End If
    End Function


    Public Sub CatchException(ByVal e As Exception)
        Try
            ' Passes the exception to the shared gDBooster handler. Any failure inside the handler
            ' is swallowed, so reporting never raises.
            AccPayGlobals.gDBooster.CatchException(e)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub ThrowException(ByVal Message As String)
        Try
            ' Throwing and catching here gives the exception a stack trace before it is reported.
            Throw New ApplicationException(Message)
        Catch ex As Exception
            ' The exception is reported first and then rethrown wrapped, so this method always
            ' ends in an ApplicationException whose message is Message.
            CatchException(ex)
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

End Module
End Namespace
