' Reads a named field's text from an extraction result, returning an empty string if the result,
' name or region is missing or the region is not a field.
Imports Zendelor.AddIn.DRID

Namespace SPAP.Utils
    Friend Class Result
        Friend Shared Function GetFieldValue(ByVal Result As RID, ByVal RegionName As String) As String
            If Result Is Nothing OrElse RegionName = "" Then Return ""
            If Not Result.Regions.ItemExists(RegionName) Then Return ""
            If Result.Regions(RegionName).RegionType <> ERegionType.rtField Then Return ""
            Return Result.Regions(RegionName).ToField.Value.Text
        End Function
    End Class
End Namespace
