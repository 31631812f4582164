' Provides regex search, regex-driven value extraction and check-digit and format helpers for the
' SPCore rules. e_SearchRegExp and e_SearchRegExp2 go through e_CAT_SearchRexp on the CAT Regex
' class and cut the matched text out of the input. e_ProcessValueByFormatExp instead parses a
' "pattern~group~template" instruction and runs it in the CAT interpreter through
' tProcessValueByFormatExp. The e_PipedSubReg overloads split a "|"-separated list of parts and
' feed each "~" part through that path, with optional padding by AddCharsToFixLength. They then
' join the pieces with e_ConCatValue, either into a temporary region of the result or into a
' string. The ESR helpers normalize reference numbers and check the last digit against
' ESR_Modulo10.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore
Imports BRAROZO.X4D.CAT
Imports BRAROZO.X4D.SPCore

Namespace SPCore
Module modRE

    'replaces the amgibous RexExps provided by booster with CatRegExps
    'replaces missing booster library feature of same name


    Friend Function e_CAT_SearchRexp(ByVal App As Controller, _
                                       ByVal sRexp As String, _
                                       ByVal sTeststring As String, _
                                       ByRef aMatchIndices() As Integer, _
                                       ByVal fConfidence As Double, _
                                       ByVal bCaseSensitive As Boolean, _
                                       ByRef sMsg As String) As Boolean
        ' Finds the first match of sRexp in sTeststring and returns its 1-based, inclusive start
        ' and end in aMatchIndices. A hit counts only if its Deviation stays within the limit
        ' derived from fConfidence. Returns False and leaves aMatchIndices untouched when nothing
        ' qualifies.
        Dim oCatRE As RegularExpressions.Regex
        Dim oMatches As RegularExpressions.MatchCollection
        Dim oOptions As RegularExpressions.Options
        Dim bRexFound As Boolean
        Dim oMatchGroup As RegularExpressions.Group
        Dim iMaxDev As Double

        bRexFound = False

        'this is the hack version:
        sRexp = ".*(" & sRexp & ").*"

        'hack part 2:
        'workaround for this CAT bug:
        'System.ArgumentException: regions exceed the length of the string; 
        'parameters: region alignment.
        '  at System.Text.RegularExpressions.RegexCharClass.InitializeByteClass(
        '  Int64 lowAlignRegion, Int64 highAlignRegion)
        sTeststring = Replace(sTeststring, "\", "\\")
        sTeststring = Replace(sTeststring, "{", "\{")
        sTeststring = Replace(sTeststring, "}", "\}")


        oOptions = New RegularExpressions.Options
        oOptions.Boundaries.WholeInput = True
        ' The matcher's own deviation limit is opened fully, so the caller's limit applied to the
        ' group below is what decides.
        oOptions.MaxDeviation.Total = Int32.MaxValue
        ' IgnoreCase is simply the inverse of bCaseSensitive.
        oOptions.IgnoreCase = Not bCaseSensitive
        oCatRE = New RegularExpressions.Regex()

        oMatches = oCatRE.Matches(sTeststring, sRexp, oOptions)
        If oMatches.Count > 0 Then
            ' Groups(0) is the whole wrapped match, so a second group is needed to reach the
            ' caller's pattern.
            If oMatches(0).Groups.Count > 1 Then
                oMatchGroup = oMatches(0).Groups(1)
                ' The allowed deviation is the part of the group length not covered by
                ' fConfidence, truncated by Int. Length 10 at confidence 0.8 gives Int(10 - 8) =
                ' 2. The callers here pass 100/100 = 1.0, which gives 0, so only exact hits pass.
                iMaxDev = Int(oMatchGroup.Length - (oMatchGroup.Length * fConfidence))
                If oMatchGroup.Deviation <= iMaxDev Then
                    ReDim aMatchIndices(1)
                    ' The indices are 1-based and inclusive for Mid. Index 3 with Length 4 gives
                    ' (4, 7), and callers take Mid(text, 4, 7 - 4 + 1), which is 4 characters.
                    aMatchIndices(0) = (oMatchGroup.Index + 1)
                    aMatchIndices(1) = (oMatchGroup.Index + oMatchGroup.Length)
                    bRexFound = True
                End If
            End If
        End If

        Return bRexFound
    End Function


    Friend Function e_ProcessValueByFormatExp(ByVal App As Controller, _
                                             ByVal Instruction As String, _
                                             ByVal InputValue As String, _
                                             ByRef OutputValue As String, _
                                             ByVal bReplaceIfFailed As Boolean, _
                                             ByVal ReplaceText As String, _
                                             ByVal bCountOuterBrackets As Boolean, _
                                             ByRef sError As String) As Boolean
        ' Runs an instruction through tProcessValueByFormatExp and always leaves OutputValue set:
        ' to the extracted text on success, otherwise to ReplaceText or to the unchanged input.
        Dim bRetval As Boolean
        Try
            '@ ^(Text|Wortart): *([^;]*)(;*.*)$~ ~2~3
            bRetval = tProcessValueByFormatExp(App, Instruction, True, InputValue, OutputValue, bCountOuterBrackets, sError)
            If bRetval Then
                Return True
            Else
                ' Whatever tProcessValueByFormatExp wrote to OutputValue is discarded on failure.
                If bReplaceIfFailed Then
                    OutputValue = ReplaceText
                Else
                    OutputValue = InputValue
                End If
                Return False
            End If

        Catch ex As Exception
            ' The exception is rethrown as ApplicationException with the original as inner
            ' exception. When the original itself wraps another exception, its stack trace is
            ' appended to the message. Most methods in this module end with this same block.
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function e_SearchRegExp(ByVal App As Controller, ByVal Instruction As String, _
                                   ByVal InputValue As String, ByRef OutputValue As String, _
                                   ByVal bReplaceIfFailed As Boolean, ByVal ReplaceText As String _
                                   ) As Boolean
        ' Extracts the part of InputValue matched by Instruction, ignoring case. On no match it
        ' returns False and sets OutputValue to ReplaceText or to the input.
        Dim iMatchIndizes() As Integer
        Dim sMsg As String
        Dim bRexFound As Boolean
        Try

            ' Starts empty and is only filled, with two elements, when a hit is found; that is the
            ' only case in which it is read.
            iMatchIndizes = New Integer(-1) {}
            sMsg = ""
            ' Confidence 100/100 = 1.0 means a zero allowed deviation, so only an exact hit of the
            ' instruction counts.
            bRexFound = e_CAT_SearchRexp(App, Instruction, InputValue, iMatchIndizes, _
                    CDbl(100) / 100, False, sMsg)
            If bRexFound Then
                ' For indices (4, 7) this takes 7 - 4 + 1 = 4 characters starting at position 4.
                OutputValue = Mid(InputValue, iMatchIndizes(0), iMatchIndizes(1) - iMatchIndizes(0) + 1)
                e_SearchRegExp = True
                Exit Function
            Else
                If bReplaceIfFailed Then
                    OutputValue = ReplaceText
                Else
                    OutputValue = InputValue
                End If
                e_SearchRegExp = False
                Exit Function

            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function e_SearchRegExp2(ByVal App As Controller, ByVal Instruction As String, _
                                    ByVal InputValue As String, ByRef OutputValue As String, _
                                    ByVal bReplaceIfFailed As Boolean, ByVal ReplaceText As String, _
                                    ByVal CaseSensitive As Boolean) As Boolean
        Dim iMatchIndizes() As Integer
        Dim sMsg As String
        Dim bRexFound As Boolean

        Try
            ' Preset to False because the no-match branch falls out of the Try without assigning a
            ' result.
            e_SearchRegExp2 = False

            iMatchIndizes = New Integer(-1) {}
            sMsg = ""
            ' Same call as e_SearchRegExp, except that case sensitivity comes from CaseSensitive.
            bRexFound = e_CAT_SearchRexp(App, Instruction, InputValue, iMatchIndizes, _
                    CDbl(100) / 100, CaseSensitive, sMsg)
            If bRexFound Then
                e_SearchRegExp2 = True
                OutputValue = Mid(InputValue, iMatchIndizes(0), iMatchIndizes(1) - iMatchIndizes(0) + 1)
                Exit Function
            Else
                If bReplaceIfFailed Then
                    OutputValue = ReplaceText
                Else
                    OutputValue = InputValue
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


    Friend Function e_RegExpMatchStringNoCase(ByVal sRegExp As String, ByVal sTeststring As String) As Boolean
        ' Tests whether the whole of sTeststring matches sRegExp, ignoring case.
        Try
            ' A Nothing test string returns False before any regex is built.
            If IsNothing(sTeststring) Then Return False
            ' The anchors and the group force a whole-string match, so "[0-9]{9}" accepts
            ' "123456789" but not "1234567890". The group keeps an alternation such as "a|b" from
            ' being anchored on one side only. Passing False as bCaseSensitive makes letters match
            ' in either case.
            e_RegExpMatchStringNoCase = VBS_MatchRegExp("^(" & sRegExp & ")$", sTeststring, False)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try

    End Function
    Private Function VBS_MatchRegExp( _
        ByVal sPattern As String, _
        ByVal sValue As String, _
        ByVal bCaseSensitive As Boolean _
        ) _
        As Boolean

        '--- "Normaler" regulärer Ausdruck (VBScript-Regex)
        ':Funktionsversion 1.0.0@2002-10-08

        Dim oRE As System.Text.RegularExpressions.Regex

        ' A new .NET Regex is built on each call. An invalid pattern throws from the constructor
        ' and is wrapped below.
        Try
            VBS_MatchRegExp = False

            If bCaseSensitive Then
                oRE = New System.Text.RegularExpressions.Regex(sPattern)
            Else
                oRE = New System.Text.RegularExpressions.Regex(sPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            End If

            ' IsMatch finds a match anywhere in sValue, so a caller that needs the whole value
            ' must anchor the pattern, as e_RegExpMatchStringNoCase does.
            VBS_MatchRegExp = oRE.IsMatch(sValue)

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function e_OuterBracketCounterCorrector(ByVal sRegExp As String, ByVal iLogigOuterTarget As Integer, _
                                                   ByRef iRealOuterTarget As Integer) As Boolean
        ' Translates a group number that counts only top-level bracket pairs into the real group
        ' number, which counts every "(" in order. iRealOuterTarget starts as the logical number
        ' and changes only when the scan finds that top-level group. Target 1, short patterns, and
        ' patterns not starting with "(" and ending in ")" or "?" pass through unchanged. Returns
        ' True when the scan ends at depth 1; the caller here ignores the return value.
        Try
            e_OuterBracketCounterCorrector = False
            iRealOuterTarget = iLogigOuterTarget
            ' No correction is needed for target 1, because the first top-level group of a pattern
            ' starting with "(" is always real group 1.
            If (iLogigOuterTarget >= 2 And Len(sRegExp) > 2) Then
                If (Left(sRegExp, 1) = "(" And (Right(sRegExp, 1) = ")" Or Right(sRegExp, 1) = "?")) Then
                    Dim bracketopentagcount As Integer
                    Dim logicrealgrouptagcount As Integer
                    Dim logicouterbrackethits As Integer


                    ' All three counters start at 1 for the leading "(", which the loop skips by
                    ' starting at position 2. The last character is not scanned either.
                    bracketopentagcount = 1
                    logicrealgrouptagcount = 1
                    logicouterbrackethits = 1
                    Dim i As Integer
                    For i = 2 To Len(sRegExp) - 1
                        Select Case Mid(sRegExp, i, 1)
                            Case "("
                                logicrealgrouptagcount = logicrealgrouptagcount + 1
                                bracketopentagcount = bracketopentagcount + 1
                                ' A depth of 1 right after an opening bracket means all earlier
                                ' groups have closed, so this "(" opens a new top-level group.
                                ' Trace "(a(b))(c)" with target 2: the "(" at 3 makes real 2 and
                                ' depth 2, the two ")" drop depth to 0, and the "(" at 7 makes
                                ' real 3 and depth 1. That is the second top-level hit, so the
                                ' result is 3.
                                If bracketopentagcount = 1 Then
                                    logicouterbrackethits = logicouterbrackethits + 1
                                    If iLogigOuterTarget = logicouterbrackethits Then
                                        iRealOuterTarget = logicrealgrouptagcount
                                        Exit For
                                    End If
                                End If
                            Case ")"
                                bracketopentagcount = bracketopentagcount - 1
                        End Select
                    Next
                    ' After the early Exit For the depth is 1, so a found target always returns
                    ' True.
                    If bracketopentagcount = 1 Then
                        Return True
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


    Private Function tProcessValueByFormatExp(ByVal App As Controller, _
                        ByVal RegExpOp As String, ByVal NoCase As Boolean, _
                         ByVal Value As String, ByRef OutVal As String, _
                         ByVal bCountOuterBrackets As Boolean, ByRef sErrorMsg As String) As Boolean

        Const CAT_MIN_VERSION_NEEDED = "1.1.3-17"
        ' Runs one instruction in the CAT interpreter. It parses pattern, group and template,
        ' translates the group number if asked, checks the interpreter version, defines a named
        ' regex object, matches the value and cuts the chosen group's span out of it. Returns True
        ' only when that span was found. Interpreter errors go to sErrorMsg, while an unsupported
        ' version throws.
        Dim ReOp As String
        Dim ReTarget As Integer
        Dim ReReplace As String

        Dim RexID As String
        Dim ClauseList1() As String
        Dim ClauseList2() As String
        Dim ClauseList3() As String
        Dim RexCmd As String

        ' Every call uses this one object name, so the object is created and redefined before each
        ' match.
        Const sRXP_ID As String = "XBooster"
        Dim sWhichMatch() As String


        'pattern= ^(Text|Wortart): *([^;]*)(;*.*)$
        Try

            sErrorMsg = ""
            tProcessValueByFormatExp = False
            Dim sReplace As String
            sReplace = ""


            ' An empty instruction copies the input but still returns False, so
            ' e_ProcessValueByFormatExp then overwrites OutputValue with ReplaceText or the input.
            If (Len(RegExpOp) = 0) Then 'no RegExp at all
                'just set a oRegion.Value.Text value
                OutVal = Value
                Exit Function
            End If

            ' Splits on "~": "(\d+)-(\d+)~2~<^>" gives the pattern "(\d+)-(\d+)", group 2 and the
            ' template "<^>". Without "~" the whole text is the pattern and group 1 is used, while
            ' three or more "~" are rejected. A "~" inside the pattern is split here too, and a
            ' non-numeric group part makes CInt throw.
            ClauseList1 = CType(RegExpOp, String).Split("~")
            If UBound(ClauseList1) = 0 Then
                ReOp = RegExpOp ' already expected RegExp-Syntax
                ReTarget = 1
                ReReplace = ""
            ElseIf UBound(ClauseList1) = 1 Then
                ReOp = ClauseList1(0)
                ReTarget = CInt(ClauseList1(1))
                ReReplace = ""
            ElseIf UBound(ClauseList1) = 2 Then
                ReOp = ClauseList1(0)
                ReTarget = CInt(ClauseList1(1))
                ReReplace = ClauseList1(2)
            Else 'invalid RegExp-Syntax
                sErrorMsg = "invalid FormatRegExp: " & RegExpOp
                Exit Function
            End If

            Dim iCorectedRealGroup As Integer
            iCorectedRealGroup = 0
            ' iCorectedRealGroup is preset by the corrector to the given number, so a number it
            ' cannot translate stays as given.
            If bCountOuterBrackets Then
                e_OuterBracketCounterCorrector(ReOp, ReTarget, iCorectedRealGroup)
                ReTarget = iCorectedRealGroup
            End If



            Dim Interp As Zendelor.AddIn.DCAT.Interpreter
            Interp = App.Utilities.CATInterpreter


            'Create a RexpObject
            '1) CalculateNeedlOptionsFromInstructionStringArgs
            If (Interp.Eval("cat_version >= " & CAT_MIN_VERSION_NEEDED) <> 0) Then
                sErrorMsg = "gCatInterp Error: " & Interp.Result
                Exit Function
            End If
            Dim tmpCatVerIs As String
            tmpCatVerIs = Interp.Result

            RexID = sRXP_ID

            ' Errors from create and define are only recorded, and the method exits once both have
            ' run. A define error overwrites the create message.
            If Interp.Eval("cat_create rexp " & RexID) <> 0 Then
                sErrorMsg = "gCatInterp Error: " & Interp.Result & _
                        " re=" & RexID & _
                        " RegExp=" & ReOp
            End If

            If Interp.Apply(RexID, New String() {"define", ReOp}) <> 0 Then
                sErrorMsg = "gCatInterp Error: " & Interp.Result & _
                        " re=" & RexID & _
                        " RegExp=" & ReOp
            End If

            If sErrorMsg <> "" Then
                Exit Function
            End If


            ' Only a version result of "1" builds the match call, where -subexpr selects group
            ' ReTarget and -nocase follows NoCase. Any other result throws instead of returning
            ' False, so the caller sees an exception.
            If tmpCatVerIs = "1" Then
                If NoCase Then
                    sWhichMatch = New String() {"match", Value, "-correction", "0", "-firsterror", "0", "-nocase", "1", "-subexpr", CType(ReTarget, String)}
                Else
                    sWhichMatch = New String() {"match", Value, "-correction", "0", "-firsterror", "0", "-nocase", "0", "-subexpr", CType(ReTarget, String)}
                End If
            Else 'We need at least catLibVer 1.1.3-17 to replace
                'whole substring AND return the old values!
                'with version < 1.1.3-17 only replacement tp
                'whole sub-string is possible => - To change from
                '[CERN000000000-01]{{"hamburg";"berlin"} KG } to
                '[CERN000000000-01]{"hamburg"} KG
                'is not possible.
                'As we have no plans to support version<1.1.3-17:
                'End if here!:
                Throw New ApplicationException("DCat version does not support NoCase flag in RegExp objects! Please update...")
            End If


            ' Zero from Apply only means the call ran. The code expects a nested list: a first
            ' element of 0 for a match, then a two-item list whose second item is a list of span
            ' text and status, with status 0 for a usable span.
            If Interp.Apply(RexID, sWhichMatch) = 0 Then
                'The regular expression ran well, but did match
                'Value or not?
                ClauseList1 = Interp.SplitList(Interp.Result)
                If CInt(ClauseList1.GetValue(0)) = 0 Then
                    'RegExp did match Value. GetFirstIndex/Length of Submatch Nr. ReTarget
                    If UBound(ClauseList1) = 1 Then
                        RexCmd = ClauseList1(1)
                        ClauseList2 = Interp.SplitList(CType(RexCmd, String))
                        If UBound(ClauseList2) = 1 Then
                            RexCmd = ClauseList2(1)
                            ClauseList3 = Interp.SplitList(CType(RexCmd, String))
                            If CInt(ClauseList3(1)) = 0 Then
                                'keep it simple! As the regexp already contains forward
                                'references, we just check a match of the complete RegExp:
                                '---------------------
                                RexCmd = ClauseList3(0)
                                ' The span text is "start end" with a 0-based start and an
                                ' exclusive end, so "3 7" gives Mid(Value, 4, 4), which is
                                ' characters 4 to 7. The template then replaces every "^" with
                                ' that text: "<^>" applied to "42" gives "<42>".
                                ClauseList1 = CStr(RexCmd).Split(" ")
                                If UBound(ClauseList1) = 1 Then
                                    'RegExp has matched
                                    sReplace = CType(Mid(Value, CInt(ClauseList1(0)) + 1, CInt(ClauseList1(1)) - CInt(ClauseList1(0))), String)
                                    If Len(ReReplace) > 0 Then
                                        sReplace = Replace(ReReplace, "^", sReplace)
                                    End If
                                    tProcessValueByFormatExp = True
                                End If
                            End If
                        End If
                    End If
                End If
            Else
                sErrorMsg = "CatInterp error: " & Interp.Result
                Exit Function
            End If

            ' Reached also when nothing matched; OutVal then gets sReplace's initial value and the
            ' function returns False. The interpreter-error paths exit earlier and leave OutVal
            ' untouched.
            OutVal = sReplace
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function


    Friend Function e_PipedSubReg(ByVal App As Controller, ByVal oResult As Zendelor.AddIn.DRID.RID, ByVal oRegion As Zendelor.AddIn.DRID.Field, _
        ByVal oTargetRegion As Zendelor.AddIn.DRID.Field, ByVal Mode As Integer, ByVal Instruction As String, _
        ByVal Comment As String, ByVal LastUser As String, ByVal SecondInstruction As String, ByVal TransferResultIfAllFailed As Boolean) _
    As Boolean

        ' Builds a target region's text from several extractions of oRegion's text. Each "~" part
        ' of SecondInstruction is appended to Instruction, which supplies the pattern, and run
        ' through e_ProcessValueByFormatExp. Each "@" part contributes its remaining text
        ' literally. Parts shorter than two characters or starting with anything else are skipped.
        ' The pieces are joined without a separator in a temporary region, which is assigned to
        ' oTargetRegion. Returns True when at least one extraction matched.
        Dim sFunctionName As String
        Dim sNewValuePart As String
        Dim sErrorMsg As String
        Dim bAtLeastOneRegExpHasMatched As Boolean
        Dim oZZZTmpPipedSubRegRegion As Zendelor.AddIn.DRID.Field

        Try

            sFunctionName = "PipedSubReg"
            sNewValuePart = ""
            sErrorMsg = ""

            bAtLeastOneRegExpHasMatched = False
            ' Holds the joined pieces; the Finally block removes it by this same name.
            oZZZTmpPipedSubRegRegion = oResult.Regions.Create("ZZZZZZZTmpPipedSubRegRegion", Zendelor.AddIn.DRID.ERegionType.REG_ALPHA).ToField


            Dim ReObjects() As String
            ' Without "|" the whole instruction is one part, so the loop always has at least one
            ' entry.
            If InStr(SecondInstruction, "|") > 0 Then
                ReObjects = Split(SecondInstruction, "|")
            Else
                ReObjects = New String() {SecondInstruction}
            End If

            If UBound(ReObjects) >= 0 Then
                Dim sValueToScan As String
                sValueToScan = oRegion.Value.Text

                'ensure lower bound equals 0 (lower bound should equal 0 - but
                'calling for safety reasons)
                Dim iObj As Integer
                For iObj = LBound(ReObjects) To UBound(ReObjects)
                    Dim sReOp As String
                    sReOp = ReObjects(iObj)
                    ' The part must begin with "~": Instruction "(\d+)/(\d+)" with part "~2" gives
                    ' the instruction "(\d+)/(\d+)~2".
                    If Len(sReOp) >= 2 And InStr(sReOp, "~") = 1 Then
                        Dim iNumOfZerosToAdd As Integer
                        Dim sCharToAdd As String
                        sCharToAdd = "0"
                        Dim sAutoAddon As String
                        sAutoAddon = ""
                        iNumOfZerosToAdd = 0
                        ' Optional fill spec "(n,c)" after the first character. "~2(3,0)" gives
                        ' sAutoAddon "3,0", length 3, fill "0" and the part "~2", so a result "7"
                        ' becomes "007". The spec is only parsed and cut out when it contains a
                        ' comma.
                        If InStr(sReOp, "(") > 1 And InStr(sReOp, "(") < InStr(sReOp, ")") Then 'do we have a read this like "?autoadd=(3,0)" (auto-add 3 zeros if string is shorter than 3)
                            'cut part between brackets and check for comma
                            sAutoAddon = Mid(sReOp, InStr(sReOp, "(") + 1, InStr(sReOp, ")") - 1 - InStr(sReOp, "("))
                            If InStr(sAutoAddon, ",") > 0 Then
                                iNumOfZerosToAdd = CInt(Left(sAutoAddon, InStr(sAutoAddon, ",") - 1))
                                sCharToAdd = Mid(sAutoAddon, InStr(sAutoAddon, ",") + 1, Len(sAutoAddon))
                                ' The fill spec is cut from the part, so it reaches neither the group number nor the template.
                                sReOp = Left(sReOp, InStr(sReOp, "(") - 1) & Mid(sReOp, InStr(sReOp, ")") + 1)
                            End If
                        End If

                        ' Mode 133 turns on outer-bracket counting. A failed extraction yields "@"
                        ' as its piece, because ReplaceText is "@" with bReplaceIfFailed True, so
                        ' a failed part still adds one character.
                        If e_ProcessValueByFormatExp(App, Instruction & sReOp, sValueToScan, sNewValuePart, True, _
                                                        "@", (Mode = 133), sErrorMsg) Then
                            bAtLeastOneRegExpHasMatched = True
                        End If

                        ' Padding also applies to the "@" of a failed part: with the spec (3,0) it
                        ' becomes "00@".
                        If sAutoAddon <> "" Then
                            sNewValuePart = AddCharsToFixLength(sNewValuePart, iNumOfZerosToAdd, sCharToAdd)
                        End If

                        ' e_ConCatValue assigns oRegion to the temporary region on every piece
                        ' before setting the text, so the temporary region carries oRegion's
                        ' properties and SheetIndex.
                        e_ConCatValue(oRegion, oZZZTmpPipedSubRegRegion, sNewValuePart, True, "")

                        ' sErrorMsg comes back ByRef from the extraction and is logged with
                        ' LogItEveryTime True, so it is written even when debug mode is off.
                        If sErrorMsg <> "" Then
                            LogMessage(App, sFunctionName, "Booster: " & oRegion.Name & " could not be transformed with " & Instruction _
                                    & ". Error was :" & sErrorMsg, True, ELogMsgCategory.e_LOGTYPE_ERR)
                        End If
                    ElseIf Len(sReOp) >= 2 And InStr(sReOp, "@") = 1 Then
                        'value to take explizit (no region fetch):
                        e_ConCatValue(oRegion, oZZZTmpPipedSubRegRegion, Right(sReOp, Len(sReOp) - 1), True, "")
                    End If
                Next 'to evaluate all RegExps for value given

                ' Without TransferResultIfAllFailed the target is written only if some part
                ' matched. With it, the target always receives the joined text, even an all-"@"
                ' one.
                If Not TransferResultIfAllFailed Then
                    If bAtLeastOneRegExpHasMatched Then
                        oTargetRegion.AssignEx(oZZZTmpPipedSubRegRegion)
                    End If
                Else 'in all other cases just do the assignment
                    oTargetRegion.AssignEx(oZZZTmpPipedSubRegRegion)
                End If
            End If

            Return bAtLeastOneRegExpHasMatched

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        Finally
            ' Runs on success and on error. A failure while removing is swallowed, so it cannot
            ' replace an exception already propagating from the Try.
            Try
                If oResult.Regions.ItemExists("ZZZZZZZTmpPipedSubRegRegion") Then
                    oResult.Regions.Remove("ZZZZZZZTmpPipedSubRegRegion")
                End If
            Catch ex As Exception

            End Try
        End Try
    End Function

    Friend Function e_PipedSubReg(ByVal App As Controller, ByVal RegionValue As String, ByRef TargetValue As String, ByVal Mode As Integer, ByVal Instruction As String, _
    ByVal Comment As String, ByVal LastUser As String, ByVal SecondInstruction As String) _
    As Boolean

        ' String counterpart of the region overload, with the same parsing of parts, fill spec and
        ' "@". The pieces are concatenated into TargetValue, which is cleared first and is
        ' therefore always written. Nothing is logged, and True is returned unless an exception
        ' escapes.
        Dim sFunctionName As String
        Dim sNewValuePart As String
        Dim sErrorMsg As String

        Try

            sFunctionName = "PipedSubReg"
            sNewValuePart = ""
            sErrorMsg = ""


            Dim ReObjects() As String
            If InStr(SecondInstruction, "|") > 0 Then
                ReObjects = Split(SecondInstruction, "|")
            Else
                ReObjects = New String() {SecondInstruction}
            End If

            If UBound(ReObjects) >= 0 Then
                Dim sValueToScan As String
                sValueToScan = RegionValue

                ' Cleared so that text passed in by the caller does not prefix the joined pieces.
                TargetValue = ""
                'ensure lower bound equals 0 (lower bound should equal 0 - but
                'calling for safety reasons)
                Dim iObj As Integer
                For iObj = LBound(ReObjects) To UBound(ReObjects)
                    Dim sReOp As String
                    sReOp = ReObjects(iObj)
                    If Len(sReOp) >= 2 And InStr(sReOp, "~") = 1 Then
                        Dim iNumOfZerosToAdd As Integer
                        Dim sCharToAdd As String
                        sCharToAdd = "0"
                        Dim sAutoAddon As String
                        sAutoAddon = ""
                        iNumOfZerosToAdd = 0
                        If InStr(sReOp, "(") > 1 And InStr(sReOp, "(") < InStr(sReOp, ")") Then 'do we have a read this like "?autoadd=(3,0)" (auto-add 3 zeros if string is shorter than 3)
                            'cut part between brackets and check for comma
                            sAutoAddon = Mid(sReOp, InStr(sReOp, "(") + 1, InStr(sReOp, ")") - 1 - InStr(sReOp, "("))
                            If InStr(sAutoAddon, ",") > 0 Then
                                iNumOfZerosToAdd = CInt(Left(sAutoAddon, InStr(sAutoAddon, ",") - 1))
                                sCharToAdd = Mid(sAutoAddon, InStr(sAutoAddon, ",") + 1, Len(sAutoAddon))
                                ' The fill spec is cut from the part, so it reaches neither the group number nor the template.
                                sReOp = Left(sReOp, InStr(sReOp, "(") - 1) & Mid(sReOp, InStr(sReOp, ")") + 1)
                            End If
                        End If

                        ' The result is ignored; a failed part still adds "@" as its piece.
                        e_ProcessValueByFormatExp(App, Instruction & sReOp, sValueToScan, sNewValuePart, True, _
                                                        "@", (Mode = 133), sErrorMsg)

                        If sAutoAddon <> "" Then
                            sNewValuePart = AddCharsToFixLength(sNewValuePart, iNumOfZerosToAdd, sCharToAdd)
                        End If

                        ' RegionValue is passed as the source, but the string overload of
                        ' e_ConCatValue never reads it.
                        e_ConCatValue(RegionValue, TargetValue, sNewValuePart, True, "")

                    ElseIf Len(sReOp) >= 2 And InStr(sReOp, "@") = 1 Then
                        'value to take explizit (no region fetch):
                        e_ConCatValue(RegionValue, TargetValue, Right(sReOp, Len(sReOp) - 1), True, "")
                    End If
                Next 'to evaluate all RegExps for value given
            End If

            Return True

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try

    End Function

    Friend Function AddCharsToFixLength(ByRef Value As String, ByVal MaxChars As Integer, ByVal FillChar As String) As String
        ' Left-pads by prefixing FillChar until the length reaches MaxChars, so ("7", 3, "0")
        ' gives "007" and a longer value comes back unchanged. A multi-character fill can
        ' overshoot: ("7", 4, "ab") gives "abab7". Value is ByRef, so the caller's variable is
        ' padded as well. An empty FillChar skips the loop, since prefixing it would never change
        ' the length.
        Try

            If FillChar <> "" Then
                Do While Len(Value) < MaxChars
                    Value = FillChar & Value
                Loop
            End If

            Return Value

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function e_ConCatValue(ByVal oSourceRegion As Zendelor.AddIn.DRID.Field, ByVal oTargetRegion As Zendelor.AddIn.DRID.Field, _
        ByVal NewValue As String, ByVal bConCatValues As Boolean, ByVal Seperator As String) As Boolean
        ' Sets oTargetRegion's text after calling Assign from oSourceRegion and copying its
        ' SheetIndex. With bConCatValues the old text is read before Assign, so the result is the
        ' target's prior text, then Seperator, then NewValue; without it the text is replaced.
        ' Returns True unless an exception is rethrown.
        e_ConCatValue = False
        Try
            If bConCatValues Then
                Dim OldValue As String
                OldValue = oTargetRegion.Value.Text
                oTargetRegion.Assign(oSourceRegion)
                oTargetRegion.SheetIndex = oSourceRegion.SheetIndex
                oTargetRegion.Value.Text = OldValue & Seperator & NewValue
            Else
                oTargetRegion.Assign(oSourceRegion)
                oTargetRegion.SheetIndex = oSourceRegion.SheetIndex
                oTargetRegion.Value.Text = NewValue
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try

        e_ConCatValue = True
    End Function

    Friend Function e_ConCatValue(ByVal SourceValue As String, ByRef TargetValue As String, _
                                  ByVal NewValue As String, ByVal bConCatValues As Boolean, ByVal Seperator As String) As Boolean
        ' Appends NewValue after Seperator to TargetValue, or replaces it when bConCatValues is
        ' False. SourceValue is not read.
        e_ConCatValue = False
        Try
            If bConCatValues Then
                Dim OldValue As String
                OldValue = TargetValue
                TargetValue = OldValue & Seperator & NewValue
            Else
                TargetValue = NewValue
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try

        e_ConCatValue = True
    End Function


    Private Function e_IsValidESR(ByRef ESR As String) As Integer

        ' Returns 1 when a nine-digit number's last digit equals ESR_Modulo10 of the first eight,
        ' and -1 otherwise. ESR is ByRef, so the caller's variable keeps the filtered text and, on
        ' the nine-digit path, loses its check digit.
        Try
            Dim lSolution As Long
            lSolution = 0

            'ESR:
            'YYYYYYYYX mit
            ' Y[0..9]=Referenznummer
            ' X[0..9]=Pruefziffer

            'filtere alle Noise-Character aus 'ESR'
            ESR = Filter_DustChars(ESR, "-")

            'akzeptiere ESR=YYYYYYYYX
            If e_RegExpMatchStringNoCase("[0-9]{9}", ESR) Then
                Dim sDigit As String
                Dim lDigit As Long
                ' "123456789" is split into the body "12345678" and the check digit "9".
                sDigit = Right(ESR, 1)
                ESR = Left(ESR, Len(ESR) - 1)
                Try
                    lDigit = CLng(sDigit)
                Catch ex As Exception
                    Return -1
                End Try
                ' ESR_Modulo10 returns -1 for input it rejects, which never equals a digit, so
                ' such input also yields -1 here.
                If (ESR_Modulo10(ESR) = lDigit) Then
                    Return 1
                Else
                    Return -1
                End If
            End If
            Return -1

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Function ESR_FormatESRNummer(ByVal sESRin As String, ByRef sESRout As String) As Boolean
        ' Normalizes an ESR participant number to the form "xx-xxxxxx-x" after mapping look-alike
        ' letters with Filter_ReplaceChars ("IiloOQC" against "1110000"). Text containing ">" is
        ' cut into 2, 6 and last characters, and text with exactly two "-" is trimmed per part.
        ' Other text with "-" is cut into 2 characters, a middle padded or cut to 6, and the last
        ' character, and text with neither mark is returned as mapped. Returns True whenever no
        ' exception occurs.
        Dim sEin As String
        Try
            sEin = modBooster.Filter_ReplaceChars(sESRin, "IiloOQC", "1110000") 'Zulaessige Ersatzmassnahmen

            ESR_FormatESRNummer = False ' Keine Ahnung

            If InStr(sEin, ">") > 0 Then 'Filter alle Nutzdaten
                Dim sTMP As String
                Dim asErgebnis() As String
                sTMP = modBooster.Filter_DustChars(sEin, " .>:'")
                ReDim asErgebnis(-1)
                ReDim asErgebnis(0 To 2)
                'Nach ITU werden nur 6 Stellen unterstuetzt
                asErgebnis(0) = Left(sTMP, 2) ' Inlandscode
                asErgebnis(1) = Mid(sTMP, 3, 6) ' Referenz - UNGEPRUEFT
                asErgebnis(2) = Right(sTMP, 1) ' Modulo10-Pruefziffer
                sESRout = asErgebnis(0) & "-" & asErgebnis(1) & "-" & asErgebnis(2)
            ElseIf InStr(sEin, "-") > 0 Then 'Filter alle Nutzdaten
                Dim sTMP As String
                Dim asErgebnis() As String
                asErgebnis = Split(sEin, "-")
                If UBound(asErgebnis) = 2 Then
                    asErgebnis(0) = Trim(asErgebnis(0))
                    asErgebnis(1) = Trim(asErgebnis(1))
                    asErgebnis(2) = Trim(asErgebnis(2))
                    sESRout = asErgebnis(0) & "-" & asErgebnis(1) & "-" & asErgebnis(2)
                Else
                    sTMP = modBooster.Filter_DustChars(sEin, " -.>:'")
                    ReDim asErgebnis(-1)
                    ReDim asErgebnis(0 To 2)
                    asErgebnis(0) = Left(sTMP, 2) ' Inlandscode
                    ' The middle runs from character 3 to the second-to-last one, padded left with
                    ' zeros and cut to its rightmost 6: "0112345" gives "01", "001234" and "5".
                    ' Filtered text shorter than 3 characters gives Mid a negative length, which
                    ' throws.
                    asErgebnis(1) = Right("000000" & Mid(sTMP, 3, Len(sTMP) - 3), 6) ' Referenz - UNGEPRUEFT
                    asErgebnis(2) = Right(sTMP, 1) ' Modulo10-Pruefziffer
                    sESRout = asErgebnis(0) & "-" & asErgebnis(1) & "-" & asErgebnis(2)
                End If
            Else
                sESRout = sEin
            End If

            ESR_FormatESRNummer = True

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Function ESR_FormatESRReferenz(ByVal sESRReferenzin As String, _
                                           ByRef sESRReferenzout As String) As Boolean
        ' Extracts a reference number and returns True only when the result is 27 or 16 characters
        ' long. The branch depends on the ">" and "+" marks in the input.
        Dim sEin As String

        Try
            'funktionswert zunaechst FALSE
            ESR_FormatESRReferenz = False
            If InStr(sESRReferenzin, ">") > 0 Then 'Filter alle Nutzdaten
                Dim asErgebnis() As String

                ' With three marks, "+" becomes ">" and the second field is taken: "X>REF+Y>"
                ' becomes "X>REF>Y>", which splits to "REF".
                If modBooster.CountOccurenceOfChars(sESRReferenzin, ">+") = 3 Then
                    sEin = modBooster.Filter_DustChars(sESRReferenzin, " .,:;'")
                    sEin = modBooster.Filter_ReplaceChars(sEin, "IiloOQC", "1110000") 'Zulaessige Ersatzmassnahmen
                    sEin = Replace(sEin, "+", ">")
                    asErgebnis = Split(sEin, ">")
                    sESRReferenzout = asErgebnis(1)
                ElseIf modBooster.CountOccurenceOfChars(sESRReferenzin, ">") = 1 And modBooster.CountOccurenceOfChars(sESRReferenzin, "+") = 1 _
                  And InStr(sESRReferenzin, "+") > InStr(sESRReferenzin, ">") Then
                    sEin = modBooster.Filter_DustChars(sESRReferenzin, " .,:;'")
                    sEin = Replace(sEin, "+", ">")
                    asErgebnis = Split(sEin, ">")
                    sESRReferenzout = asErgebnis(1)
                Else
                    sEin = modBooster.Filter_DustChars(sESRReferenzin, " .,:;'")
                    ' A ">" at position 14 ends a 13-character leading field, which is dropped.
                    ' When a "+" is present, the text up to and including it is kept, so the "+"
                    ' counts toward the 27 characters.
                    If Mid(sEin, 14, 1) = ">" Then sEin = Mid(sEin, 15)
                    If InStr(sEin, "+") > 0 Then
                        sEin = Left(sEin, InStr(sEin, "+"))
                        sESRReferenzout = Left(sEin, 27)
                    Else
                        sEin = modBooster.Filter_ReplaceChars(sEin, "IiloOQC", "1110000") 'Zulaessige Ersatzmassnahmen
                        sESRReferenzout = Left(sEin, 27)
                    End If
                End If

            Else
                ' Without ">", every mark is stripped and letters are mapped before the first 27
                ' characters are kept; a 16-character result also passes the length check below.
                sEin = modBooster.Filter_DustChars(sESRReferenzin, " +.>:;'")
                sEin = modBooster.Filter_ReplaceChars(sEin, "IiloOQC", "1110000") 'Zulaessige Ersatzmassnahmen
                sESRReferenzout = Left(sEin, 27)
            End If

            If Len(sESRReferenzout) = 27 Or Len(sESRReferenzout) = 16 Then
                ESR_FormatESRReferenz = True
            Else
                ESR_FormatESRReferenz = False
            End If

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Function ESR_Modulo10(ByVal sZiffernfolge As String) As Integer

        ' Computes a check digit by carrying a running value through arTParity. Each digit is
        ' added to the carry, reduced mod 10 and replaced by the table entry, and the result is
        ' (10 - carry) mod 10. For "12", (0 + 1) mod 10 = 1 gives 9, then (9 + 2) mod 10 = 1 gives
        ' 9, so the result is (10 - 9) mod 10 = 1.
        Dim arTParity(0 To 9) As Integer
        Dim iPrueffolge As Integer, i As Integer
        Dim sErrString As String
        Dim iRet As Integer
        Try

            iPrueffolge = 0
            arTParity(0) = 0
            arTParity(1) = 9
            arTParity(2) = 4
            arTParity(3) = 6
            arTParity(4) = 8
            arTParity(5) = 2
            arTParity(6) = 7
            arTParity(7) = 1
            arTParity(8) = 3
            arTParity(9) = 5

            'nur Ziffern akzeptieren, Fehlerrueckgabe sonst
            sErrString = Filter_DustChars(sZiffernfolge, "0123456789")
            ' Filter_DustChars is given the ten digits; any text it leaves over makes the result
            ' -1.
            If sErrString <> "" Then Return (-1)

            For i = 1 To Len(sZiffernfolge)
                iPrueffolge = arTParity((iPrueffolge + CInt(Mid(sZiffernfolge, i, 1))) Mod 10)
            Next
            iRet = (10 - iPrueffolge) Mod 10

            Return iRet

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function ConvertToIntArray(ByVal arr As Object) As Integer()
        ' Converts an Object holding an array into Integer(). Nothing gives Nothing, and an
        ' Integer() is returned as the same array instance. Anything else must cast to Object(),
        ' with each element converted by CInt, so an empty Object() gives an empty Integer(). A
        ' value-type array such as Long() fails the cast and is rethrown wrapped.
        Try
            If arr Is Nothing Then
                Return Nothing
            End If

            If TypeOf arr Is Integer() Then
                Return CType(arr, Integer())
            End If

            Dim valueArr() As Object = CType(arr, Object())
            Dim retArr(UBound(valueArr)) As Integer

            For i As Integer = 0 To UBound(valueArr)
                retArr(i) = CInt(valueArr(i))
            Next

            Return retArr

        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Sub LogMessage(ByVal App As Controller, ByVal fname As String, ByVal msg As String, Optional ByVal LogItEveryTime As Boolean = False, Optional ByVal LogType As ELogMsgCategory = ELogMsgCategory.e_LOGTYPE_INFO)
        ' Writes through App.LogMessage with source e_CI_RULE and module "SPCore", only when
        ' BoosterDebugModus is on or the caller forces it. The default category is info.
        If BoosterDebugModus Or LogItEveryTime Then
            App.LogMessage(ELogMsgSource.e_CI_RULE, LogType, "SPCore", fname, msg, Nothing)
        End If

    End Sub
End Module
End Namespace
