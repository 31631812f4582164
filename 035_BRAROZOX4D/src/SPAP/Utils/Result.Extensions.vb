Imports System.Runtime.CompilerServices

Namespace SPAP

    ''' <summary>The field value of a recognition result, read as Result.GetFieldValue(name).</summary>
    Friend Module ResultExtensions

        <Extension()>
        Friend Function GetFieldValue(ByVal Result As Zendelor.AddIn.DRID.RID, ByVal RegionName As String) As String
            Return Utils.Result.GetFieldValue(Result, RegionName)
        End Function

    End Module

End Namespace
