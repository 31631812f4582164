' Page-level handler that passes each extracted page, with its command and step integers, to
' XGlobals.SPAP.OnPageExtracted and returns the Boolean it gives back.
Option Explicit On

Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DOsswWrapper
Imports Zendelor.AddIn.DRID

<X4DHandlerAttribute(DCore.EDataHandlerType.Page, "")> _
	Public Class PageHandler
   Inherits AddInManager.PageHandler

#Region "Overrides"

       Public Overrides Function OnPageExtracted(ByVal oPage As DCore.Page, ByVal lCommand As Integer, ByVal lStep As Integer) As Boolean
           Return XGlobals.SPAP.OnPageExtracted(oPage, lCommand, lStep)
       End Function

#End Region

End Class
