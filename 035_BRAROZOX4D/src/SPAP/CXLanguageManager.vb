' Builds lookup tables of region headings and of error and custom message patterns from a
' CXLanguageDGraph. First it reads the LANGUAGES row to map two-letter language codes to column
' indexes. Then it picks one column, either the requested language or, for some roles, the UI
' language, and loads every pattern and heading row into two CXLanguageProxy stores. The stored
' patterns come back as CLanguageTransformer objects. These objects update regions in a
' recognition result and are saved to, and restored from, a string property on top-level
' documents.
Imports Zendelor.AddIn

Namespace SPAP
Friend Class CXLanguageManager
    Private LRegionHeadings As CXLanguageProxy
    Private LErrorPattern As CXLanguageProxy
    Private _CurrentLanguage As String = "DE" ' Client_DynamicLanguage ermitteln
    Private _DefaultLanguage As String = "DE" ' Client_DynamicLanguage ermitteln

    ''' <summary>
    ''' Maps a two-letter language code to its 1-based column index, 1..16.
    ''' </summary>
    Private _AvailableLanguages As New Dictionary(Of String, Integer)
    Public ReadOnly Property AvailableLanguages() As Dictionary(Of String, Integer)
        Get
            Return _AvailableLanguages
        End Get
    End Property

    Public ReadOnly Property CurrentLanguage() As String
        Get
            Return _CurrentLanguage
        End Get
    End Property

    Public ReadOnly Property DefaultLanguage() As String
        Get
            Return _DefaultLanguage
        End Get
    End Property

    ''' <summary>
    ''' This is the only place AvailableLanguages is emptied.
    ''' </summary>
    Public Sub ClearProxy()
        LRegionHeadings.ClearAll()
        LErrorPattern.ClearAll()
        _AvailableLanguages.Clear()
    End Sub

    Public Function LoadProxys(ByVal NewLanguage As String, ByVal LanguageContainer As CXLanguageDGraph, ByVal UseDaynamicLanguage As Boolean) As Boolean
        Dim Liste() As String
        Dim iCnt As Integer
        Dim MyLanguageIndex As Integer

        ' Set before the lookup, so the requested code is reported even when it is not in the
        ' container.
        _DefaultLanguage = NewLanguage
        _CurrentLanguage = NewLanguage
        LRegionHeadings.ClearAll()
        LErrorPattern.ClearAll()

        ' For an empty container the function returns False, leaving both proxies cleared.
        If LanguageContainer.Count <= 0 Then Exit Function
        ' Read the LANGUAGES row to get the available languages
        LanguageContainer.ResetIndex()
        For iCnt = 1 To LanguageContainer.Count()
            ReDim Liste(LanguageContainer.MaxItemsInList - 1)
            If LanguageContainer.GetNextRow(Liste) Then
                ' Only the first LANGUAGES row is used. Liste(L) holds column L-1, so "EN English"
                ' in Liste(3) maps "EN" to 2. For a repeated code the first one wins, and codes
                ' from earlier calls stay in the dictionary.
                If Liste(0) = "LANGUAGES" Then
                    Dim L As Integer
                    For L = 2 To LanguageContainer.MaxItemsInList - 1
                        Dim TempS As String = Left(Trim(Liste(L)), 2)
                        If TempS <> "" Then
                            If AvailableLanguages.ContainsKey(TempS) = False Then
                                AvailableLanguages.Add(TempS, L - 1)
                            End If
                        End If
                    Next
                    Exit For
                End If
            End If
        Next


        ' Now Read every Field
        MyLanguageIndex = 0
        If AvailableLanguages.ContainsKey(NewLanguage) Then
            MyLanguageIndex = AvailableLanguages.Item(NewLanguage)
            _DefaultLanguage = NewLanguage
            _CurrentLanguage = NewLanguage

        End If

        ' The override applies only when the component role contains Verify or Supervisor and the
        ' UI language appears in the LANGUAGES row. DefaultLanguage keeps the requested code.
        If UseDaynamicLanguage Then
            If Not App Is Nothing Then
                If InStr(App.ComponentRole, "Verify") > 0 Or InStr(App.ComponentRole, "Supervisor") > 0 Then
                    Dim DynLanguage As String = AccPayGlobals.gSPCore.GetUILanguage
                    If AvailableLanguages.ContainsKey(DynLanguage) Then
                        MyLanguageIndex = AvailableLanguages.Item(DynLanguage)
                        _CurrentLanguage = DynLanguage
                        log_debug("LoadLanguage", "Switching from default " & _DefaultLanguage & " to language " & _CurrentLanguage)
                    End If
                End If

            End If
        End If
        ' With no usable column the function returns False and the proxies stay empty.
        If MyLanguageIndex <= 0 Then Exit Function
        Dim PatternID, TypeHead, Comment As String
        LanguageContainer.ResetIndex()
        For iCnt = 1 To LanguageContainer.Count()
            ReDim Liste(LanguageContainer.MaxItemsInList - 1)
            If LanguageContainer.GetNextRow(Liste) = False Then Continue For
            ' A language index of 2 reads Liste(3), the L2 column.
            If MyLanguageIndex > 0 And MyLanguageIndex <= LanguageContainer.MaxLanguages Then
                Comment = Liste(1 + MyLanguageIndex)
            Else
                Comment = ""
            End If
            If Not Liste(1) Is Nothing Then
                ' Numeric keys store ERRORPATTERN under the positive id and CUSTOMPATTERN under
                ' the negated id, so key "5" becomes 5 or -5 in the same proxy without collision.
                ' Non-numeric HEADING rows are keyed by their text, and other row types are
                ' skipped.
                If MyIsNumeric(Liste(1)) Then
                    PatternID = Liste(0)
                    Select Case PatternID
                        Case "ERRORPATTERN"
                            LErrorPattern.SetItem(CInt(Liste(1)), Comment, Liste)
                        Case "CUSTOMPATTERN"
                            LErrorPattern.SetItem(-1 * CInt(Liste(1)), Comment, Liste)
                    End Select
                Else
                    TypeHead = Liste(0)
                    Select Case TypeHead
                        Case "HEADING"
                            LRegionHeadings.SetItem(Liste(1), Comment, Liste)
                    End Select
                End If
            End If
        Next iCnt
        Return True
    End Function
    ''' <summary>
    ''' An index of zero or below skips the proxy and returns a transformer with id 0 that wraps the
    ''' given comment.
    ''' </summary>
    Public Function ErrorPattern(ByVal Index As Integer, ByVal Comment As String) As CLanguageTransformer
        If Index > 0 Then
            Return LErrorPattern.GetItem(Index, Comment)
        Else
            Return New CLanguageTransformer(0, Comment)
        End If
    End Function
    Public Function CustomPattern(ByVal Index As Integer, ByVal Pattern As String) As CLanguageTransformer
        If Index > 0 Then
            ' The id is negated to reach the custom entries that LoadProxys stored with negative
            ' keys.
            Return LErrorPattern.GetItem(-1 * Index, Pattern)
        Else
            Return New CLanguageTransformer(0, Pattern)
        End If
    End Function
    ''' <summary>
    ''' Returns Comment as it stands after GetItem, which is the caller's value if GetItem leaves it
    ''' alone.
    ''' </summary>
    Public Function Headings(ByVal Index As String, ByVal Comment As String) As String
        LRegionHeadings.GetItem(Index, Comment)
        Return Comment
    End Function
    Public Function ContainsErrorPattern(ByVal Index As Integer) As Boolean
        Return LErrorPattern.Contains(Index)
    End Function
    Public Sub New()
        MyBase.New()
        LRegionHeadings = New CXLanguageProxy()
        LErrorPattern = New CXLanguageProxy()
    End Sub
    Public Function PatternStore2DocProperty(ByVal SuperDoc As DCore.SuperDoc, ByVal Result As DRID.RID, ByVal PropertyName As String, ByVal Key As String, ByVal Message As CLanguageTransformer) As Boolean
        ' Only documents at Level 1 are stored. Any other level returns False without writing.
        If SuperDoc.Level <> 1 Then Exit Function
        ' A missing message stores an empty string.
        If Message Is Nothing Then
            Return AccPayGlobals.gSPCore.SaveDocModelSPAPProperty(SuperDoc, PropertyName, "", True)
        End If
        Return AccPayGlobals.gSPCore.SaveDocModelSPAPProperty(SuperDoc, PropertyName, Message.StoreToString(Key), False)
    End Function
    Public Function PatternClearStorageProperty(ByVal SuperDoc As DCore.SuperDoc, ByVal PropertyName As String) As Boolean
        ' Returns True only when the save succeeds, otherwise False.
        If AccPayGlobals.gSPCore.SaveDocModelSPAPProperty(SuperDoc, PropertyName, "", True) Then Return True
    End Function
    Public Function PatterUpdate(ByVal SuperDoc As DCore.SuperDoc, ByVal Result As DRID.RID, ByVal Msg As String) As Boolean
        ' With nothing to walk, it returns True.
        If Result Is Nothing Then Return True
        If Result.Regions Is Nothing Then Return True
        Dim Region, SRegion As DRID.Region, Table As DRID.Table, Row As DRID.Row

        ' Text regions and whole tables are updated. Inside a table, only cells that are text
        ' regions are updated.
        For Each Region In Result.Regions
            If Region.RegionType = DRID.ERegionType.RT_TEXTREGION Then
                eUpdateRegion(Region)
            ElseIf Region.RegionType = DRID.ERegionType.RT_TABLE Then
                eUpdateRegion(Region)
                Table = Region.ToTable()
                For Each Row In Table.Rows
                    For Each SRegion In Row.Regions
                        If SRegion.RegionType = DRID.ERegionType.RT_TEXTREGION Then
                            eUpdateRegion(SRegion)
                        End If
                    Next
                Next
            End If
        Next
    End Function
    Private Function eUpdateRegion(ByVal Region As DRID.Region) As Boolean
        Dim Transform As New CLanguageTransformer
        Dim Pattern As String = ""
        Dim InternalPattern As String = ""
        ' The sign of the id decides the path: positive uses an error pattern, negative uses a
        ' custom pattern, and zero leaves the region unchanged.
        Dim PatternID As Integer = Transform.GetPatternIDFromIRegion(Region, Pattern, InternalPattern)
        Dim Transformer As CLanguageTransformer = Nothing
        If PatternID > 0 Then
            Transformer = Me.ErrorPattern(PatternID, Pattern)
        ElseIf PatternID < 0 Then
            Transformer = Me.CustomPattern(-1 * PatternID, Pattern)
        End If
        If Not IsNothing(Transformer) Then
            ' The internal parameters read from the region are applied before the update.
            Transformer.InternalParameters = InternalPattern
            Transformer.UpdateRegion(Region)
        End If
    End Function
    Public Function PatternLoadFromDocProperty(ByVal SuperDoc As DCore.SuperDoc, ByVal Result As DRID.RID, ByVal PropertyName As String, ByVal Key As String, ByRef Msg As CLanguageTransformer, ByRef AppliedMsg As String) As Boolean
        Dim Transform As New CLanguageTransformer
        Dim Timestamp As String
        Dim LoadedMsg As String
        Dim LoadedPattern As String
        Dim LoadedParameters As String
        Dim lpatternid As Integer
        ' Every failure jumps to PatternLoadFail, which clears Msg and returns False.
        If SuperDoc.Level <> 1 Then GoTo PatternLoadFail

        Dim SavedValue As String = AccPayGlobals.gSPCore.LoadDocModelSPAPProperty(SuperDoc, PropertyName, "")
        If SavedValue = "" Then GoTo PatternLoadFail

        Timestamp = ""
        LoadedMsg = ""
        LoadedPattern = ""
        LoadedParameters = ""
        ' A string that cannot be parsed also ends at PatternLoadFail.
        If Transform.LoadFromString(SavedValue, Timestamp, lpatternid, LoadedMsg, LoadedPattern, LoadedParameters) Then
            If lpatternid > 0 Then
                Msg = Me.ErrorPattern(lpatternid, LoadedPattern)
                Msg.InternalParameters = LoadedParameters
                AppliedMsg = LoadedMsg
            ElseIf lpatternid < 0 Then
                Msg = Me.CustomPattern(-1 * lpatternid, LoadedPattern)
                Msg.InternalParameters = LoadedParameters
                AppliedMsg = LoadedMsg
            Else
                ' An id of 0 builds the transformer directly from the loaded pattern instead of
                ' looking it up in the proxy.
                AppliedMsg = LoadedMsg
                Msg = New CLanguageTransformer(0, LoadedPattern)
                Msg.InternalParameters = LoadedParameters
            End If
            Return True
        End If
PatternLoadFail:
        Msg = Nothing
        Return False
    End Function
End Class
End Namespace
