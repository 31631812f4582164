' Export filter for one country code; the list holds the section types whose values SaveToGraph
' writes into that language's column.
Namespace SPConfig
Public Class LoadSaveParameter
    Inherits List(Of TranslationSection.ESectionType)

    'Define which country codes and sections shall be loaded/saved.
    Public CountryCode As String

    Public Sub New(CountryCode As String)
        Me.CountryCode = CountryCode

    End Sub
    ''' <summary>
    ''' Ignores duplicates, so calling AddAllSections twice adds nothing.
    ''' </summary>
    Public Overloads Sub Add(ByVal section As TranslationSection.ESectionType)
        If Not Me.Contains(section) Then
            MyBase.Add(section)
        End If
    End Sub

    Public Sub AddAllSections()
        Me.Add(TranslationSection.ESectionType.stRegionHeaders)
        Me.Add(TranslationSection.ESectionType.stErrorPatterns)
        Me.Add(TranslationSection.ESectionType.stCustomPatterns)
        Me.Add(TranslationSection.ESectionType.stParameterNames)
        Me.Add(TranslationSection.ESectionType.stHelpTexts)
    End Sub
End Class
End Namespace
