' A plain mutable holder for one position row's values; the DBFields and FilterFields arrays stay
' Nothing until assigned.
Namespace SPAP
Friend Class CPosData
    Public RowIndex As Integer
    Public Menge As Double
    Public Preiseinheit As Integer
    Public Einzelpreis As Double
    Public BestPos As String
    Public RabattSatz As Double
    Public Text As String
    Public DBFields() As String
    Public FilterFields() As String
End Class
End Namespace
