Namespace SPAP
    ''' <summary>
    ''' Structure to hold exception entries
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> Structure SExceptionStructure

        ''' <summary>
        ''' TimeStamp of Exception
        ''' </summary>
        Dim TimeStamp As DateTime

        ''' <summary>
        ''' Exeption Message
        ''' </summary>
        Dim Exception As String
    End Structure
End Namespace
