' Event data holding a SuperDoc and a RID result, both set once in the constructor and exposed
' read-only; neither is checked, so either may be Nothing.
Namespace SPAP
<CLSCompliant(True), System.Runtime.InteropServices.ComVisible(False)> _
Public Class CustomOnCompleteAfterExtractionArgs
    Inherits System.EventArgs

    Private m_superdoc As Zendelor.AddIn.DCore.SuperDoc
    Private m_result As Zendelor.AddIn.DRID.RID

    Public Sub New(ByVal superdoc As Zendelor.AddIn.DCore.SuperDoc, ByVal result As Zendelor.AddIn.DRID.RID)
        m_superdoc = superdoc
        m_result = result
    End Sub

    Public ReadOnly Property SuperDoc() As Zendelor.AddIn.DCore.SuperDoc
        Get
            Return m_superdoc
        End Get

    End Property

    Public ReadOnly Property Result() As Zendelor.AddIn.DRID.RID
        Get
            Return m_result
        End Get
    End Property

End Class
End Namespace
