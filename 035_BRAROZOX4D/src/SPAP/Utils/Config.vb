' Wraps the global booster's two GetErrorPattern overloads, one taking a single parameter string
' and one taking an array. Any exception they raise is rethrown as an ApplicationException that
' keeps the original as its inner exception.
Namespace SPAP.Utils

Friend Class Config
    Public Shared Function GetErrorPattern(ByVal ID As Integer, ByVal Pattern As String, Optional ByVal Parameters As String = "") As CLanguageTransformer
        Try
            Return gBooster.GetErrorPattern(ID, Pattern, Parameters)
        Catch ex As Exception
            If (IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                ' If the caught exception has its own inner exception, its stack trace is added to
                ' the message, so the text still shows where the failure happened.
                Throw New ApplicationException(ex.Message + vbCrLf + ex.StackTrace, ex)
            End If
        End Try
    End Function
    Public Shared Function GetErrorPattern(ByVal Id As Integer, ByVal Pattern As String, ByVal Parameters As String()) As CLanguageTransformer
        Try
            Return gBooster.GetErrorPattern(Id, Pattern, Parameters)
        Catch ex As Exception
            If (IsNothing(ex.InnerException)) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbCrLf + ex.StackTrace, ex)
            End If
        End Try
    End Function
End Class

End Namespace
