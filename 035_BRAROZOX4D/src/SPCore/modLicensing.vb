Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DEngine
Imports BRAROZO.X4D.CAT
Imports System.Text

Namespace SPCore
''' <summary>
''' Reads license parameters from the controller and decrypts them with a key built from the
''' configuration's connection handle and the lowercase machine name, then reversed. One function
''' checks a name against the decrypted comma-separated list of all parameters. The other decrypts a
''' single value and cuts text off both ends, with lengths derived from the same handle.
''' </summary>
Public Module modLicensing

#Region "constants and variables"
  Public Const csSetLcValueName As String = "SetLcValueName"
  Public Const csGetLcValue As String = "GetLcValue"

  Public Const csPackageName As String = "modLicensing"
#End Region

  Public Function LicenseParameterExists(ByVal ParamName As String, ByVal DController As DCore.Controller) As Boolean
    Try

      Dim conhandle As Integer = DController.Config.ConnectionHandle
      ' For example, handle 12 on machine PC1 gives "12pc1", which is reversed to "1cp21" for the
      ' key.
      Dim skey As String = conhandle.ToString & GetComputerNameEx.ToLower
      Dim skeyrev As String = StrReverse(skey)
      Dim bLicenseParameterList() As Byte = DController.GetLicenseParameterList
      Dim s As String = System.Text.Encoding.Unicode.GetString(bLicenseParameterList)
      Dim Decrypted As String = modRC4.Decrypt(skeyrev, bLicenseParameterList)

      ' Names must match exactly, and empty entries between commas are dropped.
      For Each elem As String In Decrypted.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        If elem = ParamName Then Return True
      Next

      Return False
    Catch
      Throw
    End Try
  End Function

#Region "Functions"


  ''' <summary>
  ''' returns the content of a licence parameter
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetLicenseParameterValue(ByVal ParamName As String, ByVal DController As DCore.Controller) As String
    Try
      Dim zcValue() As Byte = DController.GetLicenseParameterValue(ParamName)
      If Not zcValue Is Nothing Then
        If VarType(zcValue) = (vbArray + vbByte) Then
          Dim conhandle As Integer = DController.Config.ConnectionHandle
          Dim skey As String = conhandle & LCase(GetComputerNameEx)
          Dim skeyrev As String = StrReverse(skey)
          Dim Decrypted As String = modRC4.Decrypt(skeyrev, zcValue)
          ' Both cut lengths are between 7 and 13 for a non-negative handle. Handle 3 gives start
          ' 10 and lenEnd 7, so a 30-character plaintext yields characters 11 to 23.
          Dim start As Integer = conhandle Mod 7 + 7
          Dim lenEnd As Integer = (conhandle + 4) Mod 7 + 7

          ' Text shorter than start plus lenEnd gives Mid a negative length, which throws; the
          ' Catch turns that into empty text.
          Return Mid(Decrypted, start + 1, Len(Decrypted) - lenEnd - start)
        End If
      End If
      Return ""
    Catch ex As Exception
      ' Any failure returns empty text, the same result as an absent parameter.
      Return ""
    End Try
  End Function

  Public Function GetComputerNameEx() As String
    Try
      Return System.Environment.MachineName
    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
      End If
    End Try
  End Function

#End Region

End Module
End Namespace
