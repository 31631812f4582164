' Field handler for "CreditorSalesTaxId" whose approval goes to OnApprove_VatRegNo. That routine
' takes a single False flag instead of the False, True pair that generic approval receives.
Option Explicit On

Imports Zendelor.Document
Imports Zendelor.Osw
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DRID

<X4DHandlerAttribute(DCore.EDataHandlerType.Field, "CreditorSalesTaxId")> _
Public Class CreditorSalesTaxIdFieldHandler

       Inherits FieldHandler

#Region "Public methods"

       Public Overrides Function OnApprove(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnApprove_VatRegNo(Result, Region, False)
       End Function

#End Region

End Class
