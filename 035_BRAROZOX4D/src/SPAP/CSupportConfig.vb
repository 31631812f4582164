' Collects configuration items by key, together with a list of timestamped error messages. Add
' stores a new CSupportConfigItem stamped with Now, overwriting any item with the same key.
' AddError appends to the error list, which Errors counts and ReturnError joins into one string.
' Reset, reached from the constructor and from Clear, replaces both collections, so items and
' errors are discarded together.
Option Strict On
Option Explicit On

Namespace SPAP
    <Serializable(), CLSCompliant(True)> Friend Class CSupportConfig

        ''' <summary>
        ''' Keyed by Key; holds one item per key.
        ''' </summary>
        Private m_storage As Dictionary(Of String, CSupportConfigItem)
        ''' <summary>
        ''' Each entry is the time of the call, then "||", then the message text.
        ''' </summary>
        Private m_ErrorMessages As List(Of String)

        ''' <summary>
        ''' Returns a new list in the dictionary's enumeration order, so callers can change the list
        ''' without affecting storage.
        ''' </summary>
        Public Function SelectItems() As List(Of CSupportConfigItem)
            Try
                Dim Ret As New List(Of CSupportConfigItem)
                For Each key As String In m_storage.Keys
                    Ret.Add(CType(m_storage(key), CSupportConfigItem))
                Next
                Return Ret
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        Public Sub New()
            Try
                Me.Reset()
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Allocates fresh collections rather than clearing the old ones, so lists already returned
        ''' by SelectItems keep their contents.
        ''' </summary>
        Public Sub Reset()
            Try
                m_storage = New Dictionary(Of String, CSupportConfigItem)
                m_ErrorMessages = New List(Of String)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Does exactly what Reset does.
        ''' </summary>
        Public Sub Clear()
            Try
                Me.Reset()
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' All eight arguments are copied as given; a repeated key replaces the whole earlier item,
        ''' including its TimeStamp.
        ''' </summary>
        Public Sub Add(ByVal Key As String, ByVal DefaultValue As String, ByVal ConfigValue As String, ByVal RequestType As String, ByVal StoredType As String, ByVal Comment As String, ByVal TargetSystem As String, ByVal StoredInConfig As Boolean)
            Try
                Dim iCI As New CSupportConfigItem
                iCI.Key = Key
                iCI.DefaultValue = DefaultValue
                iCI.ConfigValue = ConfigValue
                iCI.Comment = Comment
                iCI.RequestType = RequestType
                iCI.StoredType = StoredType
                iCI.TargetSystem = TargetSystem
                iCI.StoredInConfig = StoredInConfig
                iCI.TimeStamp = Now
                If m_storage.ContainsKey(Key) Then
                    m_storage.Item(Key) = iCI
                Else
                    m_storage.Add(Key, iCI)
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        Public Sub AddError(ByVal Msg As String)
            Try
                ' Now is turned into text using the current culture's date format before joining,
                ' so for Msg "disk full" the entry reads "<date and time>||disk full".
                m_ErrorMessages.Add(Now & "||" & Msg)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Number of AddError calls since the last Reset or Clear.
        ''' </summary>
        Public ReadOnly Property Errors() As Integer
            Get
                Try
                    Return m_ErrorMessages.Count
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Each message is followed by CrLf, including the last one. With two errors A and B, the
        ''' result is "tA||A" CrLf "tB||B" CrLf; with none, it is the empty string.
        ''' </summary>
        Public Function ReturnError() As String
            Try
                If m_ErrorMessages.Count = 0 Then
                    Return ""
                Else
                    Dim Ret As String = ""
                    For ndx As Integer = 0 To m_ErrorMessages.Count - 1
                        Ret = Ret & m_ErrorMessages.Item(ndx) & ControlChars.CrLf
                    Next
                    Return Ret
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

    End Class
End Namespace
