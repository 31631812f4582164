' Pairs a Name with a DSValue; Assign and CopyTo move only the value to or from a Field, so Name
' is never filled from a Field.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore

Namespace SPCore

Friend Class DSField
  Public Value As New DSValue
  Public Name As String

  Public Sub New()
    ' nix zu tun
  End Sub

  Public Sub New(ByVal [field] As Field)
    Me.New()
    Assign([field])
  End Sub

  Public Sub Assign(ByVal [field] As Field)
    value.Assign([field].value)
  End Sub

  Public Sub CopyTo(ByVal [field] As Field)
    value.CopyTo([field].value)
  End Sub

  Public Sub Clear()
    Value.Clear()
  End Sub
End Class

End Namespace
