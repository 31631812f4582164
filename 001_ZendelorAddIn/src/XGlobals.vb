''' <summary>
''' The invoice package of the process, as the handlers reach it: 035's Context_AccPay, the one instance that 035 keeps
''' as SPAP.AccPayGlobals.Globals.SPAP. The add-in connects it to its application and object factory when the script
''' host starts the add-in; without the licence Context_AccPay that connect is refused and the add-in does not start.
''' </summary>
Friend NotInheritable Class XGlobals

    Friend Shared SPAP As Context_AccPay

End Class

Partial Public Class DataScriptApp

    Protected Overrides Sub OnStartup()
        XGlobals.SPAP = Context_AccPay.GetInstance(App, ObjectFactory)
    End Sub

End Class

Namespace DCore

    ''' <summary>The handler types as the invoice add-in spells them (DCore.EDataHandlerType): Zendelor.AddIn.EDataHandlerType.</summary>
    Public Enum EDataHandlerType
        Field = Zendelor.AddIn.EDataHandlerType.Field
        DocumentTemplate = Zendelor.AddIn.EDataHandlerType.DocumentTemplate
        Document = Zendelor.AddIn.EDataHandlerType.Document
        Page = Zendelor.AddIn.EDataHandlerType.Page
        SuperDoc = Zendelor.AddIn.EDataHandlerType.SuperDoc
    End Enum

End Namespace
