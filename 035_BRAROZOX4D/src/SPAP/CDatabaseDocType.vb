' Maps the document-type list: its name and its key, NList and value column names. Each starts
' from a fixed default, is publicly readable and can be changed only through Friend setters inside
' the assembly.
Namespace SPAP
''' <summary>
''' Class for Database Mapping of the DocType
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> _
Public Class CDatabaseDocType

#Region "Attributes"
    Private mName As String = "cxkBelegart"
    Private mColumnKey As String = "KEY"
    ''' <summary>
    ''' ColumnValue adds a third column beyond the key and NList pair that the due-date and
    ''' invoice-number mappings carry.
    ''' </summary>
    Private mColumnNList As String = "NLIST"
    Private mColumnValue As String = "VALUE"

#End Region

#Region "Constructor"
    ''' <summary>
    ''' All defaults come from the field initialisers; the constructor adds nothing.
    ''' </summary>
    Friend Sub New()
        'nothing for now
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
    End Property 'Name

    Public Property ColumnNList() As String
        Get
            Return mColumnNList
        End Get
        Friend Set(ByVal Value As String)
            mColumnNList = Value
        End Set
    End Property 'ColumnNList

    Public Property ColumnKey() As String
        Get
            Return mColumnKey
        End Get
        Friend Set(ByVal Value As String)
            mColumnKey = Value
        End Set
    End Property 'ColumnKey

    Public Property ColumnValue() As String
        Get
            Return mColumnValue
        End Get
        Friend Set(ByVal Value As String)
            mColumnValue = Value
        End Set
    End Property 'ColumnValue

#End Region

End Class
End Namespace
