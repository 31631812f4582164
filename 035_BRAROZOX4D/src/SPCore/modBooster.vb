Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DEngine
Imports BRAROZO.X4D.CAT

Namespace SPCore
''' <summary>
''' this module contains routines to normalcase or to printout things.
''' </summary>
''' <remarks></remarks>
  Module modBooster
    ''' <summary>
    ''' Holds process-wide settings and small string helpers. Module fields back the debug,
    ''' developer and activation flags, so every caller in the process shares one value of each, and
    ''' activation can only be switched on, by assigning the matching text. The helpers filter,
    ''' strip, replace and count characters, mostly with VB string functions that use 1-based
    ''' positions. Each helper wraps an unexpected failure in an ApplicationException and adds the
    ''' stack trace to the message when the failure had an inner exception.
    ''' </summary>
    Public Const csLicenseKey As String = "Context_AccPay"
    Public Const LxRegionHeadings As String = "HEADING"
    Public Const LxErrorPattern As String = "ERRORPATTERN"
    Public Const LxCustom As String = "CUSTOMPATTERN"
    Public Const LxLanguage As String = "LANGUAGES"
    Friend Const MyBaseStr As String = "CONFIGDEVELOPER"
    Public Const CAT_OK As Short = 0

    'private variable for debug
    Private m_DebugModus As Boolean = False
    Private m_DeveloperMode As Boolean = False
    ''' <summary>
    ''' Only BoosterActivate writes this, and only ever sets it to True; nothing in this module
    ''' clears it.
    ''' </summary>
    Private m_BoosterActivated As Boolean = False

    Friend ReadOnly Property BoosterActivated() As Boolean
      Get
        Try
          Return m_BoosterActivated
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
    End Property

    ''' <summary>
    ''' This property is write-only. Assigning exactly MyBaseStr turns activation on; any other
    ''' value, including empty text, leaves the flag as it was.
    ''' </summary>
    Friend WriteOnly Property BoosterActivate() As String
      Set(ByVal value As String)
        Try
          If value = MyBaseStr Then
            m_BoosterActivated = True
          End If
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Set
    End Property

    ''' <summary>
    ''' If True the ocr-text for pattern-recognition will be stored in the output tag with the name LxOcr
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property BoosterDebugModus() As Boolean
      Get
        Try
          Return m_DebugModus
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
      Set(ByVal value As Boolean)
        Try
          m_DebugModus = value
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Set
    End Property

    Friend Property DeveloperMode() As Boolean
      Get
        Try
          Return m_DeveloperMode
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
      Set(ByVal value As Boolean)
        Try
          m_DeveloperMode = value
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Set
    End Property

    Friend ReadOnly Property VersionString() As String
      Get
        Try
          ' This reads the file version of the assembly this code is in, not of the host process.
          Dim objFvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location)
          Return "DBooster V" & objFvi.FileMajorPart.ToString & "." & objFvi.FileMinorPart.ToString & "." & objFvi.FileBuildPart.ToString & " Revision " & objFvi.FilePrivatePart.ToString
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
    End Property

    Public Structure FrmREValues
      Dim FrmValueRE1 As String
      Dim FrmValueRE2 As String
      Dim FrmValueComment As String
      Dim FrmValueContent As String
    End Structure

    Public Const m_SPAttributName As String = "SPLanguage"

    ''' <summary>
    ''' Returns 0 for empty or unparsable text instead of throwing. CDbl follows the current
    ''' culture, so whether "1,5" reads as 1.5 or 15 depends on it. Being declared here, it hides
    ''' the Visual Basic Val for calls made inside this module.
    ''' </summary>
    Private Function Val(ByVal expr As String) As Double
      Try
        If expr = "" Then Return 0
        Try
          Val = CDbl(expr)
        Catch ex As Exception
          Val = 0
        End Try
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function

#Region "Atomic String functions"
    ''' <summary>
    ''' Returns the user name from the operating system.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetUserName() As String
      Try
        ' The name comes from the identity the process runs under, so under a service it is the
        ' service account.
        GetUserName = System.Environment.UserName
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function

    ''' <summary>
    ''' function filters a string down to the allowed chars
    ''' </summary>
    ''' <param name="Input">Input string</param>
    ''' <param name="AllowedChars">allowed chars e.g. 0123456789-.,$&#8364;&#163; </param>
    ''' <param name="ReplaceChars">replacements in the format <FoundChars>~<ReplaceChars>|<FoundChars>~<ReplaceChars>|...</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Filter_AllowedChars(ByVal Input As String, ByVal AllowedChars As String, ByVal ReplaceChars As String, Optional ByVal MakeSmallLetters As Boolean = True) As String
      Try
        Dim strOutput As String = ""

        Dim strInput As String = Input
        ' Lowercasing happens first. With the default True, letters in AllowedChars and in the
        ' replacement keys must be lowercase to match.
        If MakeSmallLetters = True Then strInput = LCase(strInput)
        If ReplaceChars <> "" Then
          ' Pairs are applied left to right, each to the output of the one before. An entry
          ' without exactly one ~ is skipped silently, unlike the two-argument
          ' Filter_ReplaceChars, which throws.
          Dim arrReplaceDelimitedStr() As String = Split(ReplaceChars, "|")
          For i As Integer = LBound(arrReplaceDelimitedStr) To UBound(arrReplaceDelimitedStr)
            Dim arrReplaceChars() As String = Split(arrReplaceDelimitedStr(i), "~")
            If UBound(arrReplaceChars) = 1 Then
              If InStr(strInput, arrReplaceChars(0)) > 0 Then
                strInput = Replace(strInput, arrReplaceChars(0), arrReplaceChars(1))
              End If
            End If
          Next
        End If

        ' A character is kept only if it occurs in AllowedChars. For example, "Total: 12,50 EUR"
        ' with AllowedChars "0123456789," and no replacements gives "12,50".
        For i = 1 To Len(strInput)
          Dim c As String = Mid(strInput, i, 1)
          If InStr(AllowedChars, c) > 0 Then
            strOutput = strOutput & c
          End If
        Next
        Return strOutput
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function

    ''' <summary>
    ''' function searches in a string and deletes dust chars
    ''' </summary>
    ''' <param name="Input">Input string</param>
    ''' <param name="Dust">Chars which are to delete</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Filter_DustChars(ByVal Input As String, ByVal Dust As String) As String
      Try
        Dim strReturn As String = Input
        ' Every occurrence of each Dust character is removed. For example, "A-B/C" with Dust "-/"
        ' gives "ABC". Empty Dust returns Input unchanged.
        For i As Integer = 1 To Len(Dust)
          strReturn = strReturn.Replace(Mid(Dust, i, 1), "")
        Next
        Return strReturn
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function

    ''' <summary>
    ''' Replaces a char
    ''' </summary>
    ''' <param name="Input">c-string for normalisation</param>
    ''' <param name="FoundChars">must have same len as ReplaceChars</param>
    ''' <param name="ReplaceChars">must have same len as ReplPattern</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function Filter_ReplaceChars(ByVal Input As String, ByVal FoundChars As String, ByVal ReplaceChars As String) As String
      Try
        ' If the lengths differ, Input is returned untouched, without an error.
        If Len(FoundChars) = Len(ReplaceChars) Then
          Dim strReturn As String = Input
          ' The mappings run one after another over the whole string, so they can chain.
          ' FoundChars "ab" with ReplaceChars "bc" turns "ab" into "cc", because a becomes b and
          ' then every b becomes c.
          For i As Integer = 1 To Len(FoundChars)
            strReturn = strReturn.Replace(Mid(FoundChars, i, 1), Mid(ReplaceChars, i, 1))
          Next
          Return strReturn
        Else
          Return Input
        End If
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function
    ''' <summary>
    ''' Replaces chars in a string
    ''' the replacements must be delimited with '|'.
    ''' between replacement and replaced string a '~' should be inserted.
    ''' </summary>
    ''' <param name="Input">input string</param>
    ''' <param name="Replacements">Replacements</param>
    ''' <returns></returns>
    ''' <remarks>Replacements = <ReplaceChars>~<FoundChars>|<ReplaceChars>~<FoundChars>|... <FoundChars> and <ReplaceChars> must be strings delimited by ~. e.g. ~|kd~|ke~x|kg~ppm...
    ''' Replacement pattern must be case sensitive
    ''' </remarks>
    Friend Function Filter_ReplaceChars(ByVal Input As String, ByVal Replacements As String) As String
      Try
        Dim strReturn As String = Input
        If Replacements = "" Then
          Return strReturn
        End If
        ' In each entry, the text before ~ is searched for and the text after it replaces it. For
        ' example, "kg~g|,~." turns "1,5kg" into "1.5g".
        Dim strAr() As String = Split(Replacements, "|")
        If strAr.Length = 0 Then
          Return strReturn
        End If
        For j As Integer = 0 To strAr.Length - 1
          Dim strRepl() As String = Split(strAr(j), "~")
          ' An entry without exactly one ~ throws. This includes the empty entry left by a
          ' trailing |, so "a~b|" fails.
          If strRepl.Length = 2 Then
            strReturn = Replace(strReturn, strRepl(0), strRepl(1))
          Else
            ' The Catch below catches this and rewraps it, so callers see it as the message of an
            ' outer ApplicationException.
            Throw New ApplicationException("CNorm:Unkown replacement " & strAr(j) & " in " & Replacements)
          End If
        Next
        Return strReturn
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function

    ''' <summary>
    ''' function counts occurence of special chars in string
    ''' </summary>
    ''' <param name="InputStr">Input string</param>
    ''' <param name="SpecialChars">Chars which should be counted</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function CountOccurenceOfChars(ByVal InputStr As String, ByVal SpecialChars As String) As Integer
      Try
        Dim iCount As Integer = 0
        For i As Integer = 1 To Len(InputStr)
          ' InputStr(i - 1) is the 0-based index of position i. Each character of InputStr found
          ' in SpecialChars counts once, so "a-b-c" with "-" gives 2. Repeating a character in
          ' SpecialChars does not make it count twice.
          If InStr(SpecialChars, InputStr(i - 1)) > 0 Then
            iCount = iCount + 1
          End If
        Next
        Return iCount
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Function


    ''' <summary>
    ''' Checks characters only, not their order or count. Both "1.234,5" and "+-,." pass, and an
    ''' empty string returns True.
    ''' </summary>
    Friend Function MyIsNumeric(ByVal value As String) As Boolean
      For Each c As Char In value
        Select Case c
          Case "0"c To "9"c, "."c, ","c, "+"c, "-"c
          Case Else
            Return False
        End Select
      Next
      Return True
    End Function


#End Region
  End Module
End Namespace
