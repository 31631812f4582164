' Field handler for "CreditorTaxId" that overrides only approval and sends it to the generic
' OnApprove_Field. Unlike CreditorSalesTaxId, it does not use the VAT-number routine.
Option Explicit On

Imports Zendelor.Document
Imports Zendelor.Osw
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DRID

<X4DHandlerAttribute(DCore.EDataHandlerType.Field, "CreditorTaxId")> _
Public Class CreditorTaxIdFieldHandler
       Inherits FieldHandler

#Region "Public methods"

       Public Overrides Function OnApprove(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnApprove_Field(Result, Region, False, True)
       End Function

#End Region

End Class
