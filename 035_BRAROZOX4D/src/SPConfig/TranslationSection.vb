Imports System.Collections.Generic

Namespace SPConfig
''' <summary>
''' This class is used for a specific area in the text of the language file e.g. heading
''' </summary>
''' <remarks></remarks>
Public Class TranslationSection
    Inherits SPCore.KeyedCollectionEx(Of String, TranslationElement)

    ''' <summary>
    ''' Values start at 1 and are the keys in TranslationSections; 0 is no section.
    ''' </summary>
    Public Enum ESectionType
        stRegionHeaders = 1
        stErrorPatterns = 2
        stCustomPatterns = 3
        stParameterNames = 4
        stHelpTexts = 5
    End Enum

    ''' <summary>
    ''' These are the CLIENT values of the rows in the file; changing one stops existing files from
    ''' loading into that section.
    ''' </summary>
    Public Const csRegionHeaders As String = "HEADING"
    Public Const csErrorPatterns As String = "ERRORPATTERN"
    Public Const csCustomPatterns As String = "CUSTOMPATTERN"
    Public Const csParameterNames As String = "PARAMETERNAME"
    Public Const csHelpTexts As String = "HELPTEXT"

    ''' <summary>
    ''' Supplies the language list for index-based AddString and the active language for GetString.
    ''' </summary>
    Private _parent As LanguageConfig


    Private _sectionName As String
    Private _sectionType As ESectionType

    Public Sub New(ByVal parent As LanguageConfig, ByVal sectionType As ESectionType)
        _parent = parent
        _sectionType = sectionType
        ' An undefined type leaves the name Nothing, so such a section matches no row on load.
        Select Case sectionType
            Case ESectionType.stRegionHeaders
                _sectionName = csRegionHeaders
            Case ESectionType.stErrorPatterns
                _sectionName = csErrorPatterns
            Case ESectionType.stCustomPatterns
                _sectionName = csCustomPatterns
            Case ESectionType.stParameterNames
                _sectionName = csParameterNames
            Case ESectionType.stHelpTexts
                _sectionName = csHelpTexts
        End Select
    End Sub

    Shared Function GetSectionType(ByVal sectionName As String) As TranslationSection.ESectionType
        ' An unknown name returns 0, which is not a section type.
        Dim result As TranslationSection.ESectionType = Nothing

        Select Case sectionName
            Case csRegionHeaders
                result = ESectionType.stRegionHeaders
            Case csErrorPatterns
                result = ESectionType.stErrorPatterns
            Case csCustomPatterns
                result = ESectionType.stCustomPatterns
            Case csParameterNames
                result = ESectionType.stParameterNames
            Case csHelpTexts
                result = ESectionType.stHelpTexts
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Adds a translation element to the section element container
    ''' </summary>
    ''' <param name="elemToAdd"></param>
    ''' <param name="CopyTranslations">Copies the child elements (the translation items) to the list, the overwriteExistingTranslations parameter leads what to do if the element already exists</param>
    ''' <param name="overwriteExistingTranslations">If the element already exists and the CopyTranslations parameter is set the translations will be override, default is true</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function AddElement(ByVal elemToAdd As TranslationElement, Optional ByVal CopyTranslations As Boolean = True, Optional ByVal overwriteExistingTranslations As Boolean = True) As TranslationElement
        ' An existing key keeps its element object: translations are merged into it and the stored
        ' element is returned, not elemToAdd. With CopyTranslations False it is returned
        ' unchanged.
        If Me.Contains(elemToAdd.Key) Then
            Dim elem As TranslationElement = Me(elemToAdd.Key)

            If CopyTranslations Then
                For Each translation As Translation In elemToAdd.Translations
                    If (elem.Translations.Contains(translation.CountryCode)) Then
                        If overwriteExistingTranslations Then
                            elem.Translations(translation.CountryCode).Value = translation.Value
                        End If
                    Else
                        elem.Translations.Add(New Translation(translation))
                    End If
                Next
            End If
            Return (elem)
        Else
            ' A new key stores a deep copy; later edits must go to the returned element, not to
            ' elemToAdd.
            Dim elem As New TranslationElement(elemToAdd)
            Me.Add(elem)
            Return elem
        End If
    End Function

    ''' <summary>
    ''' Adds a new or updated the existing translation where the key gives which text and language the translation belongs to
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <param name="language"></param>
    ''' <param name="translationForKey"></param>
    ''' <param name="overwriteExisting"></param>
    ''' <remarks></remarks>
    Public Sub AddString(ByVal Key As String, ByVal language As String, ByVal translationForKey As String, Optional ByVal overwriteExisting As Boolean = True)
        'add the new key
        Dim x As TranslationElement
        ' The element is created on demand; with overwriteExisting False the first text for a
        ' language is kept.
        If (Me.Contains(Key)) Then
            x = Me(Key)
        Else
            x = New TranslationElement(Key)
            Me.Add(x)
        End If

        'add language translation
        If (x.Translations.Contains(language)) Then
            If (overwriteExisting) Then
                x.Translations(language).Value = translationForKey
            End If
        Else
            x.Translations.Add(New Translation(language, translationForKey))
        End If
    End Sub

    ''' <summary>
    ''' The index refers to the current order of the parent's Languages, so Sort or Swap changes
    ''' which code an index means.
    ''' </summary>
    Public Sub AddString(ByVal Key As String, ByVal language As Integer, ByVal translation As String, Optional ByVal overwriteExisting As Boolean = True)
        '!!! "language" is the zero-based language index.
        '!!! We need to get the language code from the language index.
        AddString(Key, _parent.Languages(language).CountryCode, translation, overwriteExisting)
    End Sub

    ''' <summary>
    ''' Gets a specific translation for the current language
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <param name="parameters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetString(ByVal Key As String, ParamArray parameters() As Object) As String
        Return GetString(Key, "", parameters)
    End Function

    ''' <summary>
    ''' Gets a specific translation for the current language or use the default value
    ''' </summary>
    ''' <param name="Key"></param>
    ''' <param name="defaultValue"></param>
    ''' <param name="parameters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetString(ByVal Key As String, ByVal defaultValue As String, ParamArray parameters() As Object) As String
        If (Me.Contains(Key)) Then
            Dim elem As TranslationElement = Me(Key)

            ' Uses the parent's active language; a key without text in that language gives
            ' defaultValue, formatted with the parameters.
            Return elem.Translations.GetString(_parent.activeLanguage, defaultValue, parameters)
        Else
            ' A missing key returns defaultValue as is, without formatting or unescaping.
            Return defaultValue
        End If
    End Function

    Public ReadOnly Property SectionName() As String
        Get
            Return _sectionName
        End Get
    End Property

    Public ReadOnly Property SectionType() As ESectionType
        Get
            Return _sectionType
        End Get
    End Property

    ''' <summary>
    ''' A key change must go through UpdateItemKey so lookup by key keeps working.
    ''' </summary>
    Protected Overrides Function GetKeyForItem(ByVal value As TranslationElement) As String
        Return value.Key
    End Function

    Public Sub UpdateItemKey(ByVal value As TranslationElement, ByVal key As String)
        ChangeItemKey(value, key)
    End Sub
End Class
End Namespace
