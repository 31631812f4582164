Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID

Namespace SPAP

    ''' <summary>
    ''' The XBooster: the project's configuration values and messages (XConfig/XLanguage of the CID),
    ''' master-data matches, the post-processing rules (XBoost fields) and confirmation rules (clearing
    ''' fields) kept per creditor, and the XBooster dialogs (support, RegExp test, booster command).
    ''' Rules are XConfig rows of type XBOOST/XCLEAR, keyed by creditor (training id), table and field;
    ''' their value holds mode, prio, instruction, second instruction, comment, source table, source field and user,
    ''' each whole (instructions hold "|"), separated by U+E000 as the package's stored strings are.
    ''' </summary>
    Public Class CBoost

        ''' <summary>
        ''' Type column of post-processing rule rows, and the first part of their key through
        ''' RuleKey. DeleteRules rewrites a row's type to this value plus "-DELETED", so RuleRows,
        ''' which matches the type exactly, no longer returns that row.
        ''' </summary>
        Private Const csRuleType As String = "XBOOST"
        Private Const csClearingType As String = "XCLEAR"
        ''' <summary>
        ''' Separates the parts inside a rule's stored value, while the key uses "|". Instructions
        ''' may hold "|", so splitting the value on this character keeps each instruction whole.
        ''' StoreRule always appends the user after one more separator.
        ''' </summary>
        Private Const csSep As String = ChrW(&HE000)

        ''' <summary>
        ''' Created with the booster and kept for its whole life. Reset clears its contents but
        ''' keeps the object, and Rows loads it on first use.
        ''' </summary>
        Private m_XConfig As New CXConfigProject
        Private m_SupportDialog As FrmSupport
        ''' <summary>
        ''' Document of the last call that was handed a result (clearing query, booster run,
        ''' dialogs). GetTrainingIdIfValid prefers it over the verifier's current document, and
        ''' ResetEvents clears it.
        ''' </summary>
        Private m_Result As RID
        ''' <summary>
        ''' Field of the last booster dialog. CurrentFieldName prefers it over the verifier's active
        ''' control, so rules stored after a dialog go to that field until ResetEvents runs.
        ''' </summary>
        Private m_Field As Field

        Friend DebugModus As Boolean
        Friend CheckPattern As Boolean
        Friend ShowXBoostInformation As Boolean = True
        Friend ShowClearingInformation As Boolean = True
        ''' <summary>
        ''' Name of the reference field whose validated text is the creditor id. While it is empty,
        ''' GetTrainingIdIfValid returns "" and every rule lookup, store and delete treats the
        ''' document as having no creditor.
        ''' </summary>
        Friend RegionName_TrainingId As String = ""

        Friend ReadOnly Property XConfig As CXConfigProject
            Get
                Return m_XConfig
            End Get
        End Property

        Friend ReadOnly Property CurrentUserName As String
            Get
                Return GetUserName()
            End Get
        End Property

        ''' <summary>
        ''' Empties the configuration and forgets the remembered document and field, so the next
        ''' lookup reloads the rows and falls back to the verifier.
        ''' </summary>
        Friend Sub Reset()
            m_XConfig.Reset()
            ResetEvents()
        End Sub

        Friend Sub ResetEvents()
            m_Result = Nothing
            m_Field = Nothing
        End Sub

        Friend Function LoadXConfig() As Boolean
            Return m_XConfig.LoadProject(App)
        End Function

        ''' <summary>
        ''' Hides the support window before the configuration prepares its exit, so the window no
        ''' longer reads rows that are being closed.
        ''' </summary>
        Friend Sub PrepareOnExit()
            HideSupportDialog()
            m_XConfig.PrepareOnExit()
        End Sub

#Region "Configuration values"

        ''' <summary>
        ''' Loads the rows lazily. When loading fails, XConfig stays Nothing and every caller treats
        ''' that as "no rows" and returns its default. The load is then tried again on each later
        ''' call.
        ''' </summary>
        Private Function Rows() As CXConfigDGraph
            If m_XConfig.XConfig Is Nothing Then LoadXConfig()
            Return m_XConfig.XConfig
        End Function

        ''' <summary>The stored value of a key; a missing key gives the default, and in the developer configuration mode the key is added with it.</summary>
        Private Function ConfigValue(ByVal Key As String, ByVal Type As String, ByVal DefaultValue As String, ByVal Comment As String, ByVal TargetSystem As String) As String
            ' Value starts as the default, so a failed read never returns a half-filled value.
            Dim Value As String = DefaultValue
            If Rows() Is Nothing Then Return DefaultValue
            ' The stored value is returned only when the key exists and ReturnKeyValue succeeds
            ' for the requested type.
            If Rows().ExistsKey("", Key) AndAlso Rows().ReturnKeyValue("", Key, Type, Value) Then Return Value
            ' This line is also reached when the key exists but ReturnKeyValue returns False. In
            ' developer mode the row is then written with the default value, comment and target
            ' system.
            If DeveloperMode Then Rows().InsertOrUpdateValues("", Key, Type, DefaultValue, Comment, TargetSystem)
            Return DefaultValue
        End Function

        Friend Function ExistsXConfigValue(ByVal Key As String) As Boolean
            Return Rows() IsNot Nothing AndAlso Rows().ExistsKey("", Key)
        End Function

        Friend Function GetXConfigValueString(ByVal Key As String, ByVal DefaultValue As String, Optional ByVal Comment As String = "", Optional ByVal TargetSystem As String = "1") As String
            Return ConfigValue(Key, "STRING", DefaultValue, Comment, TargetSystem)
        End Function

        Friend Function GetXConfigValueBoolean(ByVal Key As String, ByVal DefaultValue As Boolean, Optional ByVal Comment As String = "", Optional ByVal TargetSystem As String = "1") As Boolean
            ' The default goes in as the text "TRUE" or "FALSE", so a missing key is parsed back
            ' to the same Boolean.
            Dim Value As String = ConfigValue(Key, "BOOLEAN", IIf(DefaultValue, "TRUE", "FALSE"), Comment, TargetSystem)
            ' The text is trimmed and upper-cased first, so " ja " gives True. An empty value
            ' gives False rather than the default, and an unknown word such as "maybe" gives the
            ' default.
            Select Case UCase(Trim(Value))
                Case "TRUE", "1", "YES", "JA", "WAHR" : Return True
                Case "FALSE", "0", "NO", "NEIN", "FALSCH", "" : Return False
                Case Else : Return DefaultValue
            End Select
        End Function

        Friend Function GetXConfigValueInteger(ByVal Key As String, ByVal DefaultValue As Integer, Optional ByVal Comment As String = "", Optional ByVal TargetSystem As String = "1") As Integer
            Dim Result As Integer
            ' Text that is not a whole number fails TryParse and yields the default. For example,
            ' "12.5" or "" returns DefaultValue.
            If Integer.TryParse(ConfigValue(Key, "INTEGER", CStr(DefaultValue), Comment, TargetSystem), Result) Then Return Result
            Return DefaultValue
        End Function

        Friend Function GetXConfigValueDouble(ByVal Key As String, ByVal DefaultValue As Double, Optional ByVal Comment As String = "", Optional ByVal TargetSystem As String = "1") As Double
            Dim Result As Double
            ' The default is written in invariant form ("1.5"), so the value written in developer
            ' mode parses back the same way.
            Dim Text As String = ConfigValue(Key, "DOUBLE", DefaultValue.ToString(Globalization.CultureInfo.InvariantCulture), Comment, TargetSystem)
            ' Commas become dots before an invariant parse, so "1,5" gives 1.5. "1.234,5" becomes
            ' "1.234.5", fails, and gives the default.
            If Double.TryParse(Replace(Text, ",", "."), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Result) Then Return Result
            Return DefaultValue
        End Function

        ''' <summary>
        ''' Returns False without writing when no rows could be loaded. Otherwise the result of
        ''' InsertOrUpdateValues is returned.
        ''' </summary>
        Friend Function SetXConfigValue(ByVal Key As String, ByVal Type As String, ByVal Value As String, ByVal Comment As String, Optional ByVal TargetSystem As String = "1") As Boolean
            If Rows() Is Nothing Then Return False
            Return Rows().InsertOrUpdateValues("", Key, Type, Value, Comment, TargetSystem)
        End Function

#End Region

#Region "Messages"

        ''' <summary>The message of the id in the project's language (the given pattern where the project has none), with its parameters filled in.</summary>
        Friend Function GetErrorPattern(ByVal Id As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As CLanguageTransformer
            ' Looks up the id in the error table.
            Return Transform(Id, Pattern, Parameters, False)
        End Function

        Friend Function GetErrorPattern(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters As String()) As CLanguageTransformer
            ' The array overload joins the parameters with "|" into the single parameter string
            ' that the other overload takes.
            Return Transform(Id, Pattern, Join(Parameters, "|"), False)
        End Function

        Friend Function GetCustomPattern(ByVal Id As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As CLanguageTransformer
            ' Looks up the id in the custom-message table instead of the error table.
            Return Transform(Id, Pattern, Parameters, True)
        End Function

        Friend Function GetCustomPattern(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters As String()) As CLanguageTransformer
            Return Transform(Id, Pattern, Join(Parameters, "|"), True)
        End Function

        ''' <summary>
        ''' Shared by all four pattern methods. The Custom flag chooses the table, and Pattern is
        ''' the fallback text.
        ''' </summary>
        Private Function Transform(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters As String, ByVal Custom As Boolean) As CLanguageTransformer
            Dim ProjectPattern As String = Pattern
            Try
                ' The project's text is used only once the project is loaded. Before that, the
                ' caller's pattern is used as given.
                If m_XConfig.IsProjectLoaded() Then
                    ProjectPattern = If(Custom, m_XConfig.CustomPattern(Id, Pattern), m_XConfig.ErrorPattern(Id, Pattern)).CurrentPattern
                End If
            Catch ex As Exception
                ' Any failure in the lookup falls back to the caller's pattern, so a message is
                ' always returned.
                ProjectPattern = Pattern
            End Try
            Dim Message As New CLanguageTransformer(Id, ProjectPattern)
            ' Parameters are set only when non-empty, so an empty string leaves the transformer's
            ' parameters as constructed.
            If Not String.IsNullOrEmpty(Parameters) Then Message.Parameters = Parameters
            Return Message
        End Function

        Friend Function RegionNames(ByVal RegionName As String, ByVal DefaultName As String) As String
            Try
                ' A failing lookup returns the default name instead of throwing, so callers always
                ' get a heading.
                Return m_XConfig.Headings(RegionName, DefaultName)
            Catch ex As Exception
                Return DefaultName
            End Try
        End Function

        Friend Function GetPatternLanguageSettings(ByRef CurrentLanguage As String, ByRef DefaultLanguage As String) As Boolean
            Return m_XConfig.GetLanguageSettings(CurrentLanguage, DefaultLanguage)
        End Function

        Friend Function PatterUpdate(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal Msg As String) As Boolean
            Return m_XConfig.PatternUpdate(SuperDoc, Result, Msg)
        End Function

        Friend Function PatternClearStorageProperty(ByVal SuperDoc As SuperDoc, ByVal PropertyName As String) As Boolean
            Return m_XConfig.PatternClearStorageProperty(SuperDoc, PropertyName)
        End Function

        Friend Function PatternStore2DocProperty(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal PropertyName As String, ByVal Key As String, ByVal Message As CLanguageTransformer) As Boolean
            Return m_XConfig.PatternStore2DocProperty(SuperDoc, Result, PropertyName, Key, Message)
        End Function

        Friend Function PatternLoadFromDocProperty(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal PropertyName As String, ByVal Key As String, ByRef Msg As CLanguageTransformer, ByRef AppliedMsg As String) As Boolean
            Return m_XConfig.PatternLoadFromDocProperty(SuperDoc, Result, PropertyName, Key, Msg, AppliedMsg)
        End Function

#End Region

#Region "Master data"

        ''' <summary>Rows of a master-data table whose columns hold the values; a condition is a search mode (EDBSearchMode flags) or delLeadingZeros (equal once leading zeros are dropped).</summary>
        Private Function Match(ByVal Table As String, ByVal Columns As String(), ByVal Values As String(), ByVal Conditions As Integer(), ByVal MaxHits As Integer) As Integer()
            ' Columns, Values and Conditions are read by the same index, so Values and Conditions
            ' need at least Columns.Length entries.
            Dim Modes(Columns.Length - 1) As Zendelor.AddIn.DCAT.EDBSearchMode
            Dim Search(Columns.Length - 1) As String
            For i As Integer = 0 To Columns.Length - 1
                ' A column that ignores leading zeros is first searched by globbing on "*" plus
                ' the value without its zeros. For example, "00123" becomes "*123", which also
                ' finds "4123".
                If (Conditions(i) And Utils.Config.eCondition.delLeadingZeros) <> 0 Then
                    Modes(i) = Zendelor.AddIn.DCAT.EDBSearchMode.Globbing
                    Search(i) = "*" & Values(i).TrimStart("0"c)
                Else
                    ' Any other condition is passed on unchanged as the database search mode.
                    Modes(i) = CType(Conditions(i), Zendelor.AddIn.DCAT.EDBSearchMode)
                    Search(i) = Values(i)
                End If
            Next
            ' No matches gives an empty array, never Nothing, so callers can read Length directly.
            Dim Found As Integer() = gCatDB.FullMatch(Table, Columns, Search, Modes, 0)
            If Found Is Nothing Then Return New Integer() {}
            Dim Hits As New List(Of Integer)
            For Each Row As Integer In Found
                Dim Fits As Boolean = True
                For i As Integer = 0 To Columns.Length - 1
                    ' Second pass for leading-zero columns: compares stripped cell and stripped
                    ' value. "4123" against "123" fails and is dropped, while "0123" against
                    ' "00123" passes.
                    If (Conditions(i) And Utils.Config.eCondition.delLeadingZeros) <> 0 Then
                        Fits = Fits AndAlso gCatDB.Select(Table, Columns(i), Row).TrimStart("0"c) = Values(i).TrimStart("0"c)
                    End If
                Next
                If Fits Then Hits.Add(Row)
                ' MaxHits counts rows that passed this filter, and 0 means no limit. Row order is
                ' the order the database returned.
                If MaxHits > 0 AndAlso Hits.Count >= MaxHits Then Exit For
            Next
            Return Hits.ToArray()
        End Function

        Friend Function FullMatch(ByVal Table As String, ByVal Column As String, ByVal Value As String, ByVal Condition As Integer, ByVal MaxHits As Integer) As Integer()
            Return Match(Table, {Column}, {Value}, {Condition}, MaxHits)
        End Function

        Friend Function FullMatch(ByVal Table As String, ByVal Column1 As String, ByVal Column2 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Condition1 As Integer, ByVal Condition2 As Integer, ByVal MaxHits As Integer) As Integer()
            Return Match(Table, {Column1, Column2}, {Value1, Value2}, {Condition1, Condition2}, MaxHits)
        End Function

        Friend Function FullMatch(ByVal Table As String, ByVal Column1 As String, ByVal Column2 As String, ByVal Column3 As String, ByVal Value1 As String, ByVal Value2 As String, ByVal Value3 As String, ByVal Condition1 As Integer, ByVal Condition2 As Integer, ByVal Condition3 As Integer, ByVal MaxHits As Integer) As Integer()
            Return Match(Table, {Column1, Column2, Column3}, {Value1, Value2, Value3}, {Condition1, Condition2, Condition3}, MaxHits)
        End Function

        Friend Function FullMatchIgnoreLeadingZeros(ByVal Table As String, ByVal Column As String, ByVal Value As String) As Integer()
            ' Leading zeros are ignored and every hit is returned (MaxHits 0).
            Return FullMatch(Table, Column, Value, Utils.Config.eCondition.delLeadingZeros, 0)
        End Function

        Friend Function FullMatchWithLeadingZeros(ByVal Table As String, ByVal Column As String, ByVal Value As String) As Integer()
            ' Exact search with every hit returned, so "00123" finds only "00123".
            Return FullMatch(Table, Column, Value, Zendelor.AddIn.DCAT.EDBSearchMode.Exact, 0)
        End Function

        Friend Function SelectRow(ByVal Table As String, ByVal Column As String, ByVal Row As Integer) As String
            Return gCatDB.Select(Table, Column, Row)
        End Function

        ''' <summary>
        ''' Missing result or field gives "", and the field's text is trimmed, so callers can test
        ''' for "" to mean empty.
        ''' </summary>
        Private Shared Function Text(ByVal Result As RID, ByVal RegionName As String) As String
            If Result Is Nothing OrElse Not Result.Regions.ItemExists(RegionName) Then Return ""
            Return Trim(Result.Regions(RegionName).ToField().Value.Text)
        End Function

        ''' <summary>True when the two fields' values stand together in one row of the table (or either is empty).</summary>
        Friend Function IsPairOfRegionsMatchedViaTableMatch(ByVal Result As RID, ByVal Region1 As String, ByVal Region2 As String, ByVal Table As String, ByVal Column1 As String, ByVal Column2 As String) As Boolean
            Dim Value1 As String = Text(Result, Region1), Value2 As String = Text(Result, Region2)
            ' An empty value on either side has nothing to contradict, so the pair counts as
            ' matched.
            If Value1 = "" OrElse Value2 = "" Then Return True
            ' The first field ignores leading zeros and the second must match exactly. One hit is
            ' enough, hence MaxHits 1.
            Return FullMatch(Table, Column1, Column2, Value1, Value2, Utils.Config.eCondition.delLeadingZeros, Zendelor.AddIn.DCAT.EDBSearchMode.Exact, 1).Length > 0
        End Function

        ''' <summary>Drops the alternatives of the first field that stand in no row with the second field's value.</summary>
        Friend Sub FilterRegionAlternativesAgainstRegionValueViaTableMatch(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal Region1 As String, ByVal Region2 As String, ByVal Table As String, ByVal Column1 As String, ByVal Column2 As String, ByVal IgnoreLeadingZeros As Boolean, ByVal KeepIfNoneFits As Boolean)
            Dim Value2 As String = Text(Result, Region2)
            ' Nothing is filtered when the second field is empty or the first field does not
            ' exist.
            If Value2 = "" OrElse Not Result.Regions.ItemExists(Region1) Then Exit Sub
            Dim Fld As Field = Result.Regions(Region1).ToField()
            ' Only the first field's column gets the leading-zero rule. The second value always
            ' matches exactly.
            Dim Condition As Integer = IIf(IgnoreLeadingZeros, Utils.Config.eCondition.delLeadingZeros, Zendelor.AddIn.DCAT.EDBSearchMode.Exact)
            Dim Misfits As New List(Of Integer)
            For i As Integer = 0 To Fld.Alternatives.Count - 1
                If FullMatch(Table, Column1, Column2, Fld.Alternatives(i).Text, Value2, Condition, Zendelor.AddIn.DCAT.EDBSearchMode.Exact, 1).Length = 0 Then Misfits.Add(i)
            Next
            ' With KeepIfNoneFits, a field whose alternatives all fail keeps them all rather than
            ' being emptied.
            If KeepIfNoneFits AndAlso Misfits.Count = Fld.Alternatives.Count Then Exit Sub
            ' Misfit indexes were collected in ascending order, so they are removed from last to
            ' first to keep the earlier indexes valid. With misfits {0, 2}, index 2 goes before
            ' index 0.
            For i As Integer = Misfits.Count - 1 To 0 Step -1
                Fld.Alternatives.Remove(Misfits(i))
            Next
        End Sub

        ''' <summary>Drops alternatives whose text repeats an earlier one's.</summary>
        Friend Sub MakeAlternativesUnique(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal RegionName As String, ByVal IgnoreCase As Boolean, Optional ByVal IgnoreBlanks As Boolean = False)
            If Not Result.Regions.ItemExists(RegionName) Then Exit Sub
            Dim Fld As Field = Result.Regions(RegionName).ToField()
            Dim Seen As New HashSet(Of String)
            Dim i2 As Integer = 0
            ' The index advances only when an alternative is kept. A removal shifts the next
            ' alternative down into the same index.
            While i2 < Fld.Alternatives.Count
                Dim Key As String = Fld.Alternatives(i2).Text
                If IgnoreCase Then Key = UCase(Key)
                If IgnoreBlanks Then Key = Replace(Key, " ", "")
                ' The first occurrence wins. With both flags set, "AB 1" then "ab1" both give the
                ' key "AB1", and "ab1" is removed.
                If Seen.Add(Key) Then i2 += 1 Else Fld.Alternatives.Remove(i2)
            End While
        End Sub

        Friend Function IsRegionFilledAndValid(ByVal Result As RID, ByVal RegionName As String) As Boolean
            ' An empty or missing field is never valid, whatever its state.
            If Text(Result, RegionName) = "" Then Return False
            ' Relies on the state enum's order: riValidated and every state above it count as
            ' valid.
            Return Result.Regions(RegionName).State >= EState.riValidated
        End Function

        ''' <summary>The recognised page text of the sheet inside the box (BoosterPeekFields).</summary>
        Friend Function PeekFields(ByVal SuperDoc As SuperDoc, ByVal SheetIndex As Integer, ByVal RegionType As Zendelor.AddIn.DCID.ERegionType, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal Separator As String, ByVal OnlyConnectedSegments As Boolean, ByVal ConcatAlternatives As Boolean, ByVal NegativeList As Field) As Field
            Return BoosterPeekFields(SuperDoc, SheetIndex, RegionType, x1, y1, x2, y2, Separator, OnlyConnectedSegments, ConcatAlternatives, NegativeList)
        End Function

        ''' <summary>The largest amount up to MaxAmount on the document's sheets, as the value of a peeked field; Nothing when there is none.</summary>
        Friend Function SearchForAmounts(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal MaxAmount As Decimal) As Field
            ' BestAmount starts at -1, so the first amount of zero or more within MaxAmount is
            ' taken.
            Dim Best As Field = Nothing, BestAmount As Decimal = -1
            For Sheet As Integer = 0 To Result.Sheets.Count - 1
                ' Peeks amount text over the whole sheet, since the box runs from 0,0 to
                ' 10000,10000.
                Dim Peek As Field = PeekFields(SuperDoc, Sheet, Zendelor.AddIn.DCID.ERegionType.ciAmount, 0, 0, 10000, 10000, " ", False, False, Nothing)
                If Peek Is Nothing Then Continue For
                For Each Alt As Value In Peek.Alternatives
                    Dim Amount As Decimal
                    ' Only a strictly larger amount replaces the best, so a tie keeps the earlier
                    ' sheet or alternative. With MaxAmount 1000 and amounts 250, 1200 and 980, the
                    ' result is 980.
                    If Decimal.TryParse(App.Utilities.VariantFromAmount(Alt.Text), Amount) AndAlso Amount <= MaxAmount AndAlso Amount > BestAmount Then
                        BestAmount = Amount
                        ' Sets the winning alternative as that peek's value and keeps the peek
                        ' itself as the result.
                        Peek.Value.AssignEx(Alt)
                        Best = Peek
                    End If
                Next
            Next
            Return Best
        End Function

        ''' <summary>The value of a formula over the result's fields (@Field@), with the reason when it can't be computed.</summary>
        Friend Function Calculate(ByVal Result As RID, ByVal Formula As String, ByRef Value As Double, ByRef ErrorMessage As String) As Boolean
            Dim Calc As New CCalculate
            ' Value is set even when the formula fails. Success is judged only by an empty error
            ' message.
            Value = Calc.Calculate(Result, App, Formula)
            ErrorMessage = Calc.ErrMsg
            Return ErrorMessage = ""
        End Function

#End Region

#Region "Creditor rules (XBoost and clearing fields)"

        ''' <summary>The training id (the reference field's value) of the current document.</summary>
        Friend Function GetTrainingIdIfValid() As String
            Dim Result As RID = m_Result
            ' Without a remembered document, the verifier's current document supplies the
            ' creditor.
            If Result Is Nothing AndAlso CVerifyCorePointer.VerifyCore IsNot Nothing Then Result = CVerifyCorePointer.VerifyCore.CurrentDocument.Result
            If Result Is Nothing OrElse RegionName_TrainingId = "" Then Return ""
            ' The reference field must be filled and validated, otherwise the document counts as
            ' having no creditor.
            If Not IsRegionFilledAndValid(Result, RegionName_TrainingId) Then Return ""
            Return Text(Result, RegionName_TrainingId)
        End Function

        Friend Function CheckAndSetIfTrainingIdWasFound(ByVal ReferenceField As String) As Boolean
            ' The field name is kept even when no training id is found, so later lookups use it.
            RegionName_TrainingId = ReferenceField
            Return GetTrainingIdIfValid() <> ""
        End Function

        Private Shared Function RuleKey(ByVal Kind As String, ByVal Creditor As String, ByVal Table As String, ByVal RegionName As String) As String
            ' For example, RuleKey("XBOOST", "4711", "", "Amount") gives "XBOOST|4711||Amount".
            ' Splitting on "|" then puts the field name at index 3.
            Return Kind & "|" & Creditor & "|" & Table & "|" & RegionName
        End Function

        ''' <summary>The XConfig rows of one kind whose key starts with the prefix: key, value.</summary>
        Private Function RuleRows(ByVal Kind As String, ByVal Prefix As String) As List(Of String())
            Dim Found As New List(Of String())
            If Rows() Is Nothing Then Return Found
            Dim Client As String = "", Key As String = "", Type As String = "", Value As String = "", Comment As String = ""
            ' Each call rescans every row from the start.
            Rows().ResetIndex()
            While Rows().GetNextRow(Client, Key, Type, Value, Comment)
                ' Callers end the prefix with "|", so creditor "47" does not pick up the rows of
                ' "471".
                If Type = Kind AndAlso Key.StartsWith(Prefix) Then Found.Add(New String() {Key, Value})
            End While
            Return Found
        End Function

        ''' <summary>The field of the last booster dialog, else the verifier's active field.</summary>
        Private Function CurrentFieldName(ByRef Table As String) As String
            ' Table is always returned empty, so rules stored through this method carry no table.
            Table = ""
            If m_Field IsNot Nothing Then Return m_Field.Name
            If CVerifyCorePointer.GetComponent AndAlso CVerifyCorePointer.GetActiveControl Then Return CVerifyCorePointer.ActiveControl.Region.Name
            Return ""
        End Function

        ''' <summary>
        ''' Shared by both rule kinds. The key is built from kind, creditor, table and field, and
        ''' the user is added as the value's last part.
        ''' </summary>
        Private Function StoreRule(ByVal Kind As String, ByVal Table As String, ByVal RegionName As String, ByVal Value As String, ByRef Msg As String) As Boolean
            Dim Creditor As String = GetTrainingIdIfValid()
            ' Without a validated creditor id nothing is stored, and Msg explains why.
            If Creditor = "" Then
                Msg = GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!").Text
                Return False
            End If
            If RegionName = "" Then
                Msg = GetErrorPattern(0, "No field selected").Text
                Return False
            End If
            ' The row's type is the rule kind, and its value is the given parts plus the current
            ' user. An existing row for the same key is overwritten.
            Dim Done As Boolean = SetXConfigValue(RuleKey(Kind, Creditor, Table, RegionName), Kind, Value & csSep & CurrentUserName, "")
            ' Msg is built even when the write failed, with separators shown as spaces.
            Msg = Creditor & ": " & IIf(Table = "", "", Table & ".") & RegionName & " = " & Replace(Value, csSep, " ")
            Return Done
        End Function

        Friend Function SetXBoostField(ByVal Mode As String, ByVal Prio As String, ByVal Instruction As String, ByVal SecondInstruction As String, ByVal ProjectExecution As Boolean, ByVal OnCompleteExecution As Boolean, ByRef Msg As String) As Boolean
            Dim Table As String = ""
            Dim RegionName As String = CurrentFieldName(Table)
            ' Source table and source field are the target's own, and the comment is empty, so the
            ' rule reads and writes the same field.
            Return StoreRule(csRuleType, Table, RegionName, Join({Mode, Prio, Instruction, SecondInstruction, "", Table, RegionName}, csSep), Msg)
        End Function

        Friend Function SetPipedXBoostField(ByVal Mode As String, ByVal Prio As String, ByVal Instruction As String, ByVal SecondInstruction As String, ByVal Comment As String, ByVal SourceTable As String, ByVal SourceRegion As String, ByVal TargetTable As String, ByVal TargetRegion As String, ByRef Msg As String) As Boolean
            ' The key uses the target table and field. The source table and field go into value
            ' parts 5 and 6.
            Return StoreRule(csRuleType, TargetTable, TargetRegion, Join({Mode, Prio, Instruction, SecondInstruction, Comment, SourceTable, SourceRegion}, csSep), Msg)
        End Function

        Friend Function SetXBoosterFieldCurrentTrainingId(ByVal Mode As String, ByVal Prio As String, ByVal Instruction As String, ByVal SecondInstruction As String, ByVal Comment As String, ByVal SourceTable As String, ByVal SourceRegion As String, ByVal TargetTable As String, ByVal TargetRegion As String, ByRef Msg As String) As Boolean
            Return SetPipedXBoostField(Mode, Prio, Instruction, SecondInstruction, Comment, SourceTable, SourceRegion, TargetTable, TargetRegion, Msg)
        End Function

        ''' <summary>Stores whether the current field must be confirmed for this creditor ("1") or not ("0"), with the response text.</summary>
        Friend Function SetClearingField(ByVal Mode As String, ByVal Response As String, ByRef Msg As String) As Boolean
            Dim Table As String = ""
            ' A clearing value is the mode and response text, then the user.
            Return StoreRule(csClearingType, Table, CurrentFieldName(Table), Mode & csSep & Response, Msg)
        End Function

        Private Function DeleteRules(ByVal Kind As String, ByVal RegionName As String, ByRef Msg As String) As Boolean
            Dim Creditor As String = GetTrainingIdIfValid()
            If Creditor = "" Then Return False
            Dim Count As Integer = 0
            ' Rows are collected into a list before any is rewritten, so rewriting them does not
            ' disturb the scan.
            For Each Row As String() In RuleRows(Kind, Kind & "|" & Creditor & "|")
                ' An empty field name deletes all of the creditor's rules of this kind. Otherwise
                ' the key's last part must equal the name: "Amount" matches "XBOOST|4711||Amount"
                ' but not "…|NetAmount".
                If RegionName = "" OrElse Row(0).EndsWith("|" & RegionName) Then
                    ' Rows are not removed. Their type becomes the kind plus "-DELETED" and their
                    ' value is cleared.
                    Rows().InsertOrUpdateValues("", Row(0), Kind & "-DELETED", "", "")
                    Count += 1
                End If
            Next
            ' Msg holds the number of rows marked. It is left untouched when there is no creditor.
            Msg = CStr(Count)
            Return Count > 0
        End Function

        Friend Function DeleteXBoostField(ByRef Msg As String) As Boolean
            Dim Table As String = ""
            Return DeleteRules(csRuleType, CurrentFieldName(Table), Msg)
        End Function

        Friend Function DeleteXBoostFields(ByRef Msg As String) As Boolean
            Return DeleteRules(csRuleType, "", Msg)
        End Function

        Friend Function DeleteClearingField(ByRef Msg As String) As Boolean
            Dim Table As String = ""
            Return DeleteRules(csClearingType, CurrentFieldName(Table), Msg)
        End Function

        Private Function HasRule(ByVal Kind As String, ByVal RegionName As String) As Boolean
            Dim Creditor As String = GetTrainingIdIfValid()
            If Creditor = "" Then Return False
            For Each Row As String() In RuleRows(Kind, Kind & "|" & Creditor & "|")
                ' Same last-part match as DeleteRules, ignoring the table.
                If Row(0).EndsWith("|" & RegionName) Then Return True
            Next
            Return False
        End Function

        Friend Function IsXBoostField(ByVal Region As Region) As Boolean
            Return HasRule(csRuleType, Region.Name)
        End Function

        Friend Function IsClearingField(ByVal Region As Region) As Boolean
            Return HasRule(csClearingType, Region.Name)
        End Function

        ''' <summary>1 when the field must be confirmed for the document's creditor, 0 when it is stored as not to be confirmed, -1 when there is no rule.</summary>
        Friend Function GetClearingFieldInformation(ByVal Result As RID, ByVal Region As Region) As Integer
            ' Remembers the result so GetTrainingIdIfValid reads the creditor from this document.
            m_Result = Result
            Dim Creditor As String = GetTrainingIdIfValid()
            If Creditor = "" Then Return -1
            ' The prefix is the key with an empty table, so only rules stored without a table are
            ' found.
            For Each Row As String() In RuleRows(csClearingType, RuleKey(csClearingType, Creditor, "", Region.Name))
                ' The first matching row decides: a first value part of "1" gives 1, and any other
                ' text gives 0.
                Return IIf(Split(Row(1), csSep)(0) = "1", 1, 0)
            Next
            Return -1
        End Function

        ''' <summary>Whether approving the field is refused because the creditor's clearing rule wants it confirmed (and Active is set).</summary>
        Friend Function OnApproveClearingVsActive(ByVal Result As RID, ByVal Fld As Field, ByVal Active As Boolean) As Boolean
            ' Returns False only when Active is set and the creditor's clearing rule gives 1.
            ' Inactive, no creditor, no rule or a "0" rule all return True.
            If Not Active Then Return True
            Return GetClearingFieldInformation(Result, Fld) <> 1
        End Function

        Private Function RulesInformation(ByVal Kind As String, ByVal Found As CLanguageTransformer, ByVal NoneFound As CLanguageTransformer, ByVal NoCreditor As CLanguageTransformer) As String
            Dim Creditor As String = GetTrainingIdIfValid()
            ' Without a creditor, NoCreditor's text is used when given, otherwise message 24.
            If Creditor = "" Then Return If(NoCreditor, GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!")).Text
            Dim Lines As New List(Of String)
            For Each Row As String() In RuleRows(Kind, Kind & "|" & Creditor & "|")
                Dim Key As String() = Split(Row(0), "|")
                ' Each rule becomes one line through the Found pattern, with the parameters
                ' "creditor|field: value" and separators turned into spaces.
                Lines.Add(Transform(0, Found.CurrentPattern, Creditor & "|" & Key(3) & ": " & Replace(Row(1), csSep, " "), False).Text)
            Next
            ' With no rules, the NoneFound pattern gets the creditor id as its only parameter.
            If Lines.Count = 0 Then Return Transform(0, NoneFound.CurrentPattern, Creditor, False).Text
            Return Join(Lines.ToArray(), vbCrLf)
        End Function

        Friend Function GetXBoostFieldInformationOfCreditor(ByVal Found As CLanguageTransformer, ByVal NoneFound As CLanguageTransformer, Optional ByVal NoCreditor As CLanguageTransformer = Nothing) As String
            Return RulesInformation(csRuleType, Found, NoneFound, NoCreditor)
        End Function

        Friend Function GetXClearingFieldInformationOfCreditor(ByVal Found As CLanguageTransformer, ByVal NoneFound As CLanguageTransformer, Optional ByVal NoCreditor As CLanguageTransformer = Nothing) As String
            Return RulesInformation(csClearingType, Found, NoneFound, NoCreditor)
        End Function

        ''' <summary>Runs the creditor's post-processing rules on the result, by priority: 0 clears, 3 takes a sub-expression, 5 pipes sub-expressions, 7 exchanges two fields, 8 calculates.</summary>
        Friend Function int_ExecuteBooster(ByVal SuperDoc As SuperDoc, ByVal Result As RID, ByVal ReferenceField As String, ByVal ProjectExecution As Boolean, Optional ByVal OnCompleteExecution As Boolean = False, Optional ByVal OnlyActive As Boolean = False) As Integer
            ' The document and reference field are stored first so that GetTrainingIdIfValid reads
            ' this document's creditor. Both stay set after the run.
            m_Result = Result
            RegionName_TrainingId = ReferenceField
            Dim Creditor As String = GetTrainingIdIfValid()
            If Creditor = "" Then Return 0
            Dim Rules As List(Of String()) = RuleRows(csRuleType, csRuleType & "|" & Creditor & "|")
            ' Priorities are compared as numbers through Val, so "10" runs after "9", and an empty
            ' priority counts as 0. List.Sort is not stable, so rules with equal priority have no
            ' fixed order.
            Rules.Sort(Function(a, b) Val(Split(a(1), csSep)(1)).CompareTo(Val(Split(b(1), csSep)(1))))
            Dim Done As Integer = 0
            For Each Rule As String() In Rules
                ' Eight extra separators give P at least nine entries. A value of "0" gives P(0) =
                ' "0" and P(1) to P(8) = "", so short values never index out of range.
                Dim Key As String() = Split(Rule(0), "|"), P As String() = Split(Rule(1) & StrDup(8, csSep), csSep)
                ' An empty source field (part 6) makes the rule read from its own target field.
                Dim TargetName As String = Key(3), SourceName As String = IIf(P(6) = "", TargetName, P(6))
                ' A rule is skipped, and not counted, when its target or source field does not
                ' exist on this result.
                If Not Result.Regions.ItemExists(TargetName) OrElse Not Result.Regions.ItemExists(SourceName) Then Continue For
                Dim Target As Field = Result.Regions(TargetName).ToField(), Source As Field = Result.Regions(SourceName).ToField()
                Dim NewValue As String = ""
                Select Case P(0)
                    Case "0"
                        Target.Value.Text = ""
                    Case "3"
                        ' Part 2 is the expression. The target changes only when the search
                        ' reports a match.
                        If e_SearchRegExp(P(2), Source.Value.Text, NewValue, False, "") Then Target.Value.Text = NewValue
                    Case "5"
                        ' Passes the mode number, expression (part 2), comment (part 4), part 7
                        ' and second instruction (part 3).
                        e_PipedSubReg(Result, Source, Target, CInt(P(0)), P(2), P(4), P(7), P(3), False)
                    Case "7"
                        NewValue = Target.Value.Text
                        ' Exchanges the two texts. When source and target are the same field,
                        ' nothing changes.
                        Target.Value.Text = Source.Value.Text
                        Source.Value.Text = NewValue
                    Case "8"
                        e_CalculateAndTransfer(Result, Source, Target, P(2), False, "")
                    Case Else
                        ' Unknown modes are skipped without being counted.
                        Continue For
                End Select
                ' Counts every rule of a known mode that was reached, whether or not it changed a
                ' value.
                Done += 1
            Next
            Return Done
        End Function

#End Region

#Region "Dialogs"

        Friend Sub ShowSupportDialog()
            ' The window is reused until it has been disposed. Only a new window gets the booster
            ' reference.
            If m_SupportDialog Is Nothing OrElse m_SupportDialog.IsDisposed Then
                m_SupportDialog = New FrmSupport
                m_SupportDialog.Booster = Me
            End If
            m_SupportDialog.Show()
            ' Reloads after showing, so a reused window shows the current rules each time.
            m_SupportDialog.Reload()
        End Sub

        Friend Sub HideSupportDialog()
            ' Hiding keeps the window for reuse by ShowSupportDialog.
            If m_SupportDialog IsNot Nothing AndAlso Not m_SupportDialog.IsDisposed Then m_SupportDialog.Hide()
        End Sub

        ''' <summary>The RegExp test window on the field's text; returns the values as the user left them.</summary>
        Friend Function ShowREDialog(ByVal Result As RID, ByVal Fld As Field, ByVal Values As CFrmREData) As CFrmREData
            m_Result = Result
            ' Remembers the field, so rules stored after this dialog apply to it.
            m_Field = Fld
            Using Dialog As New FrmRegExp
                Dialog.Result = Result
                Dialog.CurrentRegion = Fld
                ' Without Values, the dialog keeps its own starting values.
                If Values IsNot Nothing Then Dialog.Values = Values
                If Fld IsNot Nothing Then Dialog.Content = Fld.Value.Text
                Dialog.ShowDialog()
                ' The values are read before Using disposes the dialog.
                Return Dialog.Values
            End Using
        End Function

        ''' <summary>The booster command window (two instructions and a comment); True when left with OK.</summary>
        Friend Function ShowSimpleDialog(ByRef Values As CFrmREData, ByVal Title As CLanguageTransformer, ByVal Label1 As CLanguageTransformer, ByVal Label2 As CLanguageTransformer, ByVal Comment As CLanguageTransformer, ByVal OkText As CLanguageTransformer, ByVal CancelText As CLanguageTransformer, Optional ByVal TestText As CLanguageTransformer = Nothing) As Boolean
            ' Title, Label1, OkText and CancelText are always read, so they must be given. Label2,
            ' Comment and TestText may be Nothing.
            If Values Is Nothing Then Values = New CFrmREData
            Using Dialog As New FrmBoost
                Dialog.Titel = Title.Text
                Dialog.Label1 = Label1.Text
                If Label2 IsNot Nothing Then Dialog.Label2 = Label2.Text
                If Comment IsNot Nothing Then Dialog.Comment = Comment.Text
                Dialog.ButtonTextOk = OkText.Text
                Dialog.ButtonTextCancel = CancelText.Text
                If TestText IsNot Nothing Then Dialog.ButtonTextTest = TestText.Text
                Dialog.Text1 = Values.FrmValueRE1
                Dialog.Text2 = Values.FrmValueRE2
                Dialog.ShowDialog()
                ' On cancel, Values keeps its earlier texts, apart from a new instance created
                ' above.
                If Not Dialog.FormResult Then Return False
                Values.FrmValueRE1 = Dialog.Text1
                Values.FrmValueRE2 = Dialog.Text2
                Return True
            End Using
        End Function

        Friend Function ShowSimpleBoosterDialog(ByVal Result As RID, ByVal Fld As Field, ByRef Values As CFrmREData, ByVal Title As CLanguageTransformer, ByVal Label1 As CLanguageTransformer, ByVal Label2 As CLanguageTransformer, ByVal Comment As CLanguageTransformer, ByVal OkText As CLanguageTransformer, ByVal CancelText As CLanguageTransformer, Optional ByVal TestText As CLanguageTransformer = Nothing) As Boolean
            m_Result = Result
            m_Field = Fld
            If Values Is Nothing Then Values = New CFrmREData
            ' The field's text is stored as the values' content before the shared dialog opens.
            If Fld IsNot Nothing Then Values.FrmValueContent = Fld.Value.Text
            Return ShowSimpleDialog(Values, Title, Label1, Label2, Comment, OkText, CancelText, TestText)
        End Function

#End Region

    End Class

End Namespace
