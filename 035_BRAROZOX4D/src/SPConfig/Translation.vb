' Pairs a country code with a translated text; Translations keys it by CountryCode.
Namespace SPConfig
''' <summary>
''' Simple translation class
''' </summary>
''' <remarks>
''' </remarks>
Public Class Translation
    Public CountryCode As String
    Public Value As String

    ''' <summary>
    ''' Copy constructor used when elements and sections copy translations, so the copy shares no
    ''' Translation object with its source.
    ''' </summary>
    Public Sub New(ByVal newTranslation As Translation)
        CountryCode = newTranslation.CountryCode
        Value = newTranslation.Value
    End Sub

    Public Sub New(ByVal CountryCode As String, ByVal Value As String)
        Me.CountryCode = CountryCode
        Me.Value = Value
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Me.Equals(TryCast(obj, Translation))
    End Function

    ''' <summary>
    ''' Returns True only for the same runtime type with ordinally equal CountryCode and Value.
    ''' </summary>
    Public Overloads Function Equals(obj As Translation) As Boolean
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If

        If Not Me.CountryCode.Equals(obj.CountryCode) Then
            Return False
        End If

        If Not Me.Value.Equals(obj.Value) Then
            Return False
        End If

        Return True
    End Function

End Class
End Namespace
