Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

  ''' <summary>
  ''' These defaults serve the standard layout. The compact layout overwrites all three with
  ''' "cxkOrderNumber", KEY and NLIST.
  ''' </summary>
  <Global.System.CLSCompliant(True)> Public Class CDatabaseOrdernumber

    ''' <summary>
    ''' Friend, so only code in this assembly can create an instance. The field initialisers below
    ''' run before this empty body, so a new instance already holds all three default names.
    ''' </summary>
    Friend Sub New()

    End Sub

    Public Property Name() As String
        Friend Set(ByVal Value As String)
            ' Public callers can read but not change the name, because this setter is Friend. It
            ' stores any value, including Nothing, without checks.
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


    Private mName As String = "cxkBestellnummer"
    Private mColumnKey As String = "KEY"
    Private mColumnNList As String = "NLIST"

End Class

End Namespace
