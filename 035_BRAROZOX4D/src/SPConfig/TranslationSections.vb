' Holds the TranslationSection objects of a LanguageConfig, keyed by ESectionType so each type
' appears at most once.
Imports System.Collections.ObjectModel

Namespace SPConfig
Public Class TranslationSections
    Inherits KeyedCollection(Of TranslationSection.ESectionType, TranslationSection)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The key comes from SectionType, which is fixed when the section is constructed.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal value As TranslationSection) As TranslationSection.ESectionType
        Return value.SectionType
    End Function

    Public Sub UpdateItemKey(ByVal value As TranslationSection, ByVal key As TranslationSection.ESectionType)
        ChangeItemKey(value, key)
    End Sub
End Class
End Namespace
