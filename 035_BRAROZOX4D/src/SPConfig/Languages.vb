' Keyed list of Language objects looked up by CountryCode, with in-place sorting and swapping. The
' position of each language matters because LanguageConfig maps L columns and integer AddString
' indexes to languages by index.
Imports System.Collections.Generic

Namespace SPConfig
''' <summary>
''' Collection of Language's
''' </summary>
Public Class Languages
    Inherits SPCore.KeyedCollectionEx(Of String, Language)
    Public Sub New()
        'Nothing to do
    End Sub

    Protected Overrides Function GetKeyForItem(ByVal value As Language) As String
        Return (value.CountryCode)
    End Function

    ''' <summary>
    ''' Call after changing a Language's CountryCode so that key lookups find it under the new code.
    ''' </summary>
    Public Sub UpdateItemKey(ByVal value As Language, ByVal key As String)
        ChangeItemKey(value, key)
    End Sub

    ''' <summary>
    ''' Sort the elements by 'order'.
    ''' </summary>
    ''' <param name="order">Default is OrderBy.CountryCode</param>
    ''' <remarks></remarks>
    Public Sub Sort(Optional ByVal order As OrderBy = OrderBy.CountryCode)
        ' Reorders the underlying list in place using culture-sensitive CountryCode comparison,
        ' which changes language indexes.
        CType(Me.Items, List(Of Language)).Sort(New LanguageComparer(order))
    End Sub

    ''' <summary>
    ''' Swap 2 elements
    ''' </summary>
    ''' <param name="xIndex"></param>
    ''' <param name="yIndex"></param>
    ''' <remarks></remarks>
    Public Sub Swap(ByVal xIndex As Integer, ByVal yIndex As Integer)
        Dim x As Language = Me(xIndex)
        Dim y As Language = Me(yIndex)

        ' A placeholder is stored first so x never occupies two slots: putting x at yIndex while
        ' it still sits at xIndex would give the same key two entries.
        Me.SetItem(xIndex, New Language("TMP_LANG_X"))
        Me.SetItem(yIndex, x)
        Me.SetItem(xIndex, y)
    End Sub

    Public Enum OrderBy
        CountryCode
    End Enum

    Public Class LanguageComparer
        Inherits Comparer(Of Language)

        Private _order As OrderBy

        Public Sub New(Optional ByVal order As OrderBy = OrderBy.CountryCode)
            _order = order
        End Sub

        Public Overrides Function Compare(x As Language, y As Language) As Integer
            If (_order = OrderBy.CountryCode) Then
                Return (x.CountryCode.CompareTo(y.CountryCode))
            Else
                Return (0)
            End If
        End Function
    End Class

End Class
End Namespace
