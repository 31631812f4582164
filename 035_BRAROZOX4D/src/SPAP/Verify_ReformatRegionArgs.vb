' Event data pairing a RID Field with an ERegionType. Both are set in the constructor and exposed
' read-only; the field reference is only ever assigned there, so it stays fixed.
Namespace SPAP
<System.Runtime.InteropServices.ComVisible(False), CLSCompliant(True)> _
Public Class Verify_ReformatRegionArgs
    Inherits System.EventArgs

    Private m_field As Zendelor.AddIn.DRID.Field = Nothing
    ''' <summary>
    ''' ReadOnly, so the region type cannot change after construction.
    ''' </summary>
    Private ReadOnly m_regiontype As Zendelor.AddIn.DCID.ERegionType

    Public Sub New(ByVal Field As Zendelor.AddIn.DRID.Field, ByVal RegionType As Zendelor.AddIn.DCID.ERegionType)
        m_field = Field
        m_regiontype = RegionType
    End Sub

    Public ReadOnly Property Field() As Zendelor.AddIn.DRID.Field
        Get
            Return m_field
        End Get

    End Property

    Public ReadOnly Property RegionType() As Zendelor.AddIn.DCID.ERegionType
        Get
            Return m_regiontype
        End Get
    End Property

End Class
End Namespace
