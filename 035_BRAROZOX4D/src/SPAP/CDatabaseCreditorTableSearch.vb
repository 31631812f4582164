' Maps the creditor table-search table: its name plus the id, company-code and table-search column
' names. Each is publicly readable but reassignable only through Friend setters inside the
' assembly. Every column here has a default, so no property starts as Nothing.
Namespace SPAP
''' <summary>
''' Class for Database Mapping of the Creditor Tablesearch
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> _
Public Class CDatabaseCreditorTableSearch

#Region "Attributes"
    Private mName As String = "Master_CreditorTableSearch"

    Private mColumnId As String = "CREDITORID"

    Private mColumnCompanyCode As String = "COMPANYCODE"

    Private mColumnTableSearch As String = "TABLESEARCH"

#End Region
#Region "Constructor"
    ''' <summary>
    ''' Creation stays inside the assembly, and all values come from the field initialisers above.
    ''' </summary>
    Friend Sub New()
        'leer
    End Sub
#End Region

#Region "Properties"

    Public Property Name() As String
        Get
            Return mName
        End Get
        Friend Set(ByVal Value As String)
            mName = Value
        End Set
    End Property

    Public Property ColumnId() As String
        Get
            Return mColumnId
        End Get
        Friend Set(ByVal value As String)
            mColumnId = value
        End Set
    End Property

    Public Property ColumnCompanyCode() As String
        Get
            Return mColumnCompanyCode
        End Get
        Friend Set(ByVal value As String)
            mColumnCompanyCode = value
        End Set
    End Property

    Public Property ColumnTableSearch() As String
        Get
            Return mColumnTableSearch
        End Get
        Friend Set(ByVal value As String)
            mColumnTableSearch = value
        End Set
    End Property

#End Region 'Properties

End Class
End Namespace
