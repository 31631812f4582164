' Holds the add-in's shared state and helper routines. It keeps the host controller, the support
' storage, the language proxy and the mode flags behind properties. It also writes log entries,
' filters and rewrites strings, searches a database table while tolerating leading zeros, fetches
' field regions from a result, and evaluates formulas into target fields or strings. App must be
' assigned before any logging, searching or calculating, because those members dereference it
' directly, and the support storage must be set before gSupportLogBooster is turned on. Most
' members rewrap failures as ApplicationException and keep the original as the inner exception, so
' callers see a single exception type.
Imports ZendeLor.AddIn.DCore
Imports BRAROZO.X4D.SPAP.modBase
Namespace SPAP
Module modBooster

    Public Const csLicenseKey As String = "Context_AccPay"
    ' !!!! Never change this constants !!!!
    Public Const LxRegionHeadings As String = "HEADING"
    Public Const LxErrorPattern As String = "ERRORPATTERN"
    Public Const LxCustom As String = "CUSTOMPATTERN"
    Public Const LxLanguage As String = "LANGUAGES"
    ''' <summary>
    ''' This is the only value that turns BoosterActivated on when it is assigned to
    ''' BoosterActivate.
    ''' </summary>
    Friend Const MyBaseStr = "CONFIGDEVELOPER"
    Public Const m_SPAttributName As String = "SPLanguage"

#Region "Attributes"
    Public Const CAT_OK As Short = 0

    ''' <summary>
    ''' Host controller used by log_always, the searches and both calculation routines; it stays
    ''' Nothing until App is assigned.
    ''' </summary>
    Private m_App As Zendelor.AddIn.DCore.Controller
    ''' <summary>
    ''' Support storage that receives a second copy of each log_always entry while
    ''' gSupportLogBooster is True.
    ''' </summary>
    Private m_Support As CSupportStorage

    Private m_DebugModus As Boolean = False
    Private m_DeveloperMode As Boolean = False
    Private m_LanguageProxy As CXLanguageProxy = Nothing
    ''' <summary>
    ''' Public field with no property, so any module can switch support logging on or off directly.
    ''' </summary>
    Public gSupportLogBooster As Boolean = False
#End Region

#Region "Properties"
    Private m_BoosterActivated As Boolean = False
    ''' <summary>
    ''' Read-only flag that only BoosterActivate can set; nothing in this module sets it back to
    ''' False.
    ''' </summary>
    Friend ReadOnly Property BoosterActivated As Boolean
        Get
            Try
                Return m_BoosterActivated
            Catch ex As Exception
                ' The same catch pattern recurs throughout the module: the exception is rethrown
                ' as ApplicationException with the original as inner, and when the caught
                ' exception already has an inner exception, its stack trace is appended to the
                ' message.
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Write-only switch. Any value other than MyBaseStr is ignored rather than clearing the flag,
    ''' so activation is one-way for the life of the module.
    ''' </summary>
    Friend WriteOnly Property BoosterActivate As String
        Set(value As String)
            Try
                If value = MyBaseStr Then
                    m_BoosterActivated = True
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Support storage that log_always writes to when gSupportLogBooster is True.
    ''' </summary>
    Friend Property intSupport As CSupportStorage
        Get
            Try
                Return m_Support
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(value As CSupportStorage)
            Try
                m_Support = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Controller used for logging, database access and decimal formatting; callers must set it
    ''' before using those members.
    ''' </summary>
    Friend Property App As Zendelor.AddIn.DCore.Controller
        Get
            Try
                Return m_App
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(value As Zendelor.AddIn.DCore.Controller)
            Try
                m_App = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Friend Property LanguageProxy As CXLanguageProxy
        Get
            Try
                Return m_LanguageProxy
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(value As CXLanguageProxy)
            Try
                m_LanguageProxy = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Friend Property BoosterDebugModus As Boolean
        Get
            Try
                Return m_DebugModus
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(value As Boolean)
            Try
                m_DebugModus = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Friend Property DeveloperMode As Boolean
        Get
            Try
                Return m_DeveloperMode
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(value As Boolean)
            Try
                m_DeveloperMode = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Built on every read from the file version of the executing assembly's file, so it tracks the
    ''' deployed binary rather than the assembly version attribute.
    ''' </summary>
    Friend ReadOnly Property VersionString As String
        Get
            Try
                Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)


                Return "DBooster V" + fvi.FileMajorPart.ToString + "." + fvi.FileMinorPart.ToString + "." + fvi.FileBuildPart.ToString + " Revision " + fvi.FilePrivatePart.ToString
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property
#End Region

#Region "BOOSTER LOGS"

    ''' <summary>
    ''' Writes an info entry to the host log on every call, whatever the debug or developer flags
    ''' say; FunctionName becomes the entry's function field.
    ''' </summary>
    Friend Sub log_always(ByVal FunctionName As String, ByVal msg As String)
        Try
            m_App.LogMessage(ELogMsgSource.MsgSourceCOM, ELogMsgCategory.InfoMsg, "Verify", FunctionName, msg, Nothing)
            ' The second log target is written only when the flag is set, and at that point
            ' m_Support must already be assigned.
            If gSupportLogBooster = True Then m_Support.Log.Add(SupportLogEventType.InfoEvent, "Booster", FunctionName, msg)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Sub

#End Region

#Region "String Filter"
    ''' <summary>
    ''' Converts text to Double without throwing: an empty string or text that CDbl rejects both
    ''' give 0. CDbl follows the current culture, so "1,5" and "1.5" may convert differently from
    ''' machine to machine.
    ''' </summary>
    Private Function Val(ByVal expr As String) As Double
        Try
            Dim Result As Double

            If expr = "" Then
                Result = 0
            Else
                Try
                    ' The inner Try maps conversion failures to 0, so the outer catch only sees
                    ' failures outside the conversion.
                    Result = CDbl(expr)
                Catch eX As Exception
                    Result = 0
                End Try
            End If
            Return Result
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    'Need for filtering
    Friend Function GetUserName() As String
        Dim ThisString As String
        Try
            ' Returns the login name of the account running the process, not a name taken from the
            ' host application.
            ThisString = System.Environment.UserName
            Return ThisString
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    'Filter Functions
    'Input:              Str(1)   = <Eastern-France-74 Widgy Street_----Zip Code_Widgets Company>
    'Replace Chars:      Str(2)   = <-|_|----~___>
    'Allowed Chars:      Strin(3) = <aAbBcC.,1234567890> 
    'Returned Value are: Str(4)   = <East_Eastern.France.74WidgyStreet_Zip_Code_WidgetsCompany >
    'Returned Value Code:Str(4)   = <East_Eastern.France.74WidgyStreet_Zip_Code__WidgetsCompany >
    Friend Function Filter_AllowedChars(ByVal Input As String, ByVal AllowedChars As String, ByVal ReplaceChars As String, Optional ByVal MakeSmallLetters As Boolean = True) As String
        Try
            Dim Result As String = ""
            Dim TextStr As String = Input

            ' Lowercasing happens before replacement and filtering, so with the default True both
            ' the replacement pairs and AllowedChars must be written in lowercase to match
            ' letters.
            If MakeSmallLetters = True Then
                TextStr = LCase(TextStr)
            End If
            ' replace special chars
            If ReplaceChars <> "" Then
                Dim Replacements() As String
                ' ReplaceChars is a list of from~to pairs separated by "|"; the pairs are applied
                ' in order, so a later pair also sees the text produced by earlier ones.
                Replacements = Split(ReplaceChars, "|")
                Dim FromUBound As Integer
                For FromUBound = LBound(Replacements) To UBound(Replacements)
                    Dim Replacement() As String
                    Replacement = Split(Replacements(FromUBound), "~")
                    ' An entry without exactly one "~" is skipped silently here, unlike the
                    ' two-argument Filter_ReplaceChars, which throws.
                    If UBound(Replacement) = 1 Then
                        If InStr(TextStr, Replacement(0)) > 0 Then
                            TextStr = Replace(TextStr, Replacement(0), Replacement(1))
                        End If
                    End If
                Next
            End If
            ' clean up not-allowed chars
            Dim iPosition As Integer
            ' Keeps only characters that appear somewhere in AllowedChars. Input "A-b" with pair
            ' "-~." and allowed "ab." becomes "a-b", then "a.b", and stays "a.b"; an empty
            ' AllowedChars gives an empty result.
            For iPosition = 1 To Len(TextStr)
                Dim ThisChar As String = Mid(TextStr, iPosition, 1)
                If InStr(AllowedChars, ThisChar) > 0 Then
                    Result = Result + ThisChar
                End If
            Next
            Return Result
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function
    'Filter all chars in the string [Dust] out of the string [Input]
    Friend Function Filter_DustChars(ByVal Input As String, ByVal Dust As String) As String
        Try
            ' The function name doubles as the accumulator, starting from Input; an empty Dust
            ' returns Input unchanged.
            Filter_DustChars = Input
            Dim i As Integer
            For i = 1 To Len(Dust)
                ' Each character of Dust is removed everywhere it occurs, one pass per Dust
                ' character, so repeated Dust characters only cost extra passes.
                Filter_DustChars = Filter_DustChars.Replace(Mid(Dust, i, 1), "")
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function
    'Returns a string [Input] were every char in [Found] is replaced by the according char in [Replace]
    Friend Function Filter_ReplaceChars(ByVal Input As String, ByVal FoundChars As String, ByVal ReplaceChars As String) As String
        Try
            ' Maps characters by position: the i-th character of FoundChars becomes the i-th
            ' character of ReplaceChars.
            Filter_ReplaceChars = Input
            ' Lists of different length cannot be paired, so the input comes back untouched
            ' instead of raising an error.
            If Len(FoundChars) <> Len(ReplaceChars) Then
                Return Input
            End If

            Dim i As Integer
            For i = 1 To Len(FoundChars)
                ' Pairs are applied one after another over the whole string, so they can chain.
                ' Input "ab" with FoundChars "ab" and ReplaceChars "ba" becomes "bb" after the
                ' first pass and "aa" after the second.
                Filter_ReplaceChars = Filter_ReplaceChars.Replace(Mid(FoundChars, i, 1), Mid(ReplaceChars, i, 1))
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same from~to|from~to format as Filter_AllowedChars, but without lowercasing or character
    ''' filtering, and multi-character search strings are allowed.
    ''' </summary>
    Friend Function Filter_ReplaceChars(ByVal Input As String, ByVal Replacements As String) As String
        Try
            Filter_ReplaceChars = Input
            If Replacements <> "" Then
                Dim ReplaceList() As String
                ReplaceList = Split(Replacements, "|")
                If ReplaceList.Length > 0 Then
                    Dim FromUbound As Integer
                    For FromUbound = 0 To (ReplaceList.Length - 1)
                        Dim Replacement() As String
                        Replacement = Split(ReplaceList(FromUbound), "~")
                        If Replacement.Length = 2 Then
                            Filter_ReplaceChars = Replace(Filter_ReplaceChars, Replacement(0), Replacement(1))
                        Else
                            ' A malformed entry aborts the whole call, and an empty entry counts
                            ' as malformed: "a~b|" fails on the empty text after the "|". The
                            ' catch below then wraps this exception a second time.
                            Throw New ApplicationException("CNorm:Unkown replacement " + ReplaceList(FromUbound) + " in " + Replacements)
                        End If
                    Next
                End If
            End If
            Return Filter_ReplaceChars
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Counts positions in InputStr whose character occurs anywhere in SpecialChars. "a,b,,c" with
    ''' "," gives 3, and repeating a character in SpecialChars does not count it twice.
    ''' </summary>
    Friend Function CountOccurenceOfChars(ByVal InputStr As String, ByVal SpecialChars As String) As Integer
        Dim iPosition As Integer
        Try
            CountOccurenceOfChars = 0
            For iPosition = 1 To Len(InputStr)
                If InStr(SpecialChars, Mid(InputStr, iPosition, 1)) > 0 Then
                    CountOccurenceOfChars = CountOccurenceOfChars + 1
                End If
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    'Needs to  have leadingZeros deleted from values

    Friend Function int_FullMatchIgnoringLeadingZeros(ByVal tableName As String, ByVal columns As Object, ByVal values As Object, ByVal maxCount As Integer) As Integer()
        ' A bound of -1 gives an empty array, which is what comes back when no search matches.
        Dim MySearchResult(-1) As Integer
        Dim mySearchValue As String
        Dim myColumn As String
        Dim failedCount As Integer
        Dim failedString As String
        Dim jCount As Integer
        Try
            ' if you search for only one column and value we speed it up
            If Not IsArray(values) Then
                ' Only the single-value path removes spaces and leading zeros from the search
                ' value; the multi-value path passes its last value on as given.
                mySearchValue = Replace(CType(values, String), " ", "")
                mySearchValue = String_DeleteLeadingZeros(mySearchValue)
                myColumn = CStr(columns)
                ' The probe looks for rows whose column equals "0", "00", "000" and so on, and
                ' stops at the first all-zero string that matches nothing. failedCount ends up as
                ' the number of lengths that did match.
                failedCount = 0
                failedString = "0"
                'First we see how many zero should we add
                While ConvertToIntArray(App.Utilities.CATDatabase.FullMatch(tableName, New String() {myColumn}, New String() {failedString}, New ZendeLor.AddIn.DCAT.EDBSearchMode() {ZendeLor.AddIn.DCAT.EDBSearchMode.DBOr}, 1)).GetUpperBound(0) > -1
                    failedCount = failedCount + 1
                    failedString = failedString + "0"
                End While
                ' Tries the stripped value with 0, 1, … failedCount leading zeros in that order,
                ' using a contains search limited to maxCount hits. With failedCount 2 and value
                ' "42", it tries "42", "042" and "0042" and returns the first non-empty result.
                failedString = ""
                For jCount = 0 To failedCount
                    MySearchResult = ConvertToIntArray(App.Utilities.CATDatabase.FullMatch(tableName, New String() {myColumn}, New String() {failedString + mySearchValue}, New ZendeLor.AddIn.DCAT.EDBSearchMode() {ZendeLor.AddIn.DCAT.EDBSearchMode.DBContains}, maxCount))
                    If MySearchResult.GetUpperBound(0) > -1 Then
                        Exit For
                    End If
                    failedString = failedString + "0"
                Next
                Return MySearchResult
            Else
                'we have an array to search for
                Dim valuesString() As String
                Dim columnsString() As String

                ' columns and values must have the same length, because the copies below index
                ' both arrays with the bound of columns.
                valuesString = ConvertToStringArray(values)
                columnsString = ConvertToStringArray(columns)
                'delete leading defaultCharacters - we delete first the values then columns
                If valuesString.GetUpperBound(0) = 0 Then
                    ' A single-element array is treated the same as a scalar call, which also ends
                    ' the recursion below.
                    Return int_FullMatchIgnoringLeadingZeros(tableName, columnsString(0), valuesString(0), maxCount)
                End If
                ' Drops the last column and value, then solves the shorter list recursively, so
                ' the first criteria narrow the rows before the last one is applied.
                Dim columnsString2(columnsString.GetUpperBound(0) - 1) As String
                Dim valuesString2(valuesString.GetUpperBound(0) - 1) As String
                For jCount = 0 To columnsString.GetUpperBound(0) - 1
                    columnsString2(jCount) = columnsString(jCount)
                    valuesString2(jCount) = valuesString(jCount)
                Next
                Dim searchResultTemp() As Integer = ConvertToIntArray(int_FullMatchIgnoringLeadingZeros(tableName, columnsString2, valuesString2, maxCount))
                ' When the shorter search finds nothing, that empty result is returned as is and
                ' the last criterion is never tried.
                If searchResultTemp.GetUpperBound(0) > -1 Then
                    ReDim valuesString2(valuesString.GetUpperBound(0))
                    ReDim columnsString2(columnsString.GetUpperBound(0))
                    ' Every criterion except the last is searched with contains; the last one
                    ' switches between the OR probe and contains below.
                    Dim mySearchMode(valuesString.GetUpperBound(0)) As ZendeLor.AddIn.DCAT.EDBSearchMode
                    For jCount = 0 To valuesString.GetUpperBound(0)
                        valuesString2(jCount) = valuesString(jCount)
                        columnsString2(jCount) = columnsString(jCount)
                        mySearchMode(jCount) = ZendeLor.AddIn.DCAT.EDBSearchMode.DBContains
                    Next
                    'we have to make the last criterium look at the primary value(normalised)
                    mySearchMode(mySearchMode.GetUpperBound(0)) = ZendeLor.AddIn.DCAT.EDBSearchMode.DBOr
                    'as searchResult is dependant on all the other columns we search first for this one and then the others combined
                    For Each iSearchResult As Integer In searchResultTemp
                        mySearchMode(mySearchMode.GetUpperBound(0)) = ZendeLor.AddIn.DCAT.EDBSearchMode.DBOr
                        ' For each row found, the second-to-last value is replaced by what that
                        ' row actually stores in the second-to-last column, so the final search is
                        ' tied to that row's value.
                        valuesString2(valuesString.GetUpperBound(0) - 1) = App.Utilities.CATDatabase.Select(tableName, columnsString2(columnsString2.GetUpperBound(0) - 1), iSearchResult)
                        'First we see how many zero should we add
                        failedCount = 0
                        ' Same zero-length probe as the scalar path, but run together with the
                        ' other criteria of the current row.
                        failedString = "0"
                        valuesString2(valuesString2.GetUpperBound(0)) = failedString
                        While ConvertToIntArray(App.Utilities.CATDatabase.FullMatch(tableName, columnsString2, valuesString2, mySearchMode, 1)).GetUpperBound(0) > -1
                            failedCount = failedCount + 1
                            failedString = failedString + "0"
                            valuesString2(valuesString2.GetUpperBound(0)) = failedString
                        End While
                        failedString = ""
                        mySearchMode(mySearchMode.GetUpperBound(0)) = ZendeLor.AddIn.DCAT.EDBSearchMode.DBContains
                        ' Prefixes the original last value with 0 to failedCount zeros and returns
                        ' as soon as a search hits; if no row produces a hit, the empty result of
                        ' the last attempt is returned.
                        For jCount = 0 To failedCount
                            valuesString2(valuesString2.GetUpperBound(0)) = failedString + valuesString(valuesString2.GetUpperBound(0))
                            MySearchResult = ConvertToIntArray(App.Utilities.CATDatabase.FullMatch(tableName, columnsString2, valuesString2, mySearchMode, maxCount))
                            If MySearchResult.GetUpperBound(0) > -1 Then
                                Return MySearchResult
                            End If
                            failedString = failedString + "0"
                        Next
                    Next
                Else
                    Return searchResultTemp
                End If

            End If

            Return MySearchResult
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the named region as a field only when it exists and is of field type; otherwise
    ''' ThrowException is called if ThrowError is True.
    ''' </summary>
    Friend Function Result_GetIField(ByVal Result As ZendeLor.AddIn.DRID.RID, ByVal RegionName As String, Optional ByVal ThrowError As Boolean = True) As ZendeLor.AddIn.DRID.Field
        Try
            If Result.Regions.ItemExists(RegionName) Then
                Dim oRegion As ZendeLor.AddIn.DRID.Region
                oRegion = Result.Regions.Item(RegionName)
                If oRegion.RegionType = ZendeLor.AddIn.DRID.ERegionType.RegionTypeField Then
                    Return oRegion.ToField
                Else
                    If ThrowError = True Then
                        ThrowException("Region " + RegionName + " is not a IField")
                    End If

                End If
            Else
                If ThrowError = True Then
                    ThrowException("Region " + RegionName + " is unkown")
                End If
            End If
            ' Reached when ThrowError is False and the region is missing or is not a field, so
            ' callers that pass False must check for Nothing.
            Return Nothing
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    Friend Function e_CalculateAndTransfer(ByVal Result As ZendeLor.AddIn.DRID.RID, ByVal oSRegion As ZendeLor.AddIn.DRID.Field, _
                                        ByVal oTRegion As ZendeLor.AddIn.DRID.Field, ByVal MathStr As String, _
                                        ByVal ReplaceIfFailed As Boolean, ByVal Replacement As String, _
                                        Optional ByVal Precision As String = "0") As Boolean
        Try
            ' Precision is converted before anything else, so text that CInt rejects fails the
            ' call before the target is touched.
            Dim dPrecision As Integer = CInt(Precision)
            Dim Msg As String = ""

            Dim CalculationObj As CCalculate
            CalculationObj = New CCalculate

            Dim iCalc As Double
            Dim myStr As String = oTRegion.Value.Text

            ' Evaluates MathStr against the result and the App controller; a non-empty ErrMsg
            ' afterwards, not an exception, is what marks a failed calculation.
            iCalc = CalculationObj.Calculate(Result, App, MathStr)

            Msg = CalculationObj.ErrMsg
            If CalculationObj.ErrMsg <> "" Then
                If ReplaceIfFailed = True Then
                    ' The source's properties are copied into the target first, and the text is
                    ' written afterwards, so the final text is always the replacement value
                    ' whatever AssignEx copied.
                    oTRegion.AssignEx(oSRegion)
                    oTRegion.Value.Text = Replacement

                End If
                Return False
            End If

            ' On success the target is also copied from the source, then given the result
            ' formatted with dPrecision decimals by the host utility.
            oTRegion.AssignEx(oSRegion)
            oTRegion.Value.Text = App.Utilities.DecimalFromVariant(iCalc, dPrecision)


            Return True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' String form of e_CalculateAndTransfer: the target text is passed ByRef and written back in
    ''' place, and Msg returns the calculator's error text, which is empty on success.
    ''' </summary>
    Friend Function CalculateAndTransfer(ByVal Result As ZendeLor.AddIn.DRID.RID, ByVal oSRegion As String, _
                                        ByRef oTRegion As String, ByVal MathStr As String, _
                                        ByVal ReplaceIfFailed As Boolean, ByVal Replacement As String, _
                                        ByVal Precision As String, ByRef Msg As String) As Boolean
        Try
            Dim dPrecision As Integer = CInt(Precision)
            Msg = ""

            Dim CalculationObj As CCalculate
            CalculationObj = New CCalculate

            Dim iCalc As Double
            Dim myStr As String = oTRegion

            iCalc = CalculationObj.Calculate(Result, App, MathStr)

            Msg = CalculationObj.ErrMsg
            If CalculationObj.ErrMsg <> "" Then
                If ReplaceIfFailed = True Then
                    ' If ReplaceIfFailed is False, oTRegion keeps whatever text the caller passed
                    ' in, and only the return value and Msg show the failure.
                    oTRegion = Replacement
                End If
                Return False
            End If

            ' The formatted result overwrites the caller's string only when the calculation
            ' reports no error.
            oTRegion = App.Utilities.DecimalFromVariant(iCalc, dPrecision)

            Return True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function

#Region " Nur für Firmenname "

    ''' <summary>
    ''' Checks only which characters appear, not their order or count. "1.234,5" and "+-.," both
    ''' pass, "12a" fails, and an empty string passes because the loop never runs. There is no Try,
    ''' so exceptions are not rewrapped here.
    ''' </summary>
    Friend Function MyIsNumeric(ByVal value As String) As Boolean
        For Each character As Char In value
            ' Select EXECT the chars that make valid numeric string... 
            Select Case character
                Case "0"c, "1"c, "2"c, "3"c, "4"c, _
                     "5"c, "6"c, "7"c, "8"c, "9"c, _
                     "+"c, ","c, "-"c, "."c
                    ' These are the only acceptable chars... 

                Case Else
                    ' Not a numeric string.... 
                    Return False
            End Select
        Next
        ' all characters tested OK... it is a valid numeric string 
        Return True
    End Function

    ''' <summary>
    ''' Value type holding four related strings; copies are independent, so changing one copy leaves
    ''' the others as they were.
    ''' </summary>
    Structure FrmREValues
        Dim FrmValueRE1 As String
        Dim FrmValueRE2 As String
        Dim FrmValueComment As String
        Dim FrmValueContent As String
    End Structure

#End Region

End Module
End Namespace
