' Field handler for "Addressee" that passes validation and approval straight to XGlobals.SPAP and
' returns their Boolean results unchanged.
Option Explicit On

Imports Zendelor.Document
Imports Zendelor.Osw
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DRID

<X4DHandlerAttribute(DCore.EDataHandlerType.Field, "Addressee")> _
Public Class AddresseeFieldHandler
   Inherits FieldHandler

#Region "Public methods"

       Public Overrides Function OnValidate(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnValidate_Addresse(Result, Region)
       End Function

       ''' <summary>
       ''' Uses the generic OnApprove_Field with flags False, True, the same call several other
       ''' field handlers make.
       ''' </summary>
       Public Overrides Function OnApprove(ByVal Result As RID, ByVal Region As Region) As Boolean
           Return XGlobals.SPAP.OnApprove_Field(Result, Region, False, True)
       End Function

#End Region

End Class
