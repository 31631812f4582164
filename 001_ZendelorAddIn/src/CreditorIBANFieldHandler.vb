' Field handler for "CreditorIBAN" whose only override sends validation to OnValidate_IBAN and
' returns its verdict, so approval is left to the FieldHandler base.
Option Explicit On

Imports Zendelor.Document
Imports Zendelor.Osw
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DRID

<X4DHandlerAttribute(DCore.EDataHandlerType.Field, "CreditorIBAN")> _
Public Class CreditorIBANFieldHandler
       Inherits FieldHandler

#Region "Public methods"

       Public Overrides Function OnValidate(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnValidate_IBAN(Result, Region)
       End Function

#End Region

End Class
