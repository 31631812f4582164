Namespace SPAP
''' <summary>
''' Class for Database Mapping of the invoicenumber
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> _
Public Class CDatabaseInvoicenumber

#Region "Attributes"
    ''' <summary>
    ''' List name and column defaults for the invoice number list; they apply until the Friend
    ''' setters override them.
    ''' </summary>
    Private mName As String = "cxkRechnungsnummer"
    Private mColumnKey As String = "KEY"
    ''' <summary>
    ''' Key and NList only, with the same default column names as the due date list.
    ''' </summary>
    Private mColumnNList As String = "NLIST"

#End Region

#Region "Constructor"
    Friend Sub New()
        'nothing for now
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The name of cxkRechnungsnummer list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Friend Set(ByVal Value As String)
            mName = Value
        End Set
    End Property 'Name

    ''' <summary>
    ''' The column name for NList number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ColumnNList() As String
        Get
            Return mColumnNList
        End Get
        Friend Set(ByVal Value As String)
            mColumnNList = Value
        End Set
    End Property 'ColumnNList

    ''' <summary>
    ''' The column name for key value
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ColumnKey() As String
        Get
            Return mColumnKey
        End Get
        Friend Set(ByVal Value As String)
            mColumnKey = Value
        End Set
    End Property 'ColumnKey

#End Region
End Class
End Namespace
