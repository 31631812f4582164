' Boxes one mutable value of type T inside a reference-type object.
Namespace SPAP.Utils
Friend Class DataWrapper(Of T)
    Public Value As T

    Public Sub New()
    End Sub

    Public Sub New(ByVal initialValue As T)
        Value = initialValue
    End Sub
End Class

End Namespace
