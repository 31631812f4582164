Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

    ''' <summary>
    ''' Both layouts create a fresh instance, so these defaults always apply after
    ''' SetDefaultDatabaseMappingMode. The setters are Friend.
    ''' </summary>
    <Global.System.CLSCompliant(True)> Public Class CDatabaseServiceDate

    ''' <summary>
    ''' Friend, so only this assembly creates instances. The field initialisers run first, so the
    ''' empty body needs no code.
    ''' </summary>
    Friend Sub New()

    End Sub

    Public Property Name() As String
        Friend Set(ByVal Value As String)
            mName = Value
        End Set
        Get
            Return mName
        End Get
    End Property

    Public Property ColumnNList() As String
        Friend Set(ByVal Value As String)
            mColumnNList = Value
        End Set
        Get
            Return mColumnNList
        End Get
    End Property

    Public Property ColumnKey() As String
        Friend Set(ByVal Value As String)
            mColumnKey = Value
        End Set
        Get
            Return mColumnKey
        End Get
    End Property

    ''' <summary>
    ''' Only Name differs from CDatabaseOrdernumber's defaults, which use the same KEY and NLIST.
    ''' Field order does not matter, because each property reads only its own field.
    ''' </summary>
    Private mName As String = "cxkServicedate"
    Private mColumnKey As String = "KEY"
    Private mColumnNList As String = "NLIST"

  End Class

End Namespace
