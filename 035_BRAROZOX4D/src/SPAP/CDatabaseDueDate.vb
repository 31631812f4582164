Namespace SPAP
''' <summary>
''' Class for Database Mapping of the Due Date
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> _
Public Class CDatabaseDueDate

#Region "Attributes"
    ''' <summary>
    ''' List name and column defaults for the due date list; they apply until the Friend setters
    ''' override them.
    ''' </summary>
    Private mName As String = "cxkDueDate"
    Private mColumnKey As String = "KEY"
    ''' <summary>
    ''' No value column is mapped for this list, unlike the document type list.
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
    ''' The name of cxkDueDate list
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
