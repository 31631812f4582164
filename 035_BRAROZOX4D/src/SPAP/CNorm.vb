' Normalizes strings by removing noise characters or keeping only allowed ones, applying
' replacements, optionally narrowing the text to a sub-search match, and enforcing length bounds.
' PreFormatFunc holds all of this logic. Every Func method and Event handler below routes through
' it, so one change there alters pre-formatting, value formatting and candidate checks alike. The
' fields act as settings read on every call, and ActivateSubSearch and DeactivateSubSearch switch
' the sub-search step between calls. An empty result means the value is rejected.
Imports Zendelor.AddIn.DContext

Namespace SPAP
			Friend Class CNorm 'Normsierung
			
        ''' <summary>
        ''' Characters stripped in the default mode: a space, punctuation and a double quote, which
        ''' is appended with Chr(34) because it cannot sit inside the literal as written.
        ''' </summary>
        Friend m_Dust As String = " '!;:()@=*&.,/'°|-+#[]" & Chr(34)
        ''' <summary>
        ''' A non-empty value switches PreFormatFunc to allow-list mode, in which m_Dust and
        ''' m_Replacements are ignored entirely.
        ''' </summary>
        Friend m_AllowedChars As String = ""
				Friend m_Replacements As String = ""
				Friend m_MinLength As Integer = 0
        ''' <summary>
        ''' -1 means no upper bound; PreFormatFunc checks the bound only when it is above zero, so 0
        ''' also disables it.
        ''' </summary>
        Friend m_MaxLength As Integer = -1
				''' <summary>
				''' Text for the sub-search step; ActivateSubSearch lowercases it, but the
				''' SearchString setter stores it exactly as given.
				''' </summary>
				Friend m_Find_CStr As String
				Friend m_RegionName As String
				''' <summary>
				''' Only tested for Nothing here; together with a non-empty m_Find_CStr it switches
				''' on the attractor step in PreFormatFunc.
				''' </summary>
				Friend m_XBooster As CBoost = Nothing
				
				Public Property SearchString() As String
					Get
						Try 
							SearchString = m_Find_CStr
						Catch exc As Exception
							' Every member re-wraps failures in ApplicationException with the
							' original as inner exception; when that exception already had an
							' inner one, its stack trace is appended to the message.
							If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
						End Try
					End Get
					Set(ByVal value As String)
						Try 
							m_Find_CStr = value
						Catch exc As Exception
							If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
						End Try
					End Set
				End Property
				
        Public Property Dust As String
            Get
                Try
                    Return m_Dust
                Catch exc As Exception
                    If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
                End Try
            End Get
            Set(value As String)
                Try
                    m_Dust = value
                Catch exc As Exception
                    If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
                End Try
            End Set
        End Property

        Public Property AllowedChars As String
            Get
                Try
                    Return m_AllowedChars
                Catch exc As Exception
                    If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
                End Try
            End Get
            Set(value As String)
                Try
                    m_AllowedChars = value
                Catch exc As Exception
                    If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
                End Try
            End Set
        End Property
				
		Public Property MinLength As Integer
			Get
				Try 
					Return m_MinLength
				Catch exc As Exception 
					If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
				End Try
			End Get
			
			Set(value As Integer)
				Try 
					m_MinLength = value
				Catch exc As Exception 
					If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
				End Try
			End Set
			
		End Property


			Public Property MaxLength() As Integer
				Get
					Try 
						Return m_MaxLength
					Catch exc As Exception 
						If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
					End Try
				End Get
				Set(ByVal Value As Integer)
					Try 
						m_MaxLength = Value
					Catch exc As Exception 
						If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
					End Try
				End Set
			End Property
				'und steuert die gesamte Normsierung
				'Auch speziel für das Replace und Format
       Public Property Replacements As String
            Get
                Try
                    Return m_Replacements
                Catch exc As Exception
                    If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
                End Try
            End Get
            Set(value As String)
                Try
                    m_Replacements = value
                Catch exc As Exception
                    If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
                End Try
            End Set
        End Property
				
        ''' <summary>
        ''' Both values are needed for the attractor step to run in PreFormatFunc.
        ''' </summary>
        Friend Sub ActivateSubSearch(XBooster As CBoost, SubSearchStr As String)
				    m_XBooster = XBooster
            m_Find_CStr = LCase(SubSearchStr)
        End Sub

        ''' <summary>
        ''' Only the booster is cleared and the search text stays, yet the attractor step stops
        ''' because its condition needs both values.
        ''' </summary>
        Public Sub DeactivateSubSearch()
            m_XBooster = Nothing
        End Sub

        Public Overridable Function PreFormatFunc(Value As String) As String
            Try
                Dim FRes_CStr As String = Value
                ' Null and empty input return "" before any filtering, so candidate checks reject
                ' them.
                If String.IsNullOrEmpty(FRes_CStr) Then Return ""

                ' Allow-list mode and the dust/replacement mode are exclusive: only one branch
                ' runs for a given value.
                If m_AllowedChars <> "" Then
                    FRes_CStr = Filter_AllowedChars(FRes_CStr, m_AllowedChars, "")
                Else
                    ' Dust is removed before replacements, so replacement rules see text already
                    ' stripped of these characters.
                    FRes_CStr = Filter_DustChars(FRes_CStr, m_Dust)
                    FRes_CStr = Filter_ReplaceChars(FRes_CStr, m_Replacements)
                End If


                ' Runs on the already filtered text, so the search matches against the cleaned
                ' value rather than the raw input.
                If Not m_XBooster Is Nothing And m_Find_CStr <> "" Then 'Es wird eine Attraktorsuche gefahren
                    Dim AttractorString As String = ""
                    e_SearchRegExp(m_Find_CStr, FRes_CStr, AttractorString, False, "")
                    ' When nothing is found, the filtered text is kept, so a miss does not reject
                    ' the value by itself.
                    If AttractorString <> "" Then FRes_CStr = AttractorString
                End If

                ' The empty string means the value is rejected. With MinLength 0 and no MaxLength
                ' nothing is rejected here.
                If Len(FRes_CStr) < m_MinLength Then FRes_CStr = ""
                ' The bounds apply to the attractor result when one was found. With MinLength 3
                ' and MaxLength 5, "ab" and "abcdef" become "" while "abcd" is kept.
                If m_MaxLength > 0 AndAlso Len(FRes_CStr) > m_MaxLength Then FRes_CStr = ""

                Return FRes_CStr
            Catch exc As Exception
                If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
            End Try
        End Function

        <Runtime.InteropServices.ComVisible(False)> _
        Public Overridable Sub PreFormatEvent(sender As Object, eventargs As PreFormatArgs)
          ' Event form of PreFormatFunc that writes the result into the args; ValueFormatEvent
          ' does exactly the same.
          eventargs.FormatedString = PreFormatFunc(eventargs.InputString)
        End Sub
				
        Public Function ExtractAttractorFunc(Value As String) As String
            Try
                ExtractAttractorFunc = Value
                ' Only a first space at position 3 or later triggers extraction. With "abcd efg"
                ' the space is at 5, so "abcd" is pre-formatted and returned. Input with no space,
                ' or a space at position 1 or 2, comes back unchanged and is not pre-formatted.
                If InStr(Value, " ") > 2 Then 'Ist die Annahme, dass min. 3 Zeichen als Suchattraktor gültig sind.
                    If Mid(Value, 1, 1) = Chr(34) Then
                        ' A leading double quote is skipped. For a quote followed by "abc def",
                        ' the space is at 5, so Mid takes 3 characters from position 2, giving
                        ' "abc".
                        ExtractAttractorFunc = PreFormatFunc(Mid(Value, 2, InStr(Value, " ") - 2))
                    Else
                        ExtractAttractorFunc = PreFormatFunc(Mid(Value, 1, InStr(Value, " ") - 1))
                    End If
                End If
            Catch exc As Exception
                If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
            End Try
        End Function

        Public Function CandidateCheckFunc(Value As String) As Boolean
            Try
                ' A value is a candidate exactly when pre-formatting leaves something, so the
                ' length bounds and filters together decide acceptance.
                If PreFormatFunc(Value) = "" Then Return False
                Return True
            Catch exc As Exception
                If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
            End Try
        End Function

        <Runtime.InteropServices.ComVisible(False)> _
        Public Overridable Sub CandidateCheckEvent(sender As Object, eventargs As CandidateCheckArgs)
            Try
                ' Same rule as CandidateCheckFunc, reported through the args instead of a return
                ' value.
                If PreFormatFunc(eventargs.Candidate) = "" Then 'Kandidat scheidet aus
                    eventargs.Result = False
                Else 'Kandidat hat gültige Form
                    eventargs.Result = True
                End If
            Catch exc As Exception
                If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
            End Try
        End Sub

        Public Function ValueFormatFunc(value As String) As String
            Try
                ' Gives the same result as PreFormatFunc, so value formatting and pre-formatting
                ' stay identical.
                Return PreFormatFunc(value)
            Catch exc As Exception
                If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
            End Try
        End Function

        <Runtime.InteropServices.ComVisible(False)> _
        Public Overridable Sub ValueFormatEvent(sender As Object, eventargs As ValueFormatArgs)
          eventargs.FormatedString = PreFormatFunc(eventargs.InputString)
        End Sub

        ''' <summary>
        ''' Copies every setting, including the sub-search text and booster, so a clone made while a
        ''' sub-search is active also runs the attractor step.
        ''' </summary>
        Public Function Clone() As CNorm
            Try
                Clone = New CNorm
                Clone.m_Dust = m_Dust
                Clone.m_Replacements = m_Replacements
                Clone.m_Find_CStr = m_Find_CStr
                Clone.m_XBooster = m_XBooster
                Clone.m_MinLength = m_MinLength
                Clone.MaxLength = m_MaxLength
                Clone.m_AllowedChars = m_AllowedChars
            Catch exc As Exception
                If IsNothing(exc.InnerException) Then Throw New System.ApplicationException(exc.Message, exc) Else Throw New System.ApplicationException(exc.Message & vbCrLf & exc.StackTrace, exc)
            End Try
        End Function
    End Class
End Namespace
