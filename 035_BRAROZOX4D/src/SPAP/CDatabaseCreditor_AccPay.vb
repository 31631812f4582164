' Combines two sources for creditor column names. Name, ColumnId, country code, bank number,
' account number, IBAN and both tax-id properties have no storage here. They read and write
' straight through to the shared CreditorData mapping reached via gContextEngine, so a change made
' here is seen by every other user of that object. City, zip, bank account country, ColumnName and
' the five XPRO columns are local fields with fixed defaults. ColumnCompanyCode is decided at
' runtime: it uses the context mapping's property of that name when its type has one, otherwise
' the local field.
Namespace SPAP
<CLSCompliant(True)> _
Public Class CDatabaseCreditor_AccPay

#Region "Attributes"
    ''' <summary>
    ''' These defaults live only in this instance; setting them does not touch the shared context
    ''' mapping.
    ''' </summary>
    Private mColumnName As String = "NAME1"
    Private mColumnCity As String = "ORT1"
    Private mColumnZip As String = "PSTLZ"
    Private mColumnBankAccountCountry As String = "BANKS"
    Private mColumnXPRO1 As String = "XPRO1"
    Private mColumnXPRO2 As String = "XPRO2"
    Private mColumnXPRO3 As String = "XPRO3"
    Private mColumnXPRO4 As String = "XPRO4"
    Private mColumnXPRO5 As String = "XPRO5"
    Private mColumnCompanyCode As String = "BUKR"

#End Region
#Region "Constructor"
    Friend Sub New()
        'nothing for now
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' The mapping is looked up again on every access rather than cached, so each delegated
    ''' property sees whatever CreditorData the global engine holds at that moment. gContextEngine
    ''' and its DatabaseMapping must be set up before any delegated property is used.
    ''' </summary>
    Friend ReadOnly Property ContextDatabaseCreditorMapping() As Zendelor.AddIn.DContext.CDatabaseCreditor
        Get
            Return gContextEngine.DatabaseMapping.CreditorData
        End Get
    End Property

    ''' <summary>
    ''' Assigning Name changes the shared context mapping's Name, not a local copy.
    ''' </summary>
    Public Property Name() As String
        Get
            Return ContextDatabaseCreditorMapping.Name
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.Name = value
        End Set
    End Property

    Public Property ColumnId() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnId
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnId = value
        End Set
    End Property

    Public Property ColumnCountryCode() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnCountryCode
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnCountryCode = value
        End Set
    End Property

    Public Property ColumnBankNumber() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnBankNumber
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnBankNumber = value
        End Set
    End Property

    Public Property ColumnAccountNumber() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnAccountNumber
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnAccountNumber = value
        End Set
    End Property

    Public Property ColumnIBAN() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnIBAN
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnIBAN = value
        End Set
    End Property

    Public Property ColumnSalesTaxId() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnSalesTaxId
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnSalesTaxId = value
        End Set
    End Property

    Public Property ColumnTaxId() As String
        Get
            Return ContextDatabaseCreditorMapping.ColumnTaxId
        End Get
        Friend Set(ByVal value As String)
            ContextDatabaseCreditorMapping.ColumnTaxId = value
        End Set
    End Property

    Public Property ColumnName() As String
        Get
            Return mColumnName
        End Get
        Friend Set(ByVal value As String)
            mColumnName = value
        End Set
    End Property

    Public Property ColumnCity() As String
        Get
            Return mColumnCity
        End Get
        Friend Set(ByVal value As String)
            mColumnCity = value
        End Set
    End Property

    Public Property ColumnZip() As String
        Get
            Return mColumnZip
        End Get
        Friend Set(ByVal value As String)
            mColumnZip = value
        End Set
    End Property

    Public Property ColumnBankAccountCountry() As String
        Get
            Return mColumnBankAccountCountry
        End Get
        Friend Set(ByVal value As String)
            mColumnBankAccountCountry = value
        End Set
    End Property

    Public Property ColumnXPRO1() As String
        Get
            Return mColumnXPRO1
        End Get
        Friend Set(ByVal value As String)
            mColumnXPRO1 = value
        End Set
    End Property

    Public Property ColumnXPRO2() As String
        Get
            Return mColumnXPRO2
        End Get
        Friend Set(ByVal value As String)
            mColumnXPRO2 = value
        End Set
    End Property

    Public Property ColumnXPRO3() As String
        Get
            Return mColumnXPRO3
        End Get
        Friend Set(ByVal value As String)
            mColumnXPRO3 = value
        End Set
    End Property

    Public Property ColumnXPRO4() As String
        Get
            Return mColumnXPRO4
        End Get
        Friend Set(ByVal value As String)
            mColumnXPRO4 = value
        End Set
    End Property

    Public Property ColumnXPRO5() As String
        Get
            Return mColumnXPRO5
        End Get
        Friend Set(ByVal value As String)
            mColumnXPRO5 = value
        End Set
    End Property

    Public Property ColumnCompanyCode() As String
        Get
            ' The property is found by name through reflection, so this code needs no compile-time
            ' member called ColumnCompanyCode on the context type. If the property exists, its
            ' value is returned via CStr. Otherwise the local field is the fallback. Example: when
            ' the context type lacks the property, the getter returns "BUKR" until the setter
            ' stores something else locally.
            Dim vType = ContextDatabaseCreditorMapping.GetType
            Dim PropertyInfo As System.Reflection.PropertyInfo = vType.GetProperty("ColumnCompanyCode")
            If Not IsNothing(PropertyInfo) Then
                Return CStr(PropertyInfo.GetValue(ContextDatabaseCreditorMapping, Nothing))
            End If
            Return mColumnCompanyCode
        End Get
        Friend Set(ByVal value As String)
            ' The setter uses the same test as the getter. When the context property exists, only
            ' it is written and mColumnCompanyCode keeps its old value, which the getter then
            ' ignores.
            Dim vType = ContextDatabaseCreditorMapping.GetType
            Dim PropertyInfo As System.Reflection.PropertyInfo = vType.GetProperty("ColumnCompanyCode")
            If Not IsNothing(PropertyInfo) Then
                PropertyInfo.SetValue(ContextDatabaseCreditorMapping, value, Nothing)
            Else
                mColumnCompanyCode = value
            End If
        End Set
    End Property

#End Region
End Class
End Namespace
