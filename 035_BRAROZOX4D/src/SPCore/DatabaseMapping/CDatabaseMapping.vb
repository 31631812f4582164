' Configuration objects that name a database table and its columns. CDatabaseAddressee carries a
' Name plus one string per column. Its constructor fills every one with a default, and plain
' get/set properties then replace them with no checks, so Nothing or empty names are accepted as
' given. CDatabaseMapping owns a single CDatabaseAddressee created along with the mapping and
' hands out that same instance, so callers adjust names on it rather than swapping it.
Namespace SPCore.DatabaseMapping

#Region " ----------------------------- CDatabaseAddressee -------------------------"
  Public Class CDatabaseAddressee

    ''' <summary>
    ''' Every property gets its default here, so no name is left Nothing after construction, and a
    ''' caller only overrides the names that differ in its own database.
    ''' </summary>
    Public Sub New()
      ' Standartwerte vorgeben
      Name = "Master_Debitor"

      ' Each default column name is the upper-case form of the property's suffix, e.g. ColumnDPRO1
      ' maps to DPRO1 and ColumnCompanyCode to COMPANYCODE.
      ColumnDPRO1 = "DPRO1"
      ColumnDPRO2 = "DPRO2"
      ColumnDPRO3 = "DPRO3"
      ColumnDPRO4 = "DPRO4"
      ColumnDPRO5 = "DPRO5"
      ColumnDRE = "DRE"

      ColumnCompanyCode = "COMPANYCODE"
      ColumnSimple = "SIMPLE"

      ' The address columns follow the same scheme: NAME1, NAME2, STREET, POSTCODE, CITY and
      ' COUNTRY.
      ColumnNAME1 = "NAME1"
      ColumnNAME2 = "NAME2"
      ColumnSTREET = "STREET"
      ColumnPOSTCODE = "POSTCODE"
      ColumnCITY = "CITY"
      ColumnCOUNTRY = "COUNTRY"
    End Sub
    '
    ' Properties
    '
    Private _Name As String
    ''' <summary>
    ''' Name defaults to Master_Debitor, not to a string derived from the property name as every
    ''' column property does.
    ''' </summary>
    Public Property Name() As String
      Get
        Return _Name
      End Get
      Set(ByVal value As String)
        _Name = value
      End Set
    End Property

    Private _ColumnDPRO1 As String
    Public Property ColumnDPRO1() As String
      Get
        Return _ColumnDPRO1
      End Get
      Set(ByVal value As String)
        _ColumnDPRO1 = value
      End Set
    End Property

    Private _ColumnDPRO2 As String
    Public Property ColumnDPRO2() As String
      Get
        Return _ColumnDPRO2
      End Get
      Set(ByVal value As String)
        _ColumnDPRO2 = value
      End Set
    End Property

    Private _ColumnDPRO3 As String
    Public Property ColumnDPRO3() As String
      Get
        Return _ColumnDPRO3
      End Get
      Set(ByVal value As String)
        _ColumnDPRO3 = value
      End Set
    End Property

    Private _ColumnDPRO4 As String
    Public Property ColumnDPRO4() As String
      Get
        Return _ColumnDPRO4
      End Get
      Set(ByVal value As String)
        _ColumnDPRO4 = value
      End Set
    End Property

    Private _ColumnDPRO5 As String
    Public Property ColumnDPRO5() As String
      Get
        Return _ColumnDPRO5
      End Get
      Set(ByVal value As String)
        _ColumnDPRO5 = value
      End Set
    End Property

    Private _ColumnDRE As String
    Public Property ColumnDRE() As String
      Get
        Return _ColumnDRE
      End Get
      Set(ByVal value As String)
        _ColumnDRE = value
      End Set
    End Property

    Private _ColumnCompanyCode As String
    Public Property ColumnCompanyCode() As String
      Get
        Return _ColumnCompanyCode
      End Get
      Set(ByVal value As String)
        _ColumnCompanyCode = value
      End Set
    End Property

    Private _ColumnSimple As String
    Public Property ColumnSimple() As String
      Get
        Return _ColumnSimple
      End Get
      Set(ByVal value As String)
        _ColumnSimple = value
      End Set
    End Property

    Private _ColumnNAME1 As String
    Public Property ColumnNAME1() As String
      Get
        Return _ColumnNAME1
      End Get
      Set(ByVal value As String)
        _ColumnNAME1 = value
      End Set
    End Property

    Private _ColumnNAME2 As String
    Public Property ColumnNAME2() As String
      Get
        Return _ColumnNAME2
      End Get
      Set(ByVal value As String)
        _ColumnNAME2 = value
      End Set
    End Property

    Private _ColumnSTREET As String
    Public Property ColumnSTREET() As String
      Get
        Return _ColumnSTREET
      End Get
      Set(ByVal value As String)
        _ColumnSTREET = value
      End Set
    End Property

    Private _ColumnPOSTCODE As String
    Public Property ColumnPOSTCODE() As String
      Get
        Return _ColumnPOSTCODE
      End Get
      Set(ByVal value As String)
        _ColumnPOSTCODE = value
      End Set
    End Property

    Private _ColumnCITY As String
    Public Property ColumnCITY() As String
      Get
        Return _ColumnCITY
      End Get
      Set(ByVal value As String)
        _ColumnCITY = value
      End Set
    End Property

    Private _ColumnCOUNTRY As String
    Public Property ColumnCOUNTRY() As String
      Get
        Return _ColumnCOUNTRY
      End Get
      Set(ByVal value As String)
        _ColumnCOUNTRY = value
      End Set
    End Property

  End Class
#End Region

#Region " ----------------------------- CDatabaseMapping -------------------------"

  ''' <summary>
  ''' Holds the addressee mapping only; the constructor is empty because the addressee instance is
  ''' created by the field initializer before it runs.
  ''' </summary>
  Public Class CDatabaseMapping

    Public Sub New()

    End Sub

    '
    ' Properties
    '
    Private mTableAddressee As New CDatabaseAddressee
    ''' <summary>
    ''' Returns the same instance on every call, so names changed through it persist for the life of
    ''' this mapping and are seen by every holder of the mapping.
    ''' </summary>
    Public ReadOnly Property TableAddressee() As CDatabaseAddressee
      Get
        Return mTableAddressee
      End Get
    End Property

  End Class
#End Region

End Namespace
