' Looks up a table name, ignoring case, in the configured user parameter table list, and strips
' single quotes from strings; both wrap any failure in an ApplicationException.
Namespace SPAP
Module modUserTables
    Public Function IsUserTableInstalled(ByVal sTableName As String) As Boolean
        Dim Result As Boolean
        Try
            Dim aUserTables() As String
            Dim sTable As String
            Result = False
            aUserTables = App.Config.GetUserParameterTableList()
            ' UBound gives -1 for an empty array, so an empty list skips the loop and returns
            ' False.
            If UBound(aUserTables) >= 0 Then
                For Each sTable In aUserTables
                    ' Both sides are upper-cased, so "rates" matches "RATES".
                    If UCase(sTable) = UCase(sTableName) Then
                        Result = True
                        Return Result
                    End If
                Next
            End If
            Result = False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                ' The stack trace is appended to the message only when the caught exception has an
                ' inner exception.
                Throw New ApplicationException(ex.Message + vbNewLine + _
                            ex.StackTrace, ex)
            End If
        End Try
        Return Result
    End Function

    Public Function CleanSQLString(ByVal Input As String) As String
        Try
            ' Quotes are removed, not escaped, so "O'Brien" becomes "OBrien".
            Return Replace(Input, "'", "")
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + _
                            ex.StackTrace, ex)
            End If
        End Try
    End Function
End Module
End Namespace
