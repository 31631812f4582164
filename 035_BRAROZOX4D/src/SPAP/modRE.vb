' Groups pattern-matching and check-digit helpers for extracting and validating account and
' reference data. Substring extraction runs through the interpreter from
' App.Utilities.CATInterpreter. e_PipedSubReg splits a pipe-separated command list and passes each
' "~" part to e_ProcessValueByFormatExp, which calls tProcessValueByFormatExp. It then pads each
' result and accumulates everything through e_ConCatValue. Whole-string validation uses .NET Regex
' via e_RegExpMatchStringNoCase, and the ESR, IBAN, Belgian and French checks combine it with
' Mod97 or the carry-table ESR_Modulo10. Several validators take their input ByRef and leave it
' normalised in the caller's variable.
Namespace SPAP
Module modRE


    ''' <summary>
    ''' Tolerant variants accept O and I (and l in the reference patterns) where digits are
    ''' expected, so text that has letters in place of digits still matches before the formatters
    ''' convert them. The number form is nine characters plus "&gt;", or two, four to six, and one
    ''' or two characters joined by dashes.
    ''' </summary>
    Public Const m_ESRNummerEx As String = "(([OI0-9]){9}>)|(([OI0-9]){2}[-]([OI0-9]){4,6}[-]([OI0-9]){1,2})"
    ''' <summary>
    ''' A reference is either one to 19 characters, "&gt;", a 16- or 27-character block, "+", nine
    ''' characters and "&gt;", or a bare 27-character block.
    ''' </summary>
    Public Const m_ESRReferenzEx As String = "(((([lOI0-9]){1,19}[>](([lOI0-9]){16}|([lOI0-9]){27})[+](([lOI0-9]){9}[>])|(([lOI0-9]){27}))))"
    ''' <summary>
    ''' A code line is 13 characters, "&gt;", a 16- or 27-character block, "+", seven to ten
    ''' characters and a closing "&gt;".
    ''' </summary>
    Public Const m_ESRCodezeileEx As String = "(([OI0-9]){13}[>](([lOI0-9]){16}|([lOI0-9]){27})[+]([OI0-9]){7,10}>)"

    ''' <summary>
    ''' These are the strict counterparts of the three patterns above and accept digits only.
    ''' </summary>
    Public Const m_ESRNummer As String = "(([0-9]){9}>)|(([0-9]){2}[-]([0-9]){4,6}[-]([0-9]){1,2})"
    Public Const m_ESRReferenz As String = "(((([0-9]){1,19}[>](([0-9]){16}|([0-9]){27})[+](([0-9]){9}[>])|(([0-9]){27}))))"
    Public Const m_ESRCodezeile As String = "(([0-9]){13}[>](([0-9]){16}|([0-9]){27})[+]([0-9]){7,10}>)"

    ''' <summary>
    ''' Three digit groups of two to four, two to five and two to four digits, each pair optionally
    ''' joined by "/" or "-"; both "12/345/6789" and "123456789" match.
    ''' </summary>
    Public m_TaxNumber As String = "([0-9]{2,4}[/-]?[0-9]{2,5}[/-]?[0-9]{2,4})"
    Public m_TaxNumberDust As String = " '!;:()@=*&.,'°|+#[]""" 'Only for Filter_DustChars (without "-" and "/")

    ''' <summary>
    ''' Two letters, two digits, ten alphanumerics and a tail of one to 20 more, so 15 to 34
    ''' characters in all; the tail alternatives run from longest to shortest, so an unanchored
    ''' match tries the longest tail first. Only upper-case letters are listed.
    ''' </summary>
    Public m_IBAN As String = "[A-Z]{2}[0-9]{2}[0-9A-Z]{10}(([0-9A-Z]{20})|([0-9A-Z]{19})|([0-9A-Z]{18})|([0-9A-Z]{17})|([0-9A-Z]{16})|([0-9A-Z]{15})|([0-9A-Z]{14})|([0-9A-Z]{13})|([0-9A-Z]{12})|([0-9A-Z]{11})|([0-9A-Z]{10})|([0-9A-Z]{9})|([0-9A-Z]{8})|([0-9A-Z]{7})|([0-9A-Z]{6})|([0-9A-Z]{5})|([0-9A-Z]{4})|([0-9A-Z]{3})|([0-9A-Z]{2})|([0-9A-Z]{1}))"

    ''' <summary>
    ''' Letters of both cases and digits only, so spaces and separators fall outside this set.
    ''' </summary>
    Public m_IBANAllowedChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789"

#Region "Functions using RegExp with DCat"


    ''' <summary>
    ''' Runs sRexp through an interpreter rexp object, wrapped as .*( ... ).*. On success it returns
    ''' in aMatchIndices the 1-based start and inclusive end of the first group, which is the
    ''' caller's pattern. It returns False with sMsg set on interpreter errors. It returns False
    ''' without a message when nothing matched, the match is 0..0, or the reported confidence value
    ''' exceeds what fConfidence allows. Callers pass an empty array; it is replaced here.
    ''' </summary>
    Friend Function e_CAT_SearchRexp(ByVal sRexp As String, ByVal sTeststring As String, ByRef aMatchIndices() As Integer, ByVal fConfidence As Double, ByVal bCaseSensitive As Boolean, ByRef sMsg As String) As Boolean
        Try
            'Funktion sucht mit einem DCat-Rexp-Objekt einen Teilstring in sTeststring
            'und liefert die Match-Indizes als Feld-Indizes zurück.

            e_CAT_SearchRexp = False

            Dim ip As Zendelor.AddIn.DCAT.Interpreter = App.Utilities.CATInterpreter

            'Rexp-Objekt anlegen:
            Dim ri As Integer
            ' Each call issues cat_create under the fixed name RexpObj; on a nonzero code the
            ' interpreter's result text goes back in sMsg.
            ri = ip.Eval("cat_create rexp RexpObj")
            If ri <> 0 Then
                sMsg = ip.Result
                Exit Function
            End If

            'Definieren:
            ri = ip.Eval("RexpObj define {.*(" & sRexp & ").*}")
            If ri <> 0 Then
                sMsg = ip.Result
                Exit Function
            End If

            'Ersetzen für Matching (sonst überliest er \O)
            sTeststring = Replace(sTeststring, "\", "\\")

            'Außerdem sind:
            sTeststring = Replace(sTeststring, "{", "\{")
            ' Backslashes are doubled first, then braces escaped, so nothing in the text can close
            ' the {...} that wraps it in the match command; doubling afterwards would turn \{ into
            ' \\{.
            sTeststring = Replace(sTeststring, "}", "\}")

            'Testen:
            ri = ip.Eval("RexpObj match {" & sTeststring & "} -nocase " & CStr(IIf(bCaseSensitive, "0", "1")) & " -subexpr 1")
            ' The match command above sends -nocase 0 when bCaseSensitive is True and 1 otherwise;
            ' -subexpr 1 asks for the bounds of the first group, which is the wrapped caller
            ' pattern.
            If ri <> 0 Then
                sMsg = ip.Result
                Exit Function
            End If
            'Result-Syntax:
            ' {RV} {{{IndexTupel} {Konfidenz NoCase}}}

            Dim aParts() As String
            Dim aMatch() As String
            Dim VarReserve As String
            Dim iVarReserve As Double

            'Matching Indizes:
            Dim aResult() As String
            ' The reply is split twice: element 1 of the outer list holds the match results, and
            ' only when that list has a second element (aParts(1)) was something found.
            aResult = ip.SplitList(ip.Result)
            'aResult:
            ' 0: RetVal
            ' 1: Liste mit den Match-Ergebnissen
            VarReserve = aResult(1)
            aParts = ip.SplitList(VarReserve)

            'Wenn aParts(1) Elemente hat, wurde was gefunden
            If UBound(aParts) > 0 Then
                ' aMatch(0) is a zero-based, end-exclusive index pair; aMatch(1) holds the
                ' confidence value and the case flag.
                aMatch = ip.SplitList(aParts(1))
                'aMatch:    0: Index-Tupel
                '           1: Konfidenz und NoCase
                aResult = ip.SplitList(aMatch(0))
                'aResult:   0: null-basierter Index Anfang
                '           1: null-basierter Index Ende, exklusiv
                aMatchIndices = ConvertToIntArray(aResult)
                ' A 0..0 pair counts as no match, so an empty match at the very start of the text
                ' returns False.
                If aMatchIndices(0) = 0 And aMatchIndices(1) = 0 Then
                    Exit Function
                Else

                    ' Testen der Confidence-Vorgabe
                    ' Wie viele Zeichen werden durch die Confidenz dispensiert
                    Dim iMatchLen As Double = aMatchIndices(1) - aMatchIndices(0)
                    'Konfidenz
                    aResult = ip.SplitList(aMatch(1))
                    'aResult:
                    ' 0: Konfidenz
                    ' 1: NoCase
                    iVarReserve = CInt(CDbl(aResult(0)))
                    ' The allowed deviation is the integer part of match length times (1 -
                    ' fConfidence). With length 10 and fConfidence 0.5 it is Int(10 - 5) = 5, so a
                    ' reported value of 5 passes and 6 fails. With fConfidence 1, as both
                    ' e_SearchRegExp variants pass, only 0 passes.
                    Dim iAllowedDiff As Double = Int(iMatchLen - (iMatchLen * fConfidence))
                    If iVarReserve > iAllowedDiff Then
                        Exit Function
                    Else 'Wandlung aMatchIndices von null-basierten halboffenen Index in FELD-Index
                        ' Only the start is shifted: the zero-based start plus one becomes
                        ' 1-based, and the zero-based exclusive end already equals the 1-based
                        ' inclusive end. Offsets 2..5 become 3..5, the three characters Mid(s, 3,
                        ' 3) reads.
                        aMatchIndices(0) = aMatchIndices(0) + 1
                        aMatchIndices(1) = aMatchIndices(1)
                    End If
                End If
            Else
                Exit Function
            End If
            e_CAT_SearchRexp = True
            'Erfolgsausstieg
            Exit Function

        Catch ex As Exception
            ' Exceptions are rethrown as ApplicationException wrapping the original; when it
            ' already has an inner exception, its stack trace is added to the message. The same
            ' pattern closes the methods below.
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs tProcessValueByFormatExp case-insensitively and returns its success. On failure,
    ''' OutputValue becomes ReplaceText when bReplaceIfFailed is set, and otherwise the unchanged
    ''' InputValue. sError carries the inner message.
    ''' </summary>
    Friend Function e_ProcessValueByFormatExp(ByVal Instruction As String, ByVal InputValue As String, ByRef OutputValue As String, ByVal bReplaceIfFailed As Boolean, _
        ByVal ReplaceText As String, ByVal bCountOuterBrackets As Boolean, ByRef sError As String) As Boolean
        Try
            If tProcessValueByFormatExp(Instruction, True, InputValue, OutputValue, bCountOuterBrackets, sError) Then
                Return True
            Else
                If bReplaceIfFailed Then
                    OutputValue = ReplaceText
                Else
                    OutputValue = InputValue
                End If
                Return False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the text of the first match of Instruction, case-insensitive because False is passed
    ''' as bCaseSensitive. fConfidence is 1, so only a reported confidence value of 0 counts. The
    ''' interpreter message in sMsg is dropped, and failures fall back to ReplaceText or InputValue
    ''' as bReplaceIfFailed chooses.
    ''' </summary>
    Friend Function e_SearchRegExp(ByVal Instruction As String, ByVal InputValue As String, ByRef OutputValue As String, ByVal bReplaceIfFailed As Boolean, ByVal ReplaceText As String) As Boolean
        Try
            e_SearchRegExp = False
            'In this version, we start using Dcat to execute REgExps
            Dim sTestExp As Boolean
            Dim aIndices(-1) As Integer
            Dim sMsg As String = ""
            sTestExp = e_CAT_SearchRexp(Instruction, InputValue, aIndices, 1, False, sMsg)
            If sTestExp Then
                ' aIndices holds a 1-based start and an inclusive end, hence the +1 in the length:
                ' 3..5 gives Mid(InputValue, 3, 3).
                OutputValue = Mid(InputValue, aIndices(0), aIndices(1) - aIndices(0) + 1)
                e_SearchRegExp = True
            Else
                If bReplaceIfFailed Then
                    OutputValue = ReplaceText
                Else
                    OutputValue = InputValue
                End If
                e_SearchRegExp = False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same as e_SearchRegExp, except that the caller picks case sensitivity, which is passed
    ''' straight on as bCaseSensitive.
    ''' </summary>
    Friend Function e_SearchRegExp2(ByVal Instruction As String, ByVal InputValue As String, ByRef OutputValue As String, ByVal bReplaceIfFailed As Boolean, ByVal ReplaceText As String, ByVal CaseSensitive As Boolean) As Boolean
        Try
            'In this version, we start using Dcat to execute REgExps
            e_SearchRegExp2 = False

            Dim sTestExp As Boolean
            Dim aIndices(-1) As Integer
            Dim sMsg As String = ""
            sTestExp = e_CAT_SearchRexp(Instruction, InputValue, aIndices, 1, CaseSensitive, sMsg)
            If sTestExp Then
                e_SearchRegExp2 = True
                OutputValue = Mid(InputValue, aIndices(0), aIndices(1) - aIndices(0) + 1)
            Else
                If bReplaceIfFailed Then
                    OutputValue = ReplaceText
                Else
                    OutputValue = InputValue
                End If
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' The pattern is anchored as ^( ... )$, so the entire string must match, and an alternation
    ''' such as "(a)|(b)" is anchored as a whole rather than only its outer branches. Nothing
    ''' returns False without running the regex.
    ''' </summary>
    Friend Function e_RegExpMatchStringNoCase(ByVal sRegExp As String, ByVal sTeststring As String) As Boolean
        Try
            If IsNothing(sTeststring) Then
                Return False
            Else
                Return VBS_MatchRegExp("^(" & sRegExp & ")$", sTeststring, False)
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ' To overcome a bug in .Net: .Net counts outer brackets as hierarchic level 1
    Friend Function e_OuterBracketCounterCorrector(ByVal sRegExp As String, ByVal iLogigOuterTarget As Integer, ByRef iRealOuterTarget As Integer) As Boolean
        'sRegExp is the regular expression to check: a string with outer brackets probably
        'iLogigOuterTarget is the logic outer target as it would be expected if outer brackets
        'did not count as one hierarchic level.
        'iRealOuterTarget is called by ref to feed the solution for .Net count
        Try

            e_OuterBracketCounterCorrector = False
            ' The output is preset to the logical number, so every early exit, and any target the
            ' scan never reaches, leaves the caller with its number unchanged;
            ' tProcessValueByFormatExp ignores the return value and relies on this.
            iRealOuterTarget = iLogigOuterTarget

            'Works only for expressions starting with "(" and ending with ")" or "?"
            If iLogigOuterTarget < 2 Then
                ' Only targets of 2 or more are mapped, and only for expressions longer than two
                ' characters that start with "(" and end with ")" or "?".
                Exit Function
            Else
                If Not Len(sRegExp) > 2 Then
                    Exit Function
                Else
                    If Not (Left(sRegExp, 1) = "(" And (Right(sRegExp, 1) = ")" Or Right(sRegExp, 1) = "?")) Then
                        Exit Function
                    End If
                End If
            End If

            'Counting brackets
            'iOpenCount is the number of opened but not closed brackets
            'iCount is the number of opened brackets so far (group number as .Net counts it)
            'iStage is the number of groups on the outer level
            'iPos runs through the characters within the outer pair of brackets
            Dim iOpenCount As Integer = 1
            ' The "(" at position 1 is already counted as group 1 at depth 1. The scan covers the
            ' second to the second-last character. A "(" brings the depth back to 1 only right
            ' after a top-level group has closed, which is where the next top-level group starts.
            Dim iCount As Integer = 1
            Dim iStage As Integer = 1
            Dim iPos As Integer
            Dim MatchTarget As String

            ' Example: "(x(y))(z)" with target 2. The "(" at 3 is group 2 at depth 2, the ")" at 5
            ' and 6 drop the depth to 0, and the "(" at 7 is group 3 at depth 1, top-level group
            ' 2, so iRealOuterTarget becomes 3.
            For iPos = 2 To Len(sRegExp) - 1
                MatchTarget = Mid(sRegExp, iPos, 1)
                If MatchTarget = "(" Then
                    iCount = iCount + 1
                    iOpenCount = iOpenCount + 1
                    If iOpenCount = 1 Then
                        iStage = iStage + 1
                        If iLogigOuterTarget = iStage Then
                            iRealOuterTarget = iCount
                            Exit For
                        End If
                    End If
                ElseIf MatchTarget = ")" Then
                    iOpenCount = iOpenCount - 1
                End If
            Next
            ' True only when the depth is 1 where the scan stops: either right after the target
            ' group opened, or at the last inner character of a sequence like "(a)(b)", whose
            ' final ")" is not scanned.
            If iOpenCount = 1 Then 'Good bracket solution
                e_OuterBracketCounterCorrector = True
            End If
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function


    'Private
    Private Function VBS_MatchRegExp(ByVal sPattern As String, ByVal sValue As String, ByVal bCaseSensitive As Boolean) As Boolean

        Try
            VBS_MatchRegExp = False
            Dim objRegExpr As System.Text.RegularExpressions.Regex

            If bCaseSensitive Then
                objRegExpr = New System.Text.RegularExpressions.Regex(sPattern)
            Else
                objRegExpr = New System.Text.RegularExpressions.Regex(sPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If
            ' IsMatch searches anywhere in sValue, so whole-string checks depend on the anchors
            ' added by e_RegExpMatchStringNoCase; a new Regex is built on every call.
            VBS_MatchRegExp = objRegExpr.IsMatch(sValue)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

#End Region

#Region "PipedSubReg functions"

    ''' <summary>
    ''' Evaluates RegExpOp in the form "regex", "regex~group" or "regex~group~template" against
    ''' Value with the interpreter, and returns the chosen group's text with each "^" in the
    ''' template replaced by it. It returns False with OutVal "" when no usable match comes back. It
    ''' returns False with sErrorMsg set on syntax or interpreter errors, leaving OutVal untouched.
    ''' An empty RegExpOp returns False with OutVal = Value.
    ''' </summary>
    Private Function tProcessValueByFormatExp(ByVal RegExpOp As String, ByVal NoCase As Boolean, _
        ByVal Value As String, ByRef OutVal As String, ByVal bCountOuterBrackets As Boolean, ByRef sErrorMsg As String) As Boolean
        Try
            sErrorMsg = ""
            tProcessValueByFormatExp = False
            Dim ResultString As String

            ResultString = ""

            Dim iLen As Integer

            iLen = Len(RegExpOp)
            If iLen = 0 Then
                OutVal = Value
                Exit Function
            End If

            ' The split is on "~", so the pattern itself cannot contain "~", and more than two "~"
            ' are reported as invalid. A non-numeric group field makes CInt throw, which surfaces
            ' as ApplicationException.
            Dim RegExpParts() As String = RegExpOp.Split("~"c)
            Dim RegExp As String    'complete format string
            Dim SubExp As Integer   'specified part from format string in brackets to evaluate
            Dim FormatExp As String  'how to format result ("^" is replaced by the match)
            If UBound(RegExpParts) = 0 Then
                RegExp = RegExpOp
                SubExp = 1
                FormatExp = ""
            ElseIf UBound(RegExpParts) = 1 Then
                RegExp = RegExpParts(0)
                SubExp = CInt(RegExpParts(1))
                FormatExp = ""
            ElseIf UBound(RegExpParts) = 2 Then
                RegExp = RegExpParts(0)
                SubExp = CInt(RegExpParts(1))
                FormatExp = RegExpParts(2)
            Else
                sErrorMsg = "invalid FormatRegExp: " & RegExpOp
                Exit Function
            End If

            'Korrigiere Outer-Bracket-Bug der Microsoft .Net-Implementation
            Dim CorrectionTarget As Integer = 0
            ' With bCountOuterBrackets, the group number is read as a top-level ordinal and mapped
            ' to the overall group number the interpreter uses.
            If bCountOuterBrackets Then
                e_OuterBracketCounterCorrector(RegExp, SubExp, CorrectionTarget)
                SubExp = CorrectionTarget
            End If

            Dim CI As Zendelor.AddIn.DCAT.Interpreter
            CI = App.Utilities.CATInterpreter
            Dim Solution() As String
            Dim ReVal As Integer
            'Check the version of dcat. Must be >= 1.1.3-17
            If CI.Eval("cat_version >= 1.1.3-17") <> 0 Then
                sErrorMsg = "gCatInterp Error: " & CI.Result
                Exit Function
            End If
            ' Only a result of "1" from the version comparison lets the match run; any other value
            ' throws below, after the object has already been created and defined.
            Dim dcatComplyTest As String = CI.Result

            Dim ReName As String = "XBooster"
            ' Create and define errors are both collected before the single exit check, so when
            ' both fail, sErrorMsg holds only the define error.
            If CI.Eval("cat_create rexp " & ReName) <> 0 Then
                sErrorMsg = "gCatInterp Error: " & CI.Result & _
                    " re=" & ReName & " RegExp=" & RegExp
            End If

            If CI.Apply(ReName, New String() {"define", RegExp}) <> 0 Then
                sErrorMsg = "gCatInterp Error: " & CI.Result & _
                    " re=" & ReName & " RegExp=" & RegExp
            End If
            If sErrorMsg <> "" Then Exit Function

            'Command Match generates a result list with 2 elements
            'In the case that Match was successful 
            ' element0 is the integer value 0
            ' element1 is another list...
            '  ...with 2 elements again being in lists: (SearchResultList)
            '              0: list with two elements: represent start and end offsets of match
            '              1: confidence = number of iterations ignored before match
            '         1: flag indicating whether match was case-sensitive or not
            ' In the case that Match failed, element0 is an error code <> 0
            ' and element1 is the error message
            If dcatComplyTest = "1" Then
                ' -subexpr receives the possibly corrected group number; -nocase is 1 when NoCase
                ' is set, and e_ProcessValueByFormatExp always passes True.
                If NoCase Then
                    Solution = {"match", Value, "-correction", "0", "-firsterror", "0", "-nocase", "1", "-subexpr", CStr(SubExp)}
                Else
                    Solution = {"match", Value, "-correction", "0", "-firsterror", "0", "-nocase", "0", "-subexpr", CStr(SubExp)}
                End If
            Else
                Throw New System.ApplicationException("DCat version does not support NoCase flag in RegExp objects! Please update...")
            End If

            ReVal = CI.Apply(ReName, Solution)
            If ReVal <> 0 Then
                sErrorMsg = "CatInterp error: " & CI.Result
                Exit Function
            End If

            'Gute Ergebnisse sind Listen, keine Fehlerzähler.
            Solution = CI.SplitList(CI.Result)
            ' Success needs element 0 to be 0 and each nested level to have exactly two elements.
            ' The innermost second element must be 0, and the offset pair must split on a space
            ' into exactly two numbers. Any other shape falls through with False and OutVal "".
            If CInt(Solution.GetValue(0)) = 0 Then
                'Bestimme Enthaltensein:
                If UBound(Solution) = 1 Then
                    Solution = CI.SplitList(Solution(1))
                    If UBound(Solution) = 1 Then
                        Solution = CI.SplitList(Solution(1))
                        If CInt(Solution(1)) = 0 Then
                            Solution = Solution(0).Split(" "c)
                            If UBound(Solution) = 1 Then
                                'Bestimme "xxx yyy"-Grenzen Teilexpression
                                ResultString = Mid(Value, CInt(Solution(0)) + 1, CInt(Solution(1)) - CInt(Solution(0)))
                                If Len(FormatExp) > 0 Then
                                    ResultString = Replace(FormatExp, "^", ResultString)
                                End If
                                tProcessValueByFormatExp = True
                            End If
                        End If
                    End If
                End If

            End If
            OutVal = ResultString
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

#End Region

#Region "PipedSubReg"

    '''<summary>Processes the value of oRegion with the commands of SecondInstruction (separated by "|").
    '''"~..." processes the value with Instruction and the command, "@..." appends the text after "@".
    '''Everything is collected in a temporary region and copied afterwards into the target region.</summary>
    Friend Function e_PipedSubReg(ByVal oResult As Zendelor.AddIn.DRID.RID, ByVal oRegion As Zendelor.AddIn.DRID.Field, ByVal oTargetRegion As Zendelor.AddIn.DRID.Field, _
        ByVal Mode As Integer, ByVal Instruction As String, ByVal Comment As String, ByVal LastUser As String, ByVal SecondInstruction As String, ByVal TransferResultIfAllFailed As Boolean) As Boolean
        Try
            Dim sAPName As String = "PipedSubReg"

            Dim TmpResult As String = ""
            Dim sError As String = ""

            Dim bResult As Boolean = False

            'Performing Single SubRex
            '************************
            Dim oTmpRegion As Zendelor.AddIn.DRID.Field = oResult.Regions.Create("ZZZZZZZTmpPipedSubRegRegion", Zendelor.AddIn.DRID.ERegionType.DR_FORMLNES).ToField()
            Dim aCommandParts() As String
            ' Parts are handled in order and their outputs are appended without a separator, so
            ' "~1|@-|~2" yields group 1, a dash, then group 2.
            If InStr(SecondInstruction, "|") > 0 Then
                aCommandParts = Split(SecondInstruction, "|")
            Else
                aCommandParts = New String() {SecondInstruction}
            End If

            If UBound(aCommandParts) >= 0 Then

                ' Every part is matched against the source region's original text, never against
                ' the output of earlier parts.
                Dim TmpRegionValue As String = oRegion.Value.Text

                Dim iPart As Integer
                Dim iFillLength As Integer
                Dim sFillText As String
                Dim sFormatExp As String
                For iPart = LBound(aCommandParts) To UBound(aCommandParts)
                    Dim sPart As String = aCommandParts(iPart)
                    'Modes:
                    'First Match: Pure rexp returns the first match
                    'Second format: Rexp with fill length and fill text in brackets: "(Length,FillText)"
                    'Third alternative value: @+Insert
                    If Len(sPart) >= 2 And InStr(sPart, "~") = 1 Then
                        ' Defaults are no padding and fill "0". A "(" after the first character
                        ' and before the first ")" marks a spec, but only with a comma is it read
                        ' as length,text and cut out. So "~2(5,0)" becomes "~2" with length 5 and
                        ' fill "0", while "~1~(^)" keeps "(^)" in its template.
                        iFillLength = 0
                        sFillText = "0"
                        sFormatExp = ""
                        If InStr(sPart, "(") > 1 And InStr(sPart, "(") < InStr(sPart, ")") Then
                            sFormatExp = Mid(sPart, InStr(sPart, "(") + 1, InStr(sPart, ")") - 1 - InStr(sPart, "("))
                            If InStr(sFormatExp, ",") > 0 Then
                                iFillLength = CInt(Left(sFormatExp, InStr(sFormatExp, ",") - 1))
                                sFillText = Mid(sFormatExp, InStr(sFormatExp, ",") + 1, Len(sFormatExp))
                                ' The fill spec is cut from the part, so it reaches neither the group number nor the template.
                                sPart = Left(sPart, InStr(sPart, "(") - 1) & Mid(sPart, InStr(sPart, ")") + 1)
                            End If
                        End If
                        ' Instruction supplies the pattern and sPart supplies the group and
                        ' template, so "([0-9]+)-([0-9]+)" plus "~2" becomes
                        ' "([0-9]+)-([0-9]+)~2". Outer-bracket correction applies only when Mode
                        ' is 133. A failed part yields "@" as its text, and any success sets
                        ' bResult.
                        If e_ProcessValueByFormatExp(Instruction & sPart, TmpRegionValue, TmpResult, True, "@", Mode = 133, sError) Then
                            bResult = True
                        End If
                        ' Mit Füllzeichen auf feste Länge bringen
                        If sFormatExp <> "" Then TmpResult = AddCharsToFixLength(TmpResult, iFillLength, sFillText)
                        ' Padding turns group "345" with spec (5,0) into "00345". The result is
                        ' appended to the scratch region, which also takes oRegion's settings
                        ' through e_ConCatValue.
                        e_ConCatValue(oRegion, oTmpRegion, TmpResult, True, "")

                        ' tProcessValueByFormatExp clears sError on each call, so the log reflects
                        ' only the current part.
                        If sError <> "" Then
                            LogMessage(sAPName, "Booster: " & oRegion.Name & " could not be transformed with " & Instruction & ". Error was :" & sError, _
                                 True, Zendelor.AddIn.DCore.ELogMsgCategory.BGD_SEPARATION_SPECIALS)
                        End If
                    ElseIf Len(sPart) >= 2 And InStr(sPart, "@") = 1 Then
                        ' An "@" part appends its literal text after the "@"; parts shorter than
                        ' two characters, or starting with anything else, are skipped.
                        e_ConCatValue(oRegion, oTmpRegion, Right(sPart, Len(sPart) - 1), True, "")
                    End If
                Next iPart
                ' Without TransferResultIfAllFailed, the target is overwritten only when at least
                ' one "~" part matched; with it, the scratch content, "@" fallbacks included, is
                ' always copied.
                If Not TransferResultIfAllFailed Then
                    If bResult Then
                        oTargetRegion.AssignEx(oTmpRegion)
                    End If
                Else
                    oTargetRegion.AssignEx(oTmpRegion)
                End If
            End If

            'The temporary region is removed in the Finally block
            Return bResult
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        Finally
            ' Errors while removing the scratch region are swallowed so they cannot replace the
            ' method's result or its exception.
            Try
                If oResult.Regions.ItemExists("ZZZZZZZTmpPipedSubRegRegion") Then
                    oResult.Regions.Remove("ZZZZZZZTmpPipedSubRegRegion")
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function

    '''<summary>Same processing as e_PipedSubReg, working on string values</summary>
    Friend Function e_PipedSubReg(ByVal RegionValue As String, ByRef TargetValue As String, ByVal Mode As Integer, ByVal Instruction As String, ByVal Comment As String, ByVal LastUser As String, ByVal SecondInstruction As String) As Boolean
        ' String form of the same pipeline: TargetValue is reset to "" and every part is appended
        ' to it directly, with no scratch region and no logging.
        Try
            Dim sAPName As String = "PipedSubReg"

            Dim TmpResult As String = ""
            Dim sError As String = ""

            'Performing Single SubRex
            '************************
            Dim aCommandParts() As String
            If InStr(SecondInstruction, "|") > 0 Then
                aCommandParts = Split(SecondInstruction, "|")
            Else
                aCommandParts = New String() {SecondInstruction}
            End If

            If UBound(aCommandParts) >= 0 Then

                Dim TmpRegionValue As String = RegionValue
                TargetValue = ""

                Dim iPart As Integer
                Dim iFillLength As Integer
                Dim sFillText As String
                Dim sFormatExp As String
                For iPart = LBound(aCommandParts) To UBound(aCommandParts)
                    Dim sPart As String = aCommandParts(iPart)
                    'Modes:
                    'First Match: Pure rexp returns the first match
                    'Second format: Rexp with fill length and fill text in brackets: "(Length,FillText)"
                    'Third alternative value: @+Insert
                    If Len(sPart) >= 2 And InStr(sPart, "~") = 1 Then
                        iFillLength = 0
                        sFillText = "0"
                        sFormatExp = ""
                        If InStr(sPart, "(") > 1 And InStr(sPart, "(") < InStr(sPart, ")") Then
                            sFormatExp = Mid(sPart, InStr(sPart, "(") + 1, InStr(sPart, ")") - 1 - InStr(sPart, "("))
                            If InStr(sFormatExp, ",") > 0 Then
                                iFillLength = CInt(Left(sFormatExp, InStr(sFormatExp, ",") - 1))
                                sFillText = Mid(sFormatExp, InStr(sFormatExp, ",") + 1, Len(sFormatExp))
                                ' The fill spec is cut from the part, so it reaches neither the group number nor the template.
                                sPart = Left(sPart, InStr(sPart, "(") - 1) & Mid(sPart, InStr(sPart, ")") + 1)
                            End If
                        End If
                        ' Each part is matched against RegionValue, not against the text built so
                        ' far, and a failed part contributes "@".
                        e_ProcessValueByFormatExp(Instruction & sPart, TmpRegionValue, TmpResult, True, "@", Mode = 133, sError)
                        ' Mit Füllzeichen auf feste Länge bringen
                        If sFormatExp <> "" Then TmpResult = AddCharsToFixLength(TmpResult, iFillLength, sFillText)
                        e_ConCatValue(RegionValue, TargetValue, TmpResult, True, "")
                    ElseIf Len(sPart) >= 2 And InStr(sPart, "@") = 1 Then
                        e_ConCatValue(RegionValue, TargetValue, Right(sPart, Len(sPart) - 1), True, "")
                    End If
                Next iPart
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Left-pads Value by prepending FillChar until its length reaches MaxChars; longer values are
    ''' kept whole. Value is ByRef, so the caller's variable is padded too. A multi-character fill
    ''' can overshoot: "5" with "ab" and 4 gives "abab5". An empty FillChar returns Value unchanged
    ''' and keeps the loop from running forever.
    ''' </summary>
    Friend Function AddCharsToFixLength(ByRef Value As String, ByVal MaxChars As Integer, ByVal FillChar As String) As String
        Try
            If FillChar <> "" Then
                Do While Len(Value) < MaxChars
                    Value = FillChar & Value
                Loop
            End If
            Return Value
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies oSourceRegion onto the target with Assign and its sheet index, then sets the text to
    ''' NewValue, or, with bConCatValues, to the previous text plus Seperator plus NewValue. The old
    ''' text is read before Assign and written back afterwards, which is how e_PipedSubReg
    ''' accumulates parts.
    ''' </summary>
    Friend Function e_ConCatValue(ByVal oSourceRegion As Zendelor.AddIn.DRID.Field, ByVal oTargetRegion As Zendelor.AddIn.DRID.Field, ByVal NewValue As String, ByVal bConCatValues As Boolean, ByVal Seperator As String) As Boolean
        e_ConCatValue = False
        Try
            If bConCatValues Then
                Dim sOldValue As String = oTargetRegion.Value.Text
                oTargetRegion.Assign(oSourceRegion)
                oTargetRegion.SheetIndex = oSourceRegion.SheetIndex
                oTargetRegion.Value.Text = sOldValue & Seperator & NewValue
            Else
                oTargetRegion.Assign(oSourceRegion)
                oTargetRegion.SheetIndex = oSourceRegion.SheetIndex
                oTargetRegion.Value.Text = NewValue
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
        e_ConCatValue = True
    End Function

    ''' <summary>
    ''' TargetValue becomes TargetValue &amp; Seperator &amp; NewValue, or NewValue alone;
    ''' SourceValue is not read.
    ''' </summary>
    Friend Function e_ConCatValue(ByVal SourceValue As String, ByRef TargetValue As String, ByVal NewValue As String, ByVal bConCatValues As Boolean, ByVal Seperator As String) As Boolean
        e_ConCatValue = False
        Try
            If bConCatValues Then
                Dim sOldValue As String = TargetValue
                TargetValue = sOldValue & Seperator & NewValue
            Else
                TargetValue = NewValue
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
        e_ConCatValue = True
    End Function

#End Region

#Region "ESR"

    ''' <summary>
    ''' After Filter_DustChars with "-", exactly nine digits are required. The last digit is the
    ''' check digit, and ESR_Modulo10 over the first eight must equal it; the result is 1 or -1. ESR
    ''' is ByRef, so the caller's variable holds the filtered text, and for nine-digit input only
    ''' its first eight digits.
    ''' </summary>
    Private Function e_IsValidESR(ByRef ESR As String) As Integer
        Dim sPruefziffer As String
        Dim lPruefziffer As Long
        Try
            ESR = Filter_DustChars(ESR, "-")
            If e_RegExpMatchStringNoCase("[0-9]{9}", ESR) Then
                'Letzte Ziffer ist die Prüfziffer
                sPruefziffer = Right(ESR, 1)
                ESR = Left(ESR, Len(ESR) - 1)
                Try
                    lPruefziffer = CLng(sPruefziffer)
                Catch ex As Exception
                    e_IsValidESR = -1
                    Exit Function
                End Try
                ' ESR_Modulo10 returns -1 for non-digits, which can never equal a single check
                ' digit.
                If ESR_Modulo10(ESR) = lPruefziffer Then
                    e_IsValidESR = 1
                Else
                    e_IsValidESR = -1
                End If
            Else
                e_IsValidESR = -1
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Normalises an ESR number into three dash-separated parts after turning confusable letters
    ''' into digits. Input with "&gt;" is cleaned and cut 2 + 6 + 1, so "010001628&gt;" gives
    ''' "01-000162-8". Dashed input with three parts is trimmed and rejoined, other dashed input is
    ''' rebuilt below, and input with neither is returned as converted. Returns True whenever no
    ''' exception occurs.
    ''' </summary>
    Private Function ESR_FormatESRNummer(ByVal sESRin As String, ByRef sESRout As String) As Boolean
        Try
            'Verwechselbare Buchstaben in Ziffern umwandeln
            Dim sESR As String = Filter_ReplaceChars(sESRin, "IiloOQC", "1110000")
            ESR_FormatESRNummer = False
            Dim sClean As String
            Dim aTeile() As String
            If InStr(sESR, ">") > 0 Then
                'Codezeilen-Format: Ziffern mit abschliessendem ">"
                sClean = Filter_DustChars(sESR, " .>:'")
                ReDim aTeile(2)
                aTeile(0) = Left(sClean, 2)
                aTeile(1) = Mid(sClean, 3, 6)
                aTeile(2) = Right(sClean, 1)
                sESRout = aTeile(0) & "-" & aTeile(1) & "-" & aTeile(2)
            ElseIf InStr(sESR, "-") > 0 Then
                aTeile = Split(sESR, "-")
                If UBound(aTeile) = 2 Then
                    aTeile(0) = Trim(aTeile(0))
                    aTeile(1) = Trim(aTeile(1))
                    aTeile(2) = Trim(aTeile(2))
                    sESRout = aTeile(0) & "-" & aTeile(1) & "-" & aTeile(2)
                Else
                    sClean = Filter_DustChars(sESR, " -.>:'")
                    ReDim aTeile(2)
                    aTeile(0) = Left(sClean, 2)
                    ' The middle is everything between the first two characters and the last one,
                    ' left-padded to six: "011628" gives "01", "000162" and "8". Fewer than three
                    ' characters make Mid's length negative and throw.
                    aTeile(1) = Right("000000" & Mid(sClean, 3, Len(sClean) - 3), 6)
                    aTeile(2) = Right(sClean, 1)
                    sESRout = aTeile(0) & "-" & aTeile(1) & "-" & aTeile(2)
                End If
            Else
                sESRout = sESR
            End If
            ESR_FormatESRNummer = True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Extracts the reference block and returns True only when it is 16 or 27 characters long. For
    ''' a full code line like "0100000012345&gt;123456789012345678901234567+ 010001628&gt;" (two
    ''' "&gt;" and one "+"), "+" becomes "&gt;", the text is split on "&gt;", and element 1, the
    ''' 27-digit block, is returned.
    ''' </summary>
    Private Function ESR_FormatESRReferenz(ByVal sESRReferenzin As String, ByRef sESRReferenzout As String) As Boolean
        Try
            ESR_FormatESRReferenz = False
            Dim sTemp As String
            If InStr(sESRReferenzin, ">") > 0 Then
                Dim aTeile() As String
                If CountOccurenceOfChars(sESRReferenzin, ">+") = 3 Then
                    'Vollständige Codezeile: Referenz steht zwischen ">" und "+"
                    sTemp = Filter_DustChars(sESRReferenzin, " .,:;'")
                    sTemp = Filter_ReplaceChars(sTemp, "IiloOQC", "1110000")
                    sTemp = Replace(sTemp, "+", ">")
                    aTeile = Split(sTemp, ">")
                    sESRReferenzout = aTeile(1)
                ElseIf CountOccurenceOfChars(sESRReferenzin, ">") = 1 And CountOccurenceOfChars(sESRReferenzin, "+") = 1 And InStr(sESRReferenzin, "+") > InStr(sESRReferenzin, ">") Then
                    sTemp = Filter_DustChars(sESRReferenzin, " .,:;'")
                    sTemp = Replace(sTemp, "+", ">")
                    aTeile = Split(sTemp, ">")
                    sESRReferenzout = aTeile(1)
                Else
                    sTemp = Filter_DustChars(sESRReferenzin, " .,:;'")
                    ' A ">" at position 14 is read as the end of a 13-character leading block,
                    ' which is dropped.
                    If Mid(sTemp, 14, 1) = ">" Then
                        sTemp = Mid(sTemp, 15)
                    End If
                    ' Left(sTemp, InStr) keeps the "+" itself; the following Left(..., 27) drops
                    ' it only when at least 27 characters precede it.
                    If InStr(sTemp, "+") > 0 Then
                        sTemp = Left(sTemp, InStr(sTemp, "+"))
                        sESRReferenzout = Left(sTemp, 27)
                    Else
                        sTemp = Filter_ReplaceChars(sTemp, "IiloOQC", "1110000")
                        sESRReferenzout = Left(sTemp, 27)
                    End If
                End If
            Else
                ' Without any ">", the "+" and separators are removed, letters are converted, and
                ' anything past 27 characters is cut.
                sTemp = Filter_DustChars(sESRReferenzin, " +.>:;'")
                sTemp = Filter_ReplaceChars(sTemp, "IiloOQC", "1110000")
                sESRReferenzout = Left(sTemp, 27)
            End If
            'Gültige Referenzen haben 27 oder 16 Stellen
            If Len(sESRReferenzout) = 27 Or Len(sESRReferenzout) = 16 Then
                ESR_FormatESRReferenz = True
            Else
                ESR_FormatESRReferenz = False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Computes a check digit with a carry table: each digit is added to the carry, reduced mod 10
    ''' and looked up, and the result is (10 - carry) mod 10. For "12", carry 0+1 gives aTabelle(1)
    ''' = 9, then (9+2) mod 10 = 1 gives 9 again, so the result is 1. An empty string gives 0.
    ''' </summary>
    Private Function ESR_Modulo10(ByVal sZiffernfolge As String) As Integer
        Try
            Dim aTabelle(9) As Integer
            Dim iUebertrag As Integer = 0
            aTabelle(0) = 0
            aTabelle(1) = 9
            aTabelle(2) = 4
            aTabelle(3) = 6
            aTabelle(4) = 8
            aTabelle(5) = 2
            aTabelle(6) = 7
            aTabelle(7) = 1
            aTabelle(8) = 3
            aTabelle(9) = 5
            'Nur Ziffern erlaubt
            Dim sRest As String = Filter_DustChars(sZiffernfolge, "0123456789")
            ' Removing every digit must leave nothing; otherwise -1 is returned before CInt could
            ' fail on a non-digit.
            If sRest <> "" Then
                Return -1
            End If
            Dim i As Integer
            For i = 1 To Len(sZiffernfolge)
                iUebertrag = aTabelle((iUebertrag + CInt(Mid(sZiffernfolge, i, 1))) Mod 10)
            Next
            Return (10 - iUebertrag) Mod 10
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

#End Region

#Region "IBAN.vbs"
    ' IBAN = International Bank Account Number
    ' Functions for testing IBAN numbers
    Friend Function BerechneLngFromChar(ByVal sChar As String) As Long
        Try
            ' Maps one character to a number: a digit to itself, A to Z in either case to 10 to
            ' 35, and anything else, or a string whose length is not 1, to -1. e_IsValidIBAN
            ' concatenates these values as decimal text.
            If Len(sChar) <> 1 Then
                BerechneLngFromChar = -1
                Exit Function
            End If
            If MyIsNumeric(sChar) Then
                BerechneLngFromChar = CLng(sChar)
                Exit Function
            End If
            Select Case UCase(sChar)
                Case "A" : BerechneLngFromChar = 10
                Case "B" : BerechneLngFromChar = 11
                Case "C" : BerechneLngFromChar = 12
                Case "D" : BerechneLngFromChar = 13
                Case "E" : BerechneLngFromChar = 14
                Case "F" : BerechneLngFromChar = 15
                Case "G" : BerechneLngFromChar = 16
                Case "H" : BerechneLngFromChar = 17
                Case "I" : BerechneLngFromChar = 18
                Case "J" : BerechneLngFromChar = 19
                Case "K" : BerechneLngFromChar = 20
                Case "L" : BerechneLngFromChar = 21
                Case "M" : BerechneLngFromChar = 22
                Case "N" : BerechneLngFromChar = 23
                Case "O" : BerechneLngFromChar = 24
                Case "P" : BerechneLngFromChar = 25
                Case "Q" : BerechneLngFromChar = 26
                Case "R" : BerechneLngFromChar = 27
                Case "S" : BerechneLngFromChar = 28
                Case "T" : BerechneLngFromChar = 29
                Case "U" : BerechneLngFromChar = 30
                Case "V" : BerechneLngFromChar = 31
                Case "W" : BerechneLngFromChar = 32
                Case "X" : BerechneLngFromChar = 33
                Case "Y" : BerechneLngFromChar = 34
                Case "Z" : BerechneLngFromChar = 35
                Case Else : BerechneLngFromChar = -1
            End Select
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Strips spaces, then requires two letters, two digits and 9 to 32 alphanumerics across the
    ''' whole string, case-insensitive (an inline pattern, not m_IBAN). It then moves the first four
    ''' characters to the end, turns each character into its BerechneLngFromChar value, and requires
    ''' the resulting number mod 97 to be 1. IBAN is ByRef, so once the pattern passes, the caller's
    ''' variable is left rotated and without spaces.
    ''' </summary>
    Friend Function e_IsValidIBAN(ByRef IBAN As String) As Integer
        Try
            'OK: 1, NOK: -1
            IBAN = Replace(IBAN, " ", "")
            If Not e_RegExpMatchStringNoCase("[A-Z]{2}[0-9]{2}[A-Z0-9]{9,32}", IBAN) Then
                e_IsValidIBAN = -1
                Exit Function
            End If

            ' Move first 4 chars to end of the string
            IBAN = Mid(IBAN, 5) & Left(IBAN, 4)

            Dim I As String = ""
            Dim j As Integer
            For j = 1 To Len(IBAN)
                ' Letters expand to two digits each, so a leading "DE44" moved to the end becomes
                ' "131444".
                I = I & CStr(BerechneLngFromChar(Mid(IBAN, j, 1)))
            Next
            'I erwünscht 1 nachher, also: Mod 97 = 1
            If Mod97(I) = 1 Then
                'Match
                e_IsValidIBAN = 1
            Else
                'NOK
                e_IsValidIBAN = -1
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reduces an arbitrarily long digit string mod 97 without overflowing Long: the first nine
    ''' digits are reduced, the remainder is put in front of the rest, and the shorter string
    ''' recurses. For "1234567890", 123456789 mod 97 = 39, then "390" mod 97 = 2, which equals
    ''' 1234567890 mod 97. Empty or non-digit text makes CLng throw.
    ''' </summary>
    Private Function Mod97(ByVal sZahl As String) As Long
        Try
            Dim Modul As Long = 0
            Modul = CLng(Left(sZahl, 9)) Mod 97
            If Len(sZahl) > 9 Then
                Dim TeilString As String = CStr(Modul) & Mid(sZahl, 10)
                Return Mod97(TeilString)
            End If
            Return Modul
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Accepts "000-0000000-00" or twelve digits as the whole string and removes dashes in the
    ''' caller's ByRef variable. It then checks that the first ten digits mod 97, with 0 read as 97,
    ''' equal the last two. For "000-0000097-97", 97 mod 97 is 0, read as 97, which matches "97".
    ''' </summary>
    Public Function IsBelgiumBankAccount(ByRef BankAccountString As String) As Boolean
        Try
            'Controle op formaat 000-0000000-00 of 000000000000
            If Not e_RegExpMatchStringNoCase("([0-9]{3}[-][0-9]{7}[-][0-9]{2})|([0-9]{12})", BankAccountString) Then
                Return False
            End If


            'Bestanddelen splitsen
            BankAccountString = Replace(BankAccountString, "-", "")
            Dim Part1 As String = Left(BankAccountString, 10)
            Dim Part2 As String = Right(BankAccountString, 2)


            'berekening modulus
            Dim ModulZahl As Long = Mod97(Part1)
            Dim CheckNr As Long = CLng(Part2)
            If ModulZahl = 0 Then ModulZahl = 97


            'vergelijking resultaat berekening met checksumnummer
            If ModulZahl = CheckNr Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function IsFrenchBankAccount(ByRef BankAccountString As String) As Boolean
        '***********************************************************************************************
        'Inhalt:        Prüft, ob BankAccountString eine gültige französische Kontonummer ist
        '
        'Input:
        'BankAccountString  Die zu prüfende Kontonummer
        '
        'Output:
        'true/false     je nachdem
        '
        'Kommentar:     Struktur Kontonummer ist: Bankleitzahl (5st) Filialcode (5st) Kontonummer(11 st (zahlen und buchstaben)) Schlüssel (2st Prüfziffer)
        '***********************************************************************************************
        Try
            'Formatstring überprüfen
            If Not e_RegExpMatchStringNoCase("[0-9]{10}[0-9a-z]{11}[0-9]{2}", BankAccountString) Then
                Return False
            End If

            'Buchstaben in Ziffern umwandeln
            BankAccountString = Filter_ReplaceChars(BankAccountString, "A~1|J~1|B~2|K~2|S~2|C~3|L~3|T~3|D~4|M~4|U~4|E~5|N~5|V~5|F~6|O~6|W~6|G~7|P~7|X~7|H~8|Q~8|Y~8|I~9|R~9|Z~9")
            ' The "letter~digit" pairs map several letters to each digit; if any non-digit remains
            ' afterwards, this check returns False before Mod97. BankAccountString is ByRef, so
            ' the caller's variable keeps the converted text either way.
            If Not e_RegExpMatchStringNoCase("[0-9]{23}", BankAccountString) Then Return False

            ' The key is part of the 23-digit number, so the whole number must be divisible by 97.
            If Mod97(BankAccountString) = 0 Then Return True
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Gives the same remainder as Mod97 with the same nine-digit chunking; after the first chunk
    ''' it continues in Mod97.
    ''' </summary>
    Private Function FrenchMod97(ByVal sZahl As String) As Long
        Try
            Dim Modul As Long = 0
            Modul = CLng(Left(sZahl, 9)) Mod 97
            If Len(sZahl) > 9 Then
                Dim TeilString As String = CStr(Modul) & Mid(sZahl, 10)
                Return Mod97(TeilString)
            End If
            Return Modul
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

#End Region
End Module
End Namespace
