' Plain record of one batch entry's key, values and the time CSupportBatch.Add stored it.
Option Strict On
Option Explicit On

Namespace SPAP
    <CLSCompliant(True)> Friend Class CSupportBatchItem
        Public Key As String
        Public DefaultValue As String
        Public PropertyValue As String
        Public CurrentValue As String
        Public TimeStamp As Date
    End Class
End Namespace
