' Helpers for the verification client. They check whether the current verify region can be read,
' whether the current user is in the configured override-menu list, and what the current region is
' called. GetCurrentRegionName calls IsCurrentRegionInZombiState first. It only returns a name in
' verify or supervisor roles, and it returns an empty string on any exception.
Imports DVSTAProxyLib
Imports System.Runtime.InteropServices.Marshal
Imports Microsoft.VisualBasic
Imports System.Linq.Enumerable

Imports Zendelor.DCore.Interop
Imports Zendelor.DRID.Interop

Namespace SPAP.Utils

    Public Class Verify

        ''' <summary>
        ''' Returns False only when the probe finishes without an exception. A missing VerifyCore or
        ''' current region still counts as not zombie, and the text read is discarded.
        ''' DoNotGetComponent skips refreshing the component pointer before the probe.
        ''' </summary>
        Public Shared Function IsCurrentRegionInZombiState(ByVal DoNotGetComponent As Boolean) As Boolean
            Dim CurRegName As String
            IsCurrentRegionInZombiState = True
            Try
                'Get X3D VerifyCore objects
                If Not DoNotGetComponent Then CVerifyCorePointer.GetComponent()
                'Get CurrentRegion from CoreData
                If Not IsNothing(CVerifyCorePointer.VerifyCore) Then
                    If Not CVerifyCorePointer.VerifyCore.CurrentRegion Is Nothing Then
                        CurRegName = (CVerifyCorePointer.VerifyCore.CurrentRegion.ToField.Value.Text)
                    End If
                End If
                IsCurrentRegionInZombiState = False
            Catch ex1 As Exception
                IsCurrentRegionInZombiState = True
            End Try

        End Function


        Public Shared Function IsCurrentUserSubMenuOverrider() As Boolean
            Dim MenuUserArray() As String
            Dim i As Integer
            If Globals.SPAP.Config.gl_OverrideMenuUserAccounts = "" Then Return False

            ' The list is pipe-separated and empty entries are skipped. Each entry is trimmed and
            ' upper-cased, but the user name is only upper-cased. For example, " USER1 |user2"
            ' matches a current user named "user2".
            MenuUserArray = Split(Globals.SPAP.Config.gl_OverrideMenuUserAccounts, "|")

            For i = 0 To UBound(MenuUserArray)
                If MenuUserArray(i) = "" Then Continue For
                If Trim(UCase(MenuUserArray(i))) = UCase(gBooster.CurrentUserName) Then Return True
            Next

            Return False
        End Function

        ' get current region name in Verify
        Public Shared Function GetCurrentRegionName(Optional ByVal InExVerifyScript As Boolean = False) As String
            Dim CurRegName As String = ""
            Try
                'only available by AP client role (means X3D)
                If InStr(UCase(CoreApplication.ComponentRole), "VERIFY") > 0 Or InStr(UCase(CoreApplication.ComponentRole), "SUPERVISOR") > 0 Then
                    'VERIFY
                    If Not IsCurrentRegionInZombiState(InExVerifyScript) Then
                        CVerifyCorePointer.GetComponent()
                        If Not IsNothing(CVerifyCorePointer.VerifyCore.CurrentRegion) Then
                            CurRegName = CVerifyCorePointer.VerifyCore.CurrentRegion.Name
                        End If
                    Else
                        ' A region in zombie state leaves the name empty.
                        Exit Try
                    End If
                End If

            Catch ex As Exception

            End Try
            Return CurRegName
        End Function

    End Class

End Namespace
