' Holds the names for the order-date lookup table, preset by field initializers to cxkOrderDate,
' KEY and NLIST, so SetDefaultDatabaseMapping only has to construct it.
Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

  <Global.System.CLSCompliant(True)> Public Class CDatabaseOrderDate

    ''' <summary>
    ''' Friend, so instances are created only inside this assembly.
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


    Private mName As String = "cxkOrderDate"
    Private mColumnKey As String = "KEY"
    Private mColumnNList As String = "NLIST"


End Class

End Namespace
