' Unwraps the add-in wrapper objects for CID and RID into their interop objects. Each function
' reads the wrapper's non-public instance field m_InternalCOMObject through reflection. Both
' functions follow the same steps and return Nothing for a Nothing argument.
Imports Zendelor.DCID


Namespace SPConfig
    Public Class Utils

        ''' <summary>
        ''' Converts com object of Zendelor.AddIn.DCID.CID to an object of Zendelor.DCID.Interop.CID
        ''' </summary>
        Public Shared Function ConvertCIDToInterop(ByVal CID As Zendelor.AddIn.DCID.CID) As Zendelor.DCID.Interop.CID
            Dim m_CID As Zendelor.DCID.Interop.CID = Nothing
            If Not IsNothing(CID) Then
                ' GetField with Instance Or NonPublic searches the wrapper's runtime type. It does
                ' not find private fields declared on base classes, so the field must be declared
                ' on the wrapper's own class.
                Dim fi As System.Reflection.FieldInfo = CID.GetType().GetField("m_InternalCOMObject", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
                If IsNothing(fi) Then
                    ' A missing or empty field throws an ApplicationException instead of returning
                    ' Nothing, so a caller can tell this case apart from a Nothing input.
                    Throw New System.ApplicationException("could not find wrapper's internal field")
                    End If
                Dim obj As Object = fi.GetValue(CID)
                If IsNothing(obj) Then
                    Throw New System.ApplicationException("could not access wrapper's internal field")
                    End If
                ' CType throws InvalidCastException if the stored object cannot be cast to the
                ' interop CID type.
                m_CID = CType(obj, Zendelor.DCID.Interop.CID)
                End If
            Return m_CID
        End Function

        ''' <summary>
        ''' Converts com object of Zendelor.AddIn.DRID.RID to an object of Zendelor.DRID.Interop.RID
        ''' </summary>
        Public Shared Function ConvertRIDToInterop(ByVal RID As Zendelor.AddIn.DRID.RID) As Zendelor.DRID.Interop.RID
            Dim m_RID As Zendelor.DRID.Interop.RID = Nothing
            If Not IsNothing(RID) Then
                ' Performs the same reflection lookup as ConvertCIDToInterop, on the RID wrapper.
                Dim fi As System.Reflection.FieldInfo = RID.GetType().GetField("m_InternalCOMObject", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
                If IsNothing(fi) Then
                    Throw New System.ApplicationException("could not find wrapper's internal field")
                    End If
                Dim obj As Object = fi.GetValue(RID)
                If IsNothing(obj) Then
                    Throw New System.ApplicationException("could not access wrapper's internal field")
                    End If
                m_RID = CType(obj, Zendelor.DRID.Interop.RID)
                End If
            Return m_RID
        End Function
    End Class

End Namespace
