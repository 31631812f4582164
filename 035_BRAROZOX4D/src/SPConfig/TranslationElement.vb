' Stores one text key with its translations per country code, and supports a deep copy and a value
' comparison.
Namespace SPConfig
Public Class TranslationElement
    Private _key As String
    ''' <summary>
    ''' Assign replaces this initial collection.
    ''' </summary>
    Private _translations As New Translations

    Public Sub New(ByVal key As String)
        _key = key
    End Sub

    Public Sub New(ByVal copyFromElem As TranslationElement)
        Me.Assign(copyFromElem)
    End Sub

    ''' <summary>
    ''' Fills a new collection with new Translation copies, so later edits on either element do not
    ''' reach the other.
    ''' </summary>
    Public Sub Assign(ByVal copyFromElem As TranslationElement)
        Me.Key = copyFromElem.Key
        _translations = New Translations()
        For Each trans In copyFromElem.Translations
            _translations.Add(New Translation(trans))
        Next
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Return Me.Equals(TryCast(obj, TranslationElement))
    End Function

    ''' <summary>
    ''' Returns True when the keys match and both Translations hold equal entries in the same order;
    ''' the same translations added in a different order compare unequal.
    ''' </summary>
    Public Overloads Function Equals(obj As TranslationElement) As Boolean
        If obj Is Nothing OrElse Not Me.GetType().Equals(obj.GetType()) Then
            Return False
        End If

        If Not Me._key.Equals(obj._key) Then
            Return False
        End If

        If Not System.Linq.Enumerable.SequenceEqual(Me._translations, obj._translations) Then
            Return False
        End If

        Return True
    End Function

    Public Property Key() As String
        Get
            Return _key
        End Get
        Set(value As String)
            _key = value
        End Set
    End Property

    Public ReadOnly Property Translations() As Translations
        Get
            Return _translations
        End Get
    End Property
End Class
End Namespace
