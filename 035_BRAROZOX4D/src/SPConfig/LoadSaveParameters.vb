' Set of per-language export filters keyed by country code; its order defines the L1..Ln column
' order that LanguageConfig.SaveToGraph writes.
Imports System.Collections.ObjectModel

Namespace SPConfig
''' <summary>
''' Define which country codes and sections shall be loaded/saved.
''' </summary>
''' <remarks></remarks>
Public Class LoadSaveParameters
    Inherits KeyedCollection(Of String, LoadSaveParameter)

    Public Sub New()
    End Sub

    Protected Overrides Function GetKeyForItem(ByVal value As LoadSaveParameter) As String
        Return (value.CountryCode)
    End Function

    Public Sub UpdateItemKey(ByVal value As LoadSaveParameter, ByVal key As String)
        ChangeItemKey(value, key)
    End Sub

    ''' <summary>
    ''' Returns the existing filter when the code is already present, so the caller always gets the
    ''' entry stored in the collection and the freshly built one is discarded.
    ''' </summary>
    Public Function AddLanguage(ByVal CountryCode As String) As LoadSaveParameter
        Dim x As New LoadSaveParameter(CountryCode)

        If Not Me.Contains(CountryCode) Then
            Add(x)
        Else
            x = Me(CountryCode)
        End If

        Return x
    End Function

    Public Sub AddAllLanguageSections(cfgLanguage As LanguageConfig)
        For Each lang As Language In cfgLanguage.Languages
            Dim x As New LoadSaveParameter(lang.CountryCode)
            x.AddAllSections()
            ' Existing entries are kept unchanged, so a filter limited to some sections is not
            ' widened.
            If Not Me.Contains(lang.CountryCode) Then
                Add(x)
            End If
        Next
    End Sub
End Class
End Namespace
