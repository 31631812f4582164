Option Explicit On
Imports System.Globalization
Imports Zendelor.AddIn
Imports Zendelor.AddIn.LibDGraph2
Imports BRAROZO.X4D.SPAP


Namespace SPAP

    ''' <summary>
    ''' Holds one message as a numeric ID, a pattern and its parameters, and renders them into Text.
    ''' Region tags keep the unrendered parts separated by U+E000, so Text can be rebuilt later in
    ''' the current language.
    ''' </summary>
    <CLSCompliant(True)>
    Friend Class CLanguageTransformer
        ' different Language Replacementfunctions
        ' Storage in TagManager  : PatternID 0 leads to plain text storage
        ' storage of (value)||
        ' ID must be the first Element of value sapareted by \uE000

        'N verify
        '1 Now()
        '2 Today() etc...

        ' Language Handling is not always well defined. Is the internal Dat compared with internal Switch language ?
        ' Problem with DBLanguageStrings? 


        '**+++++++++++++++++++++++++++++++
        ' Parameter Parsen Überlegungen
        ' Parametersätze parsen
        ' CheckTop bei pgot.0007
        ' Eigentlich Java Properties Kompatibilität herstellen


        '-------------------------------
        '*********** Definitionen

        ' Struktur für Parameter 
        Private Structure TParam
            '   Der Typ --> das Element eines parameters ist S.1-3 Q03 :Soll-Liste --> Simple 
            ' 1 D for Formatierung des Datums Year-Month-Day
            ' 1 S für einen einfachen Parameter; 1 wird so zurückgegeben wie er ist
            ' 2 R Resource ; bei 2 gehört der performId=Source zu einer Resource, wird aber zunächst nicht ausgewertet
            ' 3 Q Query ; das ist der einzigste Parameter der ausgewertet wird
            '   Neu 1.08 1 D Datum 2 Q Query
            Public Source As Integer
            ''' <summary>
            ''' The first character after "~" in a parameter segment: D, S, R or A. It is empty for
            ''' literal segments, whose Source is -1.
            ''' </summary>
            Public Typ As String
        End Structure

        '------------------------------
        '* Private Instance Variables
        Private mTagManager As CRegionTagManager = CRegionTagManager.GetNewCRegionTagManager()
        Private pCurrentPattern As String = ""
        ''' <summary>
        ''' One entry per "|"-separated segment of pCurrentPattern, built by Prepare.
        ''' </summary>
        Private pCurrentPatternArr() As String ' Das Array, in dem die Muster abgelegt werden
        Private pCurrentID As Integer = 0 ' ID des aktuellen Musters
        ''' <summary>
        ''' Parameters joined by U+E001, kept unrendered.
        ''' </summary>
        Private pParameters As String = ""

        Private pCurrentResult As String = "" 'aktueller Parameter (interpreted)
        Private pCurrentStoreResultBase As String = ""

        ''' <summary>
        ''' Parallel to pCurrentPatternArr. ParameterMatches counts the entries whose Source is not
        ''' -1; when it is zero, Transform outputs the pattern unchanged.
        ''' </summary>
        Private ParameterMatch As List(Of TParam) 'Matchs von Pattern zu Parameter ,Source und Typ des Parameters
        Private ParameterMatches As Integer

        '**+++++++++++++++++++++++++++++++++++++++++++++++++++

        Private pStoredLanguageValues As String() = Nothing

        ' Trennzeichen zwischen Key, AppliedText und Result
        Private Const mLangDelimiter As String = ChrW(&HE000)
        ''' <summary>
        ''' Separates the parameters inside one field, while U+E000 separates the fields. Both are
        ''' private-use characters.
        ''' </summary>
        Private Const mLangDelimParam As String = ChrW(&HE001)

        '-------------------------------------------------
        ' gLanguageManager holds the Instance of the Language Tool
        Friend Shared gLanguageManager As CXLanguageManager = Nothing

        '-----------------------------------------------

        Friend Sub StorePattern(ByVal iRegion As DRID.Region)
            '1UPD StorePattern 

            Try
                ' Muss wieder als Region gefunden werden

                ' hier: StorageString von nActivePattern
                mTagManager.SetRegionTag(iRegion, StoreToString())

            Catch oEx As Exception
                ' Every member rethrows as ApplicationException. An exception with no inner
                ' exception keeps its message. One that already carries an inner exception, as
                ' anything wrapped by an inner call of this class does, gets its stack trace
                ' appended, so each nesting level adds one trace to the message.
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        Friend Sub StorePattern(ByVal iRegion As DRID.Field)

            '1UPD StorePattern
            Try
                ' Muss wieder als Region gefunden werden
                ' hier: StorageString von nActivePattern
                mTagManager.SetRegionTag(iRegion, StoreToString())

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        Friend Sub StorePattern(ByVal iRegion As DRID.Table)
            '1UPD StorePattern
            Try

                ' Muss wieder als Region gefunden werden
                ' hier: StorageString von nActivePattern
                mTagManager.SetRegionTag(iRegion, StoreToString())


            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Nothing is stored, which GetSaveStringFromRegion treats the same as an empty tag.
        ''' </summary>
        Friend Sub ClearStoredPattern(ByVal iRegion As DRID.Region)
            '1UPD ClearStoredPattern
            Try
                ' Muss wieder als Region gefunden werden
                mTagManager.SetRegionTag(iRegion, Nothing)

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        Friend Sub ClearStoredPattern(ByVal iRegion As DRID.Field)
            '1UPD ClearStoredPattern

            Try

                ' Muss wieder als Region gefunden werden
                mTagManager.SetRegionTag(iRegion, Nothing)

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        Friend Sub ClearStoredPattern(ByVal iRegion As DRID.Table)
            '1UPD ClearStoredPattern

            Try
                ' Muss wieder als Region gefunden werden
                mTagManager.SetRegionTag(iRegion, Nothing)

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        Friend Function GetSaveStringFromRegion(ByVal iRegion As DRID.Region, ByVal Level As Integer) As String

            '1UPD GetSaveStringFromRegion

            Try

                If mTagManager.GetRegionTag(iRegion) = "" Then
                    ' nothing to store for this Region
                    Return ""
                Else
                    ' Level and region name are placed before the three tag fields, five fields in
                    ' all, matching GetValuesFromSaveString, where LangID receives the pattern ID.
                    ' A Nothing tag compares equal to "" in VB, so a region cleared by
                    ' ClearStoredPattern yields "".
                    Return Level & mLangDelimiter & iRegion.Name & mLangDelimiter & mTagManager.GetRegionTag(iRegion)
                End If


            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function


        ''' <summary>
        ''' Stores the ID, pattern and raw parameters, not the rendered text, so the message can be
        ''' rendered again in another language. The form without a key has three fields: ID,
        ''' pattern, parameters.
        ''' </summary>
        Friend Function StoreToString(Optional ByVal Key As String = "") As String


            '1UPD StoreToString

            Try
                ' Get String which stores Pattern and InternalParameters
                If Key = "" Then
                    Return CurrentStoreResultBase & pParameters
                Else
                    ' The keyed form has five fields: Key, rendered Text, ID, pattern, parameters.
                    ' It is read by the UBound 4 branch of the six-argument LoadFromString. A
                    ' value containing U+E000 would shift every following field.
                    Return Key & mLangDelimiter & Text & mLangDelimiter & CurrentStoreResultBase & pParameters
                End If

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function

        Friend Function GetPatternIDFromIRegion(ByVal Region As DRID.Region, ByRef StoredPattern As String, ByRef InternalParameters As String) As Integer

            '1UPD GetPatternIDFromIRegion
            Try
                ' Get StoredPattern and InternalParameters from StorageString
                If Len(mTagManager.GetRegionTag(Region)) Then
                    Dim lPattern1() As String = Split(mTagManager.GetRegionTag(Region), mLangDelimiter)

                    ' This needs at least three fields and a numeric first field; otherwise both
                    ' outputs are reset and 0 is returned. Fields beyond the third are ignored. An
                    ' empty tag also returns 0 but leaves both outputs untouched.
                    If UBound(lPattern1) >= 2 And MyIsNumeric(lPattern1(0)) Then
                        StoredPattern = lPattern1(1)
                        InternalParameters = lPattern1(2)
                        Return lPattern1(0)
                    Else
                        StoredPattern = ""
                        InternalParameters = ""
                        Return 0
                    End If
                Else
                    Return 0
                End If

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function

        Friend Function GetValuesFromSaveString(ByVal Node As DNode, ByRef Level As Integer, ByRef RegionName As String, ByRef LangID As Integer, ByRef StoredPattern As String, ByRef InternalParameters As String) As Boolean
            '1UPD GetValuesFromSaveString
            Dim lValStr As String

            Try
                ' Every failure, including a Nothing Node or a non-numeric Level or LangID, is
                ' swallowed and reported as False. Outputs assigned before the failing one keep
                ' their new values.
                lValStr = Node.GetValueString
                ' Get StoredPattern and InternalParameters from StorageString
                Dim lPattern1() As String = Split(lValStr, mLangDelimiter)

                If UBound(lPattern1) = 4 Then
                    Level = lPattern1(0)
                    RegionName = lPattern1(1)
                    LangID = lPattern1(2)
                    StoredPattern = lPattern1(3)
                    InternalParameters = lPattern1(4)
                    Return True
                Else
                    Return False
                End If

            Catch oEx As Exception

            End Try

            Return False
        End Function

        Friend Function UpdateRegion(ByVal Region As DRID.Field) As Boolean

            Try
                Return UpdateRegion(Region.ToRegion)

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function

        Friend Function UpdateRegion(ByVal Region As DRID.Region) As Boolean

            '1UPD UpdateRegion
            Try

                ' Regions in drStWrongAddInData or drStFuzzyAutoAccepted keep their messages. Only
                ' messages already present are replaced, both with the same Text. That Text is the
                ' result of the last Transform, because nothing here renders again. The function
                ' returns True whenever nothing throws.
                If Region.State() <> DRID.EState.drStWrongAddInData And Region.State <> DRID.EState.drStFuzzyAutoAccepted Then
                    ' aktuelle Änderungen berücksichtigen
                    ' This Other Options, the new language could have generated some Error or Constrain text to be displayed
                    If Region.ErrorDescription <> "" Then
                        Region.ErrorDescription = Text()
                    End If
                    If Region.ConstraintMessage <> "" Then
                        Region.ConstraintMessage = Text()
                    End If
                End If

                Return True
            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function

        Friend Function LoadFromString(ByVal Value As String, ByRef Key As String, ByRef PatternID As Integer, ByRef StoredAppliedText As String, ByRef Pattern As String, ByRef InternalParameters As String) As Boolean

            '1UPD LoadFromString
            Try

                If Len(Value) > 0 Then

                    Dim lPattern1() As String = Split(Value, mLangDelimiter)

                    If UBound(lPattern1) = 4 Then
                        Key = lPattern1(0)
                        StoredAppliedText = lPattern1(1)
                        PatternID = lPattern1(2)
                        Pattern = lPattern1(3)
                        InternalParameters = lPattern1(4)
                        Return True

                    ElseIf UBound(lPattern1) = 2 Then
                        Key = ""
                        StoredAppliedText = ""
                        PatternID = lPattern1(0)
                        Pattern = lPattern1(1)
                        InternalParameters = lPattern1(2)
                        Return True

                    End If
                End If

                Return False

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function

        Friend Function LoadFromString(ByVal Value As String) As Boolean

            ' washereciv := herein CallID und CallValues übergeben

            ' herein Value = Call ID Call Value InterNalParameters
            ' wenn ID = 0 : aus value : Laden der Value und Aufruf der Konversion --> Es nicht mehr klar ob Ziel Pattern oder nich (-)
            ' wenn ID <> 0 und Pattern gleich dann Laden der internen Parameter aufrufen der Konversion

            '1UPD LoadFromString

            Try

                If Len(Value) > 0 Then

                    Dim lPattern1() As String = Split(Value, mLangDelimiter)


                    ' Exactly three U+E000 fields are accepted. Any other count throws, whereas the
                    ' six-argument overload returns False instead.
                    If UBound(lPattern1) = 2 Then
                        ' ID 0 loads a complete pattern and runs Prepare. Any other ID replaces
                        ' only the parameters and reuses the pattern and segment table from the
                        ' earlier Prepare, so the instance must already hold that ID or this
                        ' throws. The second field is ignored in that branch.
                        If CInt(lPattern1(0)) = 0 Then
                            ' Laden der Parameter und von pCurrentResult
                            pCurrentID = CInt(lPattern1(0))
                            pCurrentPattern = lPattern1(1)
                            pParameters = lPattern1(2)
                            Prepare() ' Parameter vorbereiten

                            Transform(False)

                            Return True
                        Else
                            ' Laden der Parameter und von pcurrentResult
                            If pCurrentID <> CInt(lPattern1(0)) Then
                                Throw New ApplicationException("Wrong allocation, from " & pCurrentID & " and " & Value)
                            End If

                            pParameters = lPattern1(2)

                            Transform(False)

                            Return True
                        End If
                    Else
                        Throw New ApplicationException("Wrong format for CLanguageTransformer : " & Value)
                    End If

                Else
                    ' An empty value clears the parameters, shows the pattern itself as Text and
                    ' returns False without throwing.
                    pParameters = ""

                    pCurrentResult = pCurrentPattern
                    Return False

                End If

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Function

#Region "Private Methods"

        Private Sub Transform(Optional ByVal UseParamArray As Boolean = False)
            Try
                ' Parameter übertragen --> pCurrentResult
                '       alle typen neben resource möglich--> und source is <> 0
                '       keine Parameterübertragung möglich. --> Daten ändern sich nicht
                ' Wenn der alte Parameter ein Q war, muss eine neue Antwort gefunden werden

                ' Wenn mehr als der erste Parameter Null ist, ist die Übertragung fehlgeschlagen, 
                ' Wir hängen dann "" an diejenigen Parameter an, die <> Q sind
                ' aus pParamArray enthält das Array mit den neuen Parametern und kann deshalb geändert werden

                '       Bei fehlgeschlagener Übertragung: Neuer Query Response
                '       Bei Erfolg: kein neuer Query Response nötig.
                '5 Folgende Funktionen werden im Dialog unterstützt Unterstützt
                '-- {1} {2} eingefügt mit Format

                '-- Die Verwendung von alternativen Texten abhängig vom parameter ist renoviert,
                '   die Anwendung dieser Funktion kollidiert mit anderen funktionen
                '-- unterstützt wird der Aufruf von Resource mit Parameter. Beginnt der Parameter mit "#"
                '   wird der Rest des Parameters als Producttext= optional  und Dateiname= aufgefasst.
                '-- Q wird aber nur für formatierung und nicht mehr zur Textauflösung verwendet
                '-- Neu 3:  nicht mehr Gültig
                '-- Neu 9: um den Text zu ersetzen wird die Id bzw Formatierung verwendet so:
                '   "Kann #{1} nur einfügen, wenn #{2} eingefügt wurde und Ihre Adresse korrekt ist."

                '  Parameter untereinander	 Übertragung ist gleich, der Response wird nach dem Typ des Neuen Parameters verändert,
                ' Auf diese Weise lassen sich z.B. alle Ausweisnamen auf einmal ändern. Parametertransfer und Responseindexänderung

                Dim lParam() As String

                ' Once parameters exist, a pattern containing "{" bypasses the "|"/"~" segments
                ' and their types entirely. Placeholders here are zero-based, unlike the one-based
                ' "~" sources. For example, "Invoice {0} has {1} lines" with parameters "A17" and
                ' "3" gives "Invoice A17 has 3 lines". Without parameters, such a pattern falls
                ' through to the branches below.
                If pCurrentPattern.Contains("{") And pParameters <> "" Then
                    ' Wird verwendet um Formated text auszugeben. Dazu werden die normalen Parameter verändert.
                    ' Der Typ wird nicht mehr berücksichtigt, deshalb funktionieren die restlichen Funktionen nicht mehr
                    lParam = pParameters.Split(CChar(mLangDelimParam))

                    ' A placeholder beyond the last parameter, or an unbalanced brace, makes
                    ' String.Format throw a FormatException. An LCID unknown to the system makes
                    ' GetCultureInfo throw.
                    pCurrentResult = String.Format(CultureInfo.GetCultureInfo(gSPCore.GetUI_LCID), pCurrentPattern, lParam)

                ElseIf ParameterMatches = 0 Then
                    ' we just have to transfer the pattern into the Text --> no parameter
                    ' and all Text are checked
                    pCurrentResult = pCurrentPattern

                Else
                    pCurrentResult = ""

                    If UseParamArray Then
                        ' With UseParamArray every parameter segment fails the range check below,
                        ' leaving only the literal text. All calls shown pass False.
                        ReDim lParam(-1)
                    Else
                        lParam = Split(pParameters, mLangDelimParam)
                    End If


                    For i As Integer = LBound(pCurrentPatternArr) To UBound(pCurrentPatternArr)
                        ' Source -1 marks a literal segment. ParameterMatch holds one entry per
                        ' segment in the same order, so Prepare must have run for the current
                        ' pattern before this loop.
                        If ParameterMatch(i).Source = -1 Then
                            pCurrentResult &= pCurrentPatternArr(i)
                        Else
                            ' Hier Textübersetzungen einsetzen.
                            If LBound(lParam) < ParameterMatch(i).Source And UBound(lParam) + 1 >= ParameterMatch(i).Source Then
                                Dim lNewText As String = lParam(ParameterMatch(i).Source - 1)

                                Select Case ParameterMatch(i).Typ
                                    ' "A", "S" and any unrecognised type copy the parameter
                                    ' unchanged.
                                    Case "A"

                                    Case "D"
                                        ' Formats dd.MM.yyyy HH:mm
                                        If e_RegExpMatchStringNoCase("[0-9]{4}-[0-9]{2}-[0-9]{2} [0-9]{2}:[0-9]{2}", lNewText) Then
                                            Dim ye As String = Mid(lNewText, 1, 4)
                                            Dim Mo As String = Mid(lNewText, 6, 2)
                                            Dim Tx As String = Mid(lNewText, 9, 2)
                                            Dim Ho As String = Mid(lNewText, 12, 2)
                                            Dim Min As String = Mid(lNewText, 15, 2)
                                            Dim lNow As New DateTime(CInt(ye), CInt(Mo), CInt(Tx), CInt(Ho), CInt(Min), 0)
                                            lNewText = lNow.ToShortDateString & " " & lNow.ToShortTimeString
                                        Else
                                            ' Other values pass only their first ten characters. A
                                            ' failing attempt is retried once; a second failure
                                            ' escapes and aborts the transform.
                                            Try
                                                lNewText = CStr(App.Utilities.VariantFromDate(Left(lNewText, 10)))
                                            Catch oEx As Exception
                                                lNewText = CStr(App.Utilities.VariantFromDate(Left(lNewText, 10)))

                                            End Try
                                            ' A Nothing result falls back to the raw parameter.
                                            If lNewText Is Nothing Then lNewText = lParam(ParameterMatch(i).Source - 1)
                                        End If

                                    Case "S"
                                        ' nichts machen
                                    Case "R"
                                        ' gLanguageManager is shared and must be assigned before
                                        ' any "R" parameter is rendered; while it is Nothing this
                                        ' line throws. The parameter serves as both arguments.
                                        lNewText = gLanguageManager.Headings(lNewText, lNewText)
                                    Case Else

                                End Select
                                pCurrentResult &= lNewText
                            Else
                                pCurrentResult &= ""
                            End If
                        End If
                    Next
                End If

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        ' Teil des Transforms 
        Private Sub Prepare()
            Try
                ' "|" always splits the pattern into segments and is never output, so a "|" meant
                ' as literal text disappears: "a|b" renders as "ab".
                pCurrentPatternArr = Split(pCurrentPattern, "|")

                ' Maximal möglichen Index aufbauen 
                ' prüfen, ob die Matchingmasken in der Reihenfolge der Parameter vorliegen
                ParameterMatch = New List(Of TParam)(UBound(pCurrentPatternArr) + 1)
                ParameterMatches = 0

                For i As Integer = LBound(pCurrentPatternArr) To UBound(pCurrentPatternArr)
                    Dim lValid As Boolean = False
                    Dim lParts(-1) As String
                    ' A segment counts as a parameter only when "~" comes after its first
                    ' character and the text before it is shorter than four characters. That
                    ' prefix must contain digits, or the whole pattern is rejected. For example,
                    ' "to~do" throws, while "Note~x" (a prefix of four) and "~x" stay literal
                    ' text.
                    If InStr(pCurrentPatternArr(i), "~") > 1 Then
                        lParts = Split(pCurrentPatternArr(i), "~")
                        If Len(lParts(0)) < 4 Then
                            If e_RegExpMatchStringNoCase("[0-9]+", lParts(0)) Then
                                lValid = True
                            Else
                                Throw New ApplicationException("Format error in " & pCurrentPattern)
                            End If
                        End If
                    End If
                    If Not lValid Then
                        ' Im Zielparametersatz ersetzt eine Neuvorschlag den Parameter direkt
                        ' oder es wird einfach angehängt
                        Dim lParam As New TParam
                        lParam.Source = -1
                        ParameterMatch.Add(lParam)
                    Else

                        Dim lSource As Integer = CInt(lParts(0))

                        Dim lParam As New TParam
                        lParam.Source = lSource
                        ' Im Zielparameter ersetzt der Parameter den Vorschlagstext und wird formatiert wenn mit #
                        lParam.Typ = Left(lParts(1), 1)
                        ParameterMatch.Add(lParam)
                        ParameterMatches += 1
                    End If

                Next

                '--------------------------------
                ' Prepare the ResultPart of the Store String
                pCurrentStoreResultBase = CurrentStoreResultBase

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try
        End Sub

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Prepare is not run, so ParameterMatch stays unset. Transform never reads it while
        ''' ParameterMatches is 0.
        ''' </summary>
        Friend Sub New()
            Try
                pCurrentID = 0
                pCurrentPattern = ""
                pParameters = ""
                pCurrentPatternArr = Split(pCurrentPattern, "|")
                pCurrentResult = ""

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' On a fresh instance only ID 0 strings succeed, because any other ID differs from the
        ''' initial 0 and throws.
        ''' </summary>
        Friend Sub New(ByVal LoadString As String)
            Try

                LoadFromString(LoadString)

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try
        End Sub

        Friend Sub New(ByVal ID As Integer, ByVal Pattern As String)
            Try
                pCurrentID = ID
                pCurrentPattern = Pattern
                ' Me.Parameters returns pParameters, which is still "" here. This instance
                ' therefore starts without parameters, and Text is the raw pattern, "|" and "~"
                ' markers included, until parameters are set.
                pParameters = Me.Parameters

                Prepare()
                pCurrentResult = Pattern

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try
        End Sub

        Friend Sub New(ByVal ID As Integer, ByVal Pattern As String, ByVal Parameters As String, Optional ByVal ConfigStoredValues() As String = Nothing)
            ' vom CAP CAddInPostCorrector
            ' mit ConfigStoredValues wird bei fehlerhgatem Start wenigstens der Text übertragen
            ' washereciv := herein CallID und CallValues übergeben

            ' herein Value = Call ID Call Value InterNalParameters
            ' wenn ID = 0 : aus value : Laden der Value und Aufruf der Konversion --> Es nicht mehr klar ob Ziel Pattern oder nich (o)
            ' wenn ID <> 0 und Pattern gleich dann Laden der internen Parameter aufrufen der Konversion
            Try
                pCurrentID = ID
                pCurrentPattern = Pattern
                ' Callers separate parameters with "|", which is converted to U+E001. A parameter
                ' value therefore cannot contain "|".
                pParameters = Replace(Parameters, "|", mLangDelimParam)
                Prepare()
                ' Without parameters no transform runs, and Text is the raw pattern.
                If Parameters <> "" Then
                    Transform(False)
                Else
                    pCurrentResult = pCurrentPattern
                End If
                pStoredLanguageValues = ConfigStoredValues

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

        Friend Sub New(ByVal ID As Integer, ByVal Pattern As String, ByVal Parameters() As String)
            '1UPD LoadFromStack
            Try
                pCurrentID = ID
                pCurrentPattern = Pattern
                pParameters = ""
                For Each Parameter As String In Parameters
                    If pParameters = "" Then
                        pParameters = Parameter
                    Else
                        pParameters &= mLangDelimParam & Parameter
                    End If
                Next
                Prepare()
                ' Transform runs even for an empty array: source 1 then renders "", and higher
                ' sources render nothing.
                Transform(False)

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try

        End Sub

#End Region

        Friend Function CheckPattern(ByVal Pattern As String) As Boolean
            Try
                ' Compares the pattern exactly; parameters are not considered.
                If Pattern <> pCurrentPattern Then
                    Return False
                Else
                    Return True
                End If

            Catch oEx As Exception
                If IsNothing(oEx.InnerException) Then
                    Throw New System.ApplicationException(oEx.Message, oEx)
                Else
                    Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                End If
            End Try
        End Function

#Region "Properties"

        Friend ReadOnly Property CurrentPattern() As String
            Get
                Try
                    Return pCurrentPattern

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try
            End Get

        End Property

        Public Property Parameters() As String
            Get
                Try
                    Return pParameters

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try
            End Get

            Set(ByVal Value As String)
                Try

                    ' An unchanged value does not re-run Transform, so assigning the same
                    ' parameters again does not refresh Text after a language switch.
                    If pParameters <> Value Then
                        pParameters = Replace(Value, "|", mLangDelimParam)
                        Transform(False)
                    End If

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try
            End Set
        End Property

        Friend WriteOnly Property InternalParameters() As String
            Set(ByVal Value As String)

                Try

                    ' Unlike Parameters, the value is taken as already separated by U+E001, and
                    ' "|" is not converted.
                    If pParameters <> Value Then
                        pParameters = Value
                        Transform(False)
                    End If

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try


            End Set
        End Property

        Public Property ParametersArray() As String()

            Get

                Try
                    ' With no parameters, VB Split returns one empty element rather than an empty
                    ' array.
                    Return Split(pParameters, mLangDelimParam)

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try

            End Get

            Set(ByVal Value As String())

                Try
                    pParameters = ""
                    For Each Parameter As String In Value
                        If pParameters = "" Then
                            pParameters = Parameter
                        Else
                            pParameters &= mLangDelimParam & Parameter
                        End If
                    Next
                    Transform(False)

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try

            End Set
        End Property

        Public ReadOnly Property Text() As String

            Get
                Try
                    Return pCurrentResult

                Catch oEx As Exception
                    If IsNothing(oEx.InnerException) Then
                        Throw New System.ApplicationException(oEx.Message, oEx)
                    Else
                        Throw New System.ApplicationException(oEx.Message & vbCrLf & oEx.StackTrace, oEx)
                    End If
                End Try
            End Get
        End Property

        Private ReadOnly Property CurrentStoreResultBase() As String

            Get
                ' Appending the parameters to this gives the three-field storage form.
                Return pCurrentID & mLangDelimiter & pCurrentPattern & mLangDelimiter
            End Get

        End Property

#End Region

    End Class

End Namespace
