' Field handler for "CompanyCode" that hands validation and approval to XGlobals.SPAP and returns
' their Boolean results unchanged.
Option Explicit On

Imports Zendelor.Document
Imports Zendelor.Osw
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DRID

<X4DHandlerAttribute(DCore.EDataHandlerType.Field, "CompanyCode")> _
Public Class CompanyCodeFieldHandler
   Inherits FieldHandler

#Region "Public methods"

       Public Overrides Function OnValidate(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnValidate_CompanyCode(Result, Region)
       End Function

       ''' <summary>
       ''' Approval uses a routine specific to company codes rather than the generic
       ''' OnApprove_Field, but passes the same False, True flags.
       ''' </summary>
       Public Overrides Function OnApprove(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnApprove_CompanyCode(Result, Region, False, True)
       End Function

#End Region

End Class
