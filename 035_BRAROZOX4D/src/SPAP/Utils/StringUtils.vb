' String helpers: stripping leading zeros, and a string-keyed dictionary whose Add and setter
' silently skip empty keys.
Imports System.Runtime.CompilerServices

Namespace SPAP.Utils
    Friend Class StringUtils

        Public Shared Function RemoveLeadingZeros(ByVal value As String) As String
            ' Example: "000120" becomes "120", and an all-zero string becomes empty.
            Return value.TrimStart(CChar("0"))
        End Function
    End Class

    Friend Class StringDictionaryNoEmptyKeys(Of TValue)
        Inherits System.Collections.Generic.Dictionary(Of String, TValue)

        Public Overloads Sub Add(ByVal key As String, ByVal value As TValue)
            ' A Nothing key throws here when Length is read, rather than being skipped.
            If key.Length > 0 Then
                MyBase.Add(key, value)
            End If
        End Sub
        Public Overloads Property Item(ByVal Key As String) As TValue
            Get
                Return MyBase.Item(Key)
            End Get
            Set(ByVal value As TValue)
                If Key.Length > 0 Then
                    MyBase.Item(Key) = value
                End If
            End Set
        End Property


    End Class

End Namespace
