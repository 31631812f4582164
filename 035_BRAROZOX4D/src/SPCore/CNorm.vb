' Normalizes input strings: PreFormatFunc either filters the input down to an allowed character
' set or applies the dust and replacement filters, and then rejects results outside the configured
' length range by returning an empty string. The check and format functions and their event
' handlers all call PreFormatFunc, and ExtractAttractorFunc calls it for the first word. The
' settings fields therefore govern every path, and an override of PreFormatFunc in a derived class
' changes all of them at once. An empty result doubles as the rejection signal for the candidate
' checks. Clone copies the settings into a new instance.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn
Imports System.Runtime.InteropServices

Namespace SPCore
Friend Class CNorm

    ''' <summary>
    ''' Default settings: dust covers space, apostrophes, the double quote and common punctuation.
    ''' An empty AllowedChars selects the dust-and-replacement path. MinLength 0 rejects nothing,
    ''' and MaxLength -1, or any value up to 0, sets no upper limit, because PreFormatFunc only
    ''' checks it when it is positive.
    ''' </summary>
    Friend m_Dust As String = " '!;:()@=*&.,/'°|-+#[]""", m_AllowedChars As String = "", m_Replacements As String = "", m_MinLength As Integer = 0, m_MaxLength As Integer = -1
    Friend m_Find_CStr As String
    Friend m_RegionName As String

    Public Property SearchString As String
        Get
            ' Every accessor and method in this class wraps a failure in an ApplicationException
            ' that keeps the original as its inner exception. The stack trace is added to the
            ' message only when the caught exception already has an inner exception of its own.
            Try
                Return m_Find_CStr
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(value As String)
            Try
                m_Find_CStr = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Dust As String
        Get
            Try
                Return m_Dust
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_Dust = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property AllowedChars As String
        Get
            Try
                Return m_AllowedChars
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_AllowedChars = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property MinLength As Integer
        Get
            Try
                Return m_MinLength
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_MinLength = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property MaxLength As Integer
        Get
            Try
                Return m_MaxLength
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_MaxLength = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Replacements As String
        Get
            Try
                Return m_Replacements
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_Replacements = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Overridable Function PreFormatFunc(ByVal Value As String) As String
        Try
            Dim s As String

            s = Value

            ' Null and empty input return the empty string at once, the same value used to signal
            ' rejection.
            If String.IsNullOrEmpty(s) = True Then Return ""

            ' A non-empty AllowedChars takes precedence, and dust and replacements are then
            ' skipped entirely rather than applied in addition.
            If m_AllowedChars <> "" Then
                s = Filter_AllowedChars(s, m_AllowedChars, "", False)
            Else
                s = Filter_DustChars(s, m_Dust)
                s = Filter_ReplaceChars(s, m_Replacements)
            End If

            ' Length is measured after filtering, so a filtered result "AB" with MinLength 3 gives
            ' "", even if the raw input was longer.
            If Len(s) < m_MinLength Then
                Return ""
            End If

            ' Example: with MaxLength 5, a filtered "ABCDEF" (length 6) gives "", while with
            ' MaxLength 0 or -1 it passes through.
            If m_MaxLength > 0 AndAlso Len(s) > m_MaxLength Then
                Return ""
            End If

            Return s
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Hidden from COM clients. The handler writes the normalized input back onto the event args
    ''' and has no handler of its own, so any exception arrives already wrapped by PreFormatFunc.
    ''' </summary>
    <ComVisible(False)>
    Public Overridable Sub PreFormatEvent(ByVal sender As Object, ByVal eventargs As PreFormatArgs)
        eventargs.FormatedString = PreFormatFunc(eventargs.InputString)
    End Sub

    ''' <summary>
    ''' Takes the first space-delimited word of Value, drops a single leading double quote and
    ''' pre-formats that word; a value whose first space is missing or comes too early is returned
    ''' as given.
    ''' </summary>
    Public Function ExtractAttractorFunc(ByVal Value As String) As String
        Try

            ExtractAttractorFunc = Value
            ' InStr is 1-based and returns 0 when there is no space, so this branch needs at least
            ' two characters before the first space; otherwise the result stays the raw,
            ' unformatted Value.
            If InStr(Value, " ") > 2 Then
                If Mid(Value, 1, 1) = """" Then
                    ' The leading quote is skipped: for "AB CD with the quote at position 1, the
                    ' space is at 4, so Mid(Value, 2, 2) takes AB.
                    ExtractAttractorFunc = PreFormatFunc(Mid(Value, 2, InStr(Value, " ") - 2))
                Else
                    ' For "ABC DE" the space is at 4, so Mid(Value, 1, 3) takes "ABC" before
                    ' pre-formatting.
                    ExtractAttractorFunc = PreFormatFunc(Mid(Value, 1, InStr(Value, " ") - 1))
                End If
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
    ''' True only when pre-formatting leaves something, so empty input, or a result shorter than
    ''' MinLength or longer than MaxLength, fails.
    ''' </summary>
    Public Function CandidateCheckFunc(ByVal Value As String) As Boolean
        Try
            If PreFormatFunc(Value) = "" Then Return False
            Return True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    <ComVisible(False)>
    Public Overridable Sub CandidateCheckEvent(ByVal sender As Object, ByVal eventargs As CandidateCheckArgs)
        ' Applies the same rule as CandidateCheckFunc, but writes the verdict to eventargs.Result
        ' instead of returning it.
        Try
            ' Usually the Candidate should be the same as the formated value.
            If PreFormatFunc(eventargs.Candidate) = "" Then
                eventargs.Result = False
            Else
                eventargs.Result = True
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Not overridable itself, but it delegates to the overridable PreFormatFunc, so a derived
    ''' class's normalization still applies here.
    ''' </summary>
    Public Function ValueFormatFunc(ByVal value As String) As String
        Try
            Return PreFormatFunc(value)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Behaves exactly like PreFormatEvent: both fill FormatedString from InputString through
    ''' PreFormatFunc.
    ''' </summary>
    <ComVisible(False)>
    Public Overridable Sub ValueFormatEvent(ByVal sender As Object, ByVal eventargs As ValueFormatArgs)
        eventargs.FormatedString = PreFormatFunc(eventargs.InputString)
    End Sub

    ''' <summary>
    ''' The fields are reassigned on the new object, so a later setting change on either instance
    ''' doesn't reach the other.
    ''' </summary>
    Public Function Clone() As CNorm
        Try
            Clone = New CNorm
            Clone.m_Dust = m_Dust
            Clone.m_Replacements = m_Replacements
            Clone.m_Find_CStr = m_Find_CStr
            Clone.m_MinLength = m_MinLength
            ' Goes through the MaxLength setter, which stores into m_MaxLength just as the direct
            ' field assignments around it do.
            Clone.MaxLength = m_MaxLength
            Clone.m_AllowedChars = m_AllowedChars

            Return Clone
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
End Class
End Namespace
