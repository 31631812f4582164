Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore

Namespace SPAP
Partial Friend Class DocumentHandler
    Private CreditorSearchAlgoFound As String

    Public Sub New()
        ' Shares the clearing with Reset, so a new handler starts with no creditor search result
        ' recorded.
        Reset()
    End Sub

    Sub Reset()
        CreditorSearchAlgoFound = ""
    End Sub

    Friend Function OnComplete_DocSplitter(ByVal SuperDoc As SuperDoc, ByVal Result As RID) As Boolean
        log_debug("OnComplete_DocSplitter", "Start")
        'Problem with barcodes at the edge of the page or when the barcodes start too early
        Dim Field As Field = Nothing
        ' The region is changed only when the barcode field's region is found; otherwise the split
        ' result stays as it was.
        If gSPCore.Result_GetRegion(Result, gFieldMapping.Barcode, Field) Then
            Field.Value.BoundingBox.Left = 0
            Field.Value.BoundingBox.Top = 0
            Field.Value.BoundingBox.Right = 0 'width*300/25.4mm
            Field.Value.BoundingBox.Bottom = 1  'height*300/25.4mm ??
        End If

        log_debug("OnComplete_DocSplitter", "End")
    End Function

End Class
End Namespace
