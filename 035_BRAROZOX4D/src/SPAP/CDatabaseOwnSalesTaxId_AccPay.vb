' Maps the own sales-tax-id table, keeping state in two places: Name and ColumnSalesTaxId read and
' write the context engine's OwnSalesTaxIdData through the global gContextEngine, while
' ColumnCompanyCode is stored locally with the default COMPANYCODE. Creating a new instance
' therefore resets only the company-code column.
Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

  <Global.System.CLSCompliant(True)> Public Class CDatabaseOwnSalesTaxId_AccPay

    Public Sub New()

    End Sub

    Public Property Name() As String
        Friend Set(ByVal Value As String)
            AccPayGlobals.gContextEngine.DatabaseMapping.OwnSalesTaxIdData.Name = Value
        End Set
        Get
            Return AccPayGlobals.gContextEngine.DatabaseMapping.OwnSalesTaxIdData.Name
        End Get
    End Property

    Public Property ColumnCompanyCode() As String
        Friend Set(ByVal Value As String)
            mColumnCompanyCode = value
        End Set
        Get
            Return mColumnCompanyCode
        End Get
    End Property

    Public Property ColumnSalesTaxId() As String
        Friend Set(ByVal Value As String)
            AccPayGlobals.gContextEngine.DatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId = Value
        End Set
        Get
            Dim lRetVal As String

            lRetVal = AccPayGlobals.gContextEngine.DatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId
            Return lRetVal
        End Get
    End Property
    Private mColumnCompanyCode As String = "COMPANYCODE"
  End Class

End Namespace
