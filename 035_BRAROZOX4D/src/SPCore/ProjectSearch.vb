' Declares handler delegates for custom debitor and creditor searches, placed in two namespaces.
' Both take Project_CustomSearchArgs as their argument type.
Imports Zendelor.DTX.Interop
Imports System.Runtime.InteropServices

Namespace SPCore
Public Delegate SUB Project_CustomDebitorSearchEventHandler(byVal sender as object, byVal e as  Project_CustomSearchArgs)

End Namespace


Namespace SPAP
<System.Runtime.InteropServices.ComVisible(False)> _
<System.CLSCompliant(True)> _
Public Delegate Sub Project_CustomCreditorSearchEventHandler(ByVal sender As Object, ByVal e As Project_CustomSearchArgs)
End Namespace
