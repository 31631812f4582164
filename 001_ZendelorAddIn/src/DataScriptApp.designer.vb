Imports System.AddIn.Contract.Collections
Imports Zendelor.AddIn.AddInManager

''' <summary>
''' The add-in's entry point, as the data-script template makes it: the script host creates it with the host context,
''' and the add-in manager calls the members below by name (InitializeAddIn, UpdateHost, FreeWrapperRessources,
''' FireComponentEventIntPtr); each hands on to the data-script dispatcher for this assembly.
''' </summary>
Partial Public Class DataScriptApp
    Inherits Zendelor.AddIn.DataScriptApplication

    Protected Sub New(ByVal initArgs As IRemoteArgumentArrayContract)
        MyBase.New(initArgs)
    End Sub

    Public Sub InitializeAddIn(ByVal StartMode As EAddInStartMode)
        DataScriptDispatcher.InitializeAddIn(GetType(DataScriptApp).Assembly, Me, StartMode)
    End Sub

    Public Sub UpdateHost()
        DataScriptDispatcher.UpdateHost(GetType(DataScriptApp).Assembly, Me)
    End Sub

    Public Sub FreeWrapperRessources()
        WrapperList.FreeWrapperList()
    End Sub

    Public Function FireComponentEventIntPtr(ByVal EventName As String, ByVal Parameters As Object(), ByVal ParameterTypes As String()) As Object
        Return DataScriptDispatcher.FireComponentEventIntPtr(GetType(DataScriptApp).Assembly, Me, EventName, Parameters, ParameterTypes)
    End Function

End Class
