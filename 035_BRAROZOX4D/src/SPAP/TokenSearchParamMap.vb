' Defines a token-search setting record, a collection indexing those records by SearchMode, and a
' string list that rejects empty and repeated entries. The keyed collection derives each key from
' the item, so changing an item's mode must go through UpdateItemKey to keep the index consistent.
Imports System.Collections.ObjectModel

Namespace SPAP
Friend Class TokenSearchParam
    Public SearchMode As String
    Public ColumnName As String
    Public RemoveChars As String

    Public Sub New(ByVal SearchMode As String, ByVal ColumnName As String, ByVal RemoveChars As String)
        Me.SearchMode = SearchMode
        Me.ColumnName = ColumnName
        Me.RemoveChars = RemoveChars
    End Sub

End Class


Friend Class TokenSearchParamMap
    Inherits KeyedCollection(Of String, TokenSearchParam)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The key is the item's SearchMode, so adding two parameters with the same mode raises an
    ''' ArgumentException.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal value As TokenSearchParam) As String
        Return value.SearchMode
    End Function

    Public Sub UpdateItemKey(ByVal value As TokenSearchParam, ByVal key As String)
        ChangeItemKey(value, key)
    End Sub

End Class


Friend Class UniqueList
    Inherits List(Of String)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns True only when the string was added; empty strings and exact case-sensitive
    ''' duplicates return False and leave the list unchanged, and Nothing is rejected too because VB
    ''' compares it equal to "".
    ''' </summary>
    Public Overloads Function Add(ByVal item As String) As Boolean
        If item <> "" AndAlso Not _
          MyBase.Contains(item) Then
            MyBase.Add(item)
            Return True
        End If
        Return False
    End Function
End Class
End Namespace
