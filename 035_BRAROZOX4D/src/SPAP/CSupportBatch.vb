' Holds a keyed set of batch items, each recording a key with default, current and property values
' and the time it was added. Add builds a new CSupportBatchItem stamped with Now and stores it
' under its key, replacing any earlier item with the same key, so the last Add wins. SelectItems
' returns a new list of the stored items, and Clear swaps in an empty dictionary. The constructor
' calls Clear, so storage exists before first use.
Option Strict On
Option Explicit On

Namespace SPAP
    <CLSCompliant(True)> Friend Class CSupportBatch

        ''' <summary>
        ''' One item per key; Clear replaces this dictionary rather than emptying it.
        ''' </summary>
        Private m_storage As Dictionary(Of String, CSupportBatchItem)

        Public Function SelectItems() As List(Of CSupportBatchItem)
            Try
                Dim Ret As New List(Of CSupportBatchItem)
                ' The returned list is a fresh copy, so later Adds or Clears do not change it,
                ' though the item objects themselves are shared.
                For Each key As String In m_storage.Keys
                    Ret.Add(CType(m_storage(key), CSupportBatchItem))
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
                Me.Clear()
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        Public Sub Clear()
            Try
                m_storage = New Dictionary(Of String, CSupportBatchItem)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & ControlChars.CrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        Public Sub Add(ByVal Key As String, ByVal DefaultValue As String, ByVal CurrentValue As String, ByVal PropertyValue As String)
            Try
                Dim iCI As New CSupportBatchItem
                iCI.Key = Key
                iCI.DefaultValue = DefaultValue
                iCI.CurrentValue = CurrentValue
                iCI.PropertyValue = PropertyValue
                iCI.TimeStamp = Now
                ' A key already present is overwritten with the new item, including a new
                ' TimeStamp. A Nothing key makes the dictionary throw, and that error is rethrown
                ' wrapped.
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

    End Class
End Namespace
