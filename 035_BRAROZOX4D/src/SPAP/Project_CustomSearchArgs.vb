' Event data holding a SuperDoc, a RID result and a search name, all fixed at construction and
' exposed read-only. The constructor performs no checks, so any of them may be Nothing.
Namespace SPAP
<CLSCompliant(True), System.Runtime.InteropServices.ComVisible(False)> _
Public Class Project_CustomSearchArgs
    Inherits System.EventArgs

    Private m_superdoc As Zendelor.AddIn.DCore.SuperDoc
    Private m_result As Zendelor.AddIn.DRID.RID
    Private m_searchname As String

    Public Sub New(ByVal superdoc As Zendelor.AddIn.DCore.SuperDoc, ByVal result As Zendelor.AddIn.DRID.RID, ByVal SearchName As String)
        m_superdoc = superdoc
        m_result = result
        ' The search name is stored as passed, with no trimming or case change.
        m_searchname = SearchName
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

    Public ReadOnly Property SearchName() As String
        Get
            Return m_searchname
        End Get
    End Property


End Class
End Namespace
