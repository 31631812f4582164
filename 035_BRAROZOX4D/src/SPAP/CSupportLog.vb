' Keeps support log events in memory, numbered by their one-based position in the list. Callers
' write with Add and read back through Count and GetEvent(index). Once the list grows past
' BaseCapacity, the next Add empties it before storing, so memory stays bounded at the cost of
' older events.
Option Strict Off
Option Explicit On

Namespace SPAP
#Region " --------------------- Public Code --------------------- "


''' <summary>
''' Class to provide and handle a powerful SupportLog for the ClassLibrary
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> Friend Class CSupportLog

    ''' <summary>
    ''' This is the initial list capacity and also the trigger size: Add clears the list once Count
    ''' exceeds it, so at most 10001 events are held at once.
    ''' </summary>
    Private Const BaseCapacity As Integer = 10000
    Private m_log As List(Of sSupportLogEvent)

    Public Sub Clear()
        Try

            ' The next Add after clearing restarts IDs at 1, because IDs come from the list count.
            m_log.Clear()

        Catch ex As Exception
            ' Every member wraps errors this way: the message is kept, and the stack trace is
            ' appended when the caught exception has an inner exception. The caught exception
            ' becomes the inner exception.
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the SupportLog
    ''' </summary>
    Public Sub New()
        Try

            m_log = New List(Of sSupportLogEvent)(BaseCapacity)

        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub Add(ByVal EventType As SupportLogEventType, ByVal Source As String, ByVal FunctionName As String, ByVal Message As String)
        Try

            ' Example: with 10001 events stored, the next call empties the list first, so that
            ' event gets ID 1 and every earlier event is gone.
            If (m_log.Count > BaseCapacity) Then    ' Exceeded BaseCapacity
                m_log.Clear()   ' will keep performance FAST for Mainframe, due otherwise it is a time-suck
            End If

            Dim NewEvent As New sSupportLogEvent

            ' The event with ID n sits at index n-1 for GetEvent.
            NewEvent.ID = m_log.Count + 1
            NewEvent.TimeStamp = Now()
            NewEvent.Type = EventType
            NewEvent.Source = Source
            NewEvent.FunctionName = FunctionName
            NewEvent.Message = Message

            m_log.Add(NewEvent)


        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Get Item-Count
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Try

                Return m_log.Count

            Catch ex As Exception
                If (Information.IsNothing(ex.InnerException)) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property

    Public Function GetEvent(ByVal Index As Integer) As sSupportLogEvent
        Try
            ' An index at or past Count returns Nothing instead of throwing. A negative index
            ' reaches Item and comes back as the wrapped ApplicationException.
            If (Index < m_log.Count) Then
                Return m_log.Item(Index)
            Else
                Return Nothing
            End If

        Catch ex As Exception
            If (Information.IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
            End If
        End Try
    End Function

End Class

#End Region '--------------------- Public Code ---------------------

#Region " --------------------- Private Code --------------------- "


#End Region '--------------------- Private Code ---------------------


End Namespace
