' Holds the whole language table, which is a list of languages plus five translation sections, and
' converts it to and from a DGraph made of a VERSION node and a ROWS node whose ROW children carry
' CLIENT, KEY and L1..Ln value columns. LoadFromFile and LoadFromCID obtain a graph and hand it to
' LoadFromGraph, which clears the object, reads the language codes from the LANGUAGES row, then
' fills the sections by column position. SaveToGraph writes columns in LoadSaveParam order, and
' SaveToFile and SaveToCID wrap it. The active language field is read directly by
' TranslationSection when it looks up strings.
Imports Zendelor.LibDGraph2.Interop
Imports Zendelor.DCID.Interop
Imports System.IO
Imports System.Xml

Namespace SPConfig

''' <summary>
''' This class is the root class that contains all data of the language.xml
''' </summary>
''' <remarks></remarks>
Public Class LanguageConfig
    Implements IConfig
    ''' <summary>
    ''' Upper bound on the L1..Ln columns scanned in both passes of LoadFromGraph, so columns past
    ''' L128 are never read.
    ''' </summary>
    Public Const MaxLanguages As Integer = 128
    Friend Const VersionString = "XLanguage V1"

    ''' <summary>
    ''' Country code used by TranslationSection.GetString for lookups; it is Friend so sections read
    ''' it without going through GetActiveLanguage. SetActiveLanguage sets it and Clear resets it to
    ''' empty, so loading a file also clears the selection.
    ''' </summary>
    Friend activeLanguage As String = ""
    ''' <summary>
    ''' Backing field of Version, filled from the VERSION node on load and written back to it on
    ''' save.
    ''' </summary>
    Friend configVersion As String = ""

    Private _languages As Languages
    Private _sections As TranslationSections
    ''' <summary>
    ''' Column filter for SaveToGraph, with one entry per exported country code, each listing which
    ''' sections get values; when it is empty, SaveToGraph exports everything.
    ''' </summary>
    Private _loadSaveParam As LoadSaveParameters
    Private _writeFormattedXML As Boolean
    Private _tag As Object

    Public Sub New()
        Clear()
    End Sub

    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(value As Object)
            _tag = value
        End Set
    End Property

    ''' <summary>
    ''' Resets to an empty table but always recreates the five sections, so the section properties
    ''' below always find their key. It also resets WriteFormattedXML and LoadSaveParam, and because
    ''' LoadFromGraph calls it, loading discards any formatting flag or column filter set before.
    ''' </summary>
    Public Sub Clear() Implements IConfig.Clear
        activeLanguage = ""
        configVersion = ""

        _languages = New Languages()

        _sections = New TranslationSections()
        ' The adding order fixes the iteration order of _sections, which is the order SaveToGraph
        ' writes section rows in and the order LoadFromGraph searches CLIENT names in.
        _sections.Add(New TranslationSection(Me, TranslationSection.ESectionType.stRegionHeaders))
        _sections.Add(New TranslationSection(Me, TranslationSection.ESectionType.stErrorPatterns))
        _sections.Add(New TranslationSection(Me, TranslationSection.ESectionType.stCustomPatterns))
        _sections.Add(New TranslationSection(Me, TranslationSection.ESectionType.stParameterNames))
        _sections.Add(New TranslationSection(Me, TranslationSection.ESectionType.stHelpTexts))

        _writeFormattedXML = False
        _loadSaveParam = New LoadSaveParameters()
    End Sub

    Public ReadOnly Property Languages() As Languages
        Get
            Return _languages
        End Get
    End Property

    Public ReadOnly Property Sections() As TranslationSections
        Get
            Return _sections
        End Get
    End Property

    ''' <summary>
    ''' The argument is an ESectionType, so this indexes TranslationSections by key rather than by
    ''' position; the same holds for the four properties below.
    ''' </summary>
    Public ReadOnly Property RegionHeaders() As TranslationSection
        Get
            Return _sections(TranslationSection.ESectionType.stRegionHeaders)
        End Get
    End Property

    Public ReadOnly Property ErrorPatterns() As TranslationSection
        Get
            Return _sections(TranslationSection.ESectionType.stErrorPatterns)
        End Get
    End Property

    Public ReadOnly Property CustomPatterns() As TranslationSection
        Get
            Return _sections(TranslationSection.ESectionType.stCustomPatterns)
        End Get
    End Property

    Public ReadOnly Property ParameterNames() As TranslationSection
        Get
            Return _sections(TranslationSection.ESectionType.stParameterNames)
        End Get
    End Property

    Public ReadOnly Property HelpTexts() As TranslationSection
        Get
            Return _sections(TranslationSection.ESectionType.stHelpTexts)
        End Get
    End Property

    ''' <summary>
    ''' Normally each xpert config file starts with an xml header, that contains the version and encoding.
    ''' The encoding should be 'UTF-8' to prevent any encoding problems for the special symbols in the translations.
    ''' As the xml files are also used for diffing (with external toolkit) it is important that the xml files are formatted.
    ''' Format the xml file with new lines and tabulators
    ''' </summary>
    Public Property WriteFormattedXML() As Boolean Implements IConfig.WriteFormattedXML
        Get
            Return _writeFormattedXML
        End Get
        Set(Value As Boolean)
            _writeFormattedXML = Value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return configVersion
        End Get
        Set(Value As String)
            configVersion = Value
        End Set
    End Property

    Public ReadOnly Property ConfigType() As ConfigTypes Implements IConfig.ConfigType
        Get
            Return ConfigTypes.LanguageConfig
        End Get
    End Property

    Public ReadOnly Property LoadSaveParam() As LoadSaveParameters
        Get
            Return _loadSaveParam
        End Get
    End Property

#Region "Active Language"
    ''' <summary>
    ''' The parameter shadows the field, hence Me; no check is made that the code exists in
    ''' Languages.
    ''' </summary>
    Public Sub SetActiveLanguage(ByVal activeLanguage As String)
        Me.activeLanguage = activeLanguage
    End Sub

    Public Function GetActiveLanguage() As String
        Return activeLanguage
    End Function
#End Region

    ''' <summary>
    ''' Adds a language tothe list of languages.
    ''' </summary>
    ''' <param name="countryCode"></param>
    ''' <returns>Returns an object of type Language</returns>
    ''' <remarks></remarks>
    Public Function AddLanguage(ByVal countryCode As String) As Language
        ' The code is stored as given, because only LoadFromGraph upper-cases codes. Sections are
        ' not touched, so the new language has no translations until strings are added.
        Dim language As New Language(countryCode)

        _languages.Add(language)

        Return language
    End Function

    ''' <summary>
    ''' Deletes a language, means I remove the country from the list _languages and also delete all translations
    ''' that match the given country code.
    ''' </summary>
    ''' <param name="countryCode"></param>
    ''' <remarks></remarks>
    Public Sub DeleteLanguage(ByVal countryCode As String)
        ' Removes the language by country code, then strips its translations from every element in
        ' every section.
        _languages.Remove(countryCode)

        For Each section As TranslationSection In _sections
            ' Walks backwards so RemoveAt does not shift elements still to be visited. An element
            ' left without translations is dropped: if key X had only a DE translation, deleting
            ' DE removes X entirely, while a key with DE and EN keeps its EN entry.
            For i As Integer = section.Count - 1 To 0 Step -1
                section(i).Translations.Remove(countryCode)

                If (section(i).Translations.Count = 0) Then
                    section.RemoveAt(i)
                End If
            Next
        Next
    End Sub

    Public Function LoadFromFile(ByVal filePath As String) As EPersistFormat Implements IConfig.LoadFromFile
        Try
            ' The graph reports the format it detected, and that value is passed back so a caller
            ' can save in the same format. Any failure, including one inside LoadFromGraph, is
            ' rethrown with the file path attached.
            Dim _dgraph As DGraph = New DGraph
            Dim format As EPersistFormat = _dgraph.LoadFromFile(filePath)
            Me.LoadFromGraph(_dgraph)
            Return format
        Catch ex As Exception
            Throw New Exception("Error loading language config file '" & filePath & "'.", ex)
        End Try
    End Function

    Public Sub LoadFromCID(ByVal cid As CID, ByVal itemName As String) Implements IConfig.LoadFromCID
        If (cid Is Nothing) Then
            Throw New Exception("Invalid cid object")
        End If

        ' If the CID yields Nothing for itemName, LoadFromGraph returns before Clear, so the
        ' current content is kept.
        Dim _dgraph As DGraph = cid.BaseConfiguration.CustomNode(itemName)
        LoadFromGraph(_dgraph)
    End Sub

    Public Sub LoadFromGraph(ByVal graph As DGraph) Implements IConfig.LoadFromGraph
        If (graph Is Nothing) Then Exit Sub

        Clear()

        ' VERSION is read from the root before the children check, so a graph holding only a
        ' version still sets it.
        DGraphUtils.GetSingleStringValue(graph.Root, "VERSION", Me.configVersion, True, "")
        If (Not graph.HasChildren) Then Exit Sub

        ' Only the first ROWS node is used; further ROWS nodes are ignored.
        Dim _nodes As DNodeCollection = graph.GetChildrenOfType("ROWS")
        If (_nodes.Count < 1) Then Exit Sub

        Dim _rowsNode As DNode = _nodes(0)
        Dim _shortClientVal As String = ""
        Dim _shortKeyVal As String = ""
        Dim _shortValue As String = ""
        Dim _shortLValueColl1 As String = ""
        Dim _shortLValueColl2 As String = ""

        ' First pass: only a row whose CLIENT and KEY are both LANGUAGES lists languages. Its L1,
        ' L2, ... values are upper-cased, and blank or already present codes are skipped.
        ' Languages must exist before the second pass because translations are stored by language
        ' index.
        For Each _rowNode As DNode In _rowsNode.GetChildrenOfType("ROW")
            'Get Client value
            DGraphUtils.GetSingleStringValue(_rowNode, "CLIENT", _shortClientVal, True, "")

            If _shortClientVal = "LANGUAGES" Then
                'Get Key value
                DGraphUtils.GetSingleStringValue(_rowNode, "KEY", _shortKeyVal, True, "")
                If _shortKeyVal = "LANGUAGES" Then
                    For i As Integer = 1 To MaxLanguages
                        _shortLValueColl2 = "L" & i
                        ' Stops at the first column the helper reports as unreadable, so the
                        ' language list ends at the first gap.
                        If Not DGraphUtils.GetSingleStringValue(_rowNode, _shortLValueColl2, _shortValue, False, "") Then Exit For

                        'Add language
                        If _shortValue <> "" Then
                            _shortValue = _shortValue.ToUpper
                            If Not _languages.Contains(_shortValue) Then
                                _languages.Add(New Language(_shortValue))
                            End If
                        End If

                    Next
                End If
            End If
        Next

        'Return if no languages were found
        If _languages.Count < 1 Then Exit Sub

        ' Second pass: every row, including the LANGUAGES row, is matched against the section
        ' names. The LANGUAGES row and any row with an unknown CLIENT find no section and are
        ' skipped by the Continue below.
        For Each _rowNode As DNode In _rowsNode.GetChildrenOfType("ROW")
            'Get Client value
            DGraphUtils.GetSingleStringValue(_rowNode, "CLIENT", _shortClientVal, True, "")

            'Get Key value
            DGraphUtils.GetSingleStringValue(_rowNode, "KEY", _shortKeyVal, True, "")

            'Search section
            Dim _section As TranslationSection = Nothing
            ' CLIENT must equal a section name exactly, such as HEADING or HELPTEXT.
            For Each translationSection As TranslationSection In _sections
                If (_shortClientVal = translationSection.SectionName) Then
                    _section = translationSection
                    Exit For
                End If
            Next

            If (_section Is Nothing) Then Continue For

            'Get Translations
            For i As Integer = 1 To MaxLanguages
                _shortLValueColl2 = "L" & i
                If Not DGraphUtils.GetSingleStringValue(_rowNode, _shortLValueColl2, _shortLValueColl1, False, "") Then Exit For

                ' Column L{i} belongs to the language at index i-1, which the integer AddString
                ' overload resolves to its code. With languages DE and EN, L1='Hallo' goes to DE
                ' and L2='Hello' goes to EN, while an L3 value is dropped because index 2 is not
                ' below Count 2. Empty cells are stored as empty translations.
                If ((i - 1) < _languages.Count) Then
                    _section.AddString(_shortKeyVal, i - 1, _shortLValueColl1)
                End If
            Next
        Next
    End Sub

    Public Sub SaveToCID(ByVal cid As CID, ByVal itemName As String) Implements IConfig.SaveToCID
        If cid Is Nothing Then
            Throw New Exception("Invalid cid object")
        End If
        ' Replaces whatever graph the CID held under itemName with a freshly built one.
        cid.BaseConfiguration.CustomNode(itemName) = SaveToGraph()
    End Sub

    Public Function SaveToGraph() As DGraph Implements IConfig.SaveToGraph
        'Add all sections from language file
        Dim temporaryLoadSaveParam As Boolean = False
        ' With no filter configured, every language gets all five sections for this call only. The
        ' flag lets the end of the method undo this so later saves pick up languages added in the
        ' meantime, while a filter set by a caller is left intact.
        If (LoadSaveParam.Count = 0) Then
            LoadSaveParam.AddAllLanguageSections(Me)
            temporaryLoadSaveParam = True
        End If

        Dim g As DGraph = New DGraph
        Dim n As DNode = g.CreateChild("VERSION")
        n.SetValueString(Me.configVersion)

        'Add languages to node (array, string)
        Dim _nodeRows As DNode = g.CreateChild("ROWS")


        ' Without languages the graph holds only VERSION and an empty ROWS node, which
        ' LoadFromGraph reads back as an empty table.
        If (_languages.Count = 0) Then
            Return g
        End If

        'First line for language (array, string)
        Dim _nodeRow As DNode
        _nodeRow = _nodeRows.CreateChild("ROW")
        n = _nodeRow.CreateChild("CLIENT")
        n.SetValueString("LANGUAGES")

        n = _nodeRow.CreateChild("KEY")
        n.SetValueString("LANGUAGES")

        ' The header row lists codes in LoadSaveParam order, not Languages order, and a reload
        ' recreates Languages in this column order. Column L{i+1} in every row below refers to the
        ' same code.
        For i As Integer = 0 To LoadSaveParam.Count - 1
            Dim _nodeValueName As String = "L" & (i + 1)
            n = _nodeRow.CreateChild(_nodeValueName)
            n.SetValueString(LoadSaveParam(i).CountryCode)
        Next


        'Add translations
        For Each _section In _sections
            For Each _element In _section
                ' Reset for each element so every element gets exactly one ROW, created when its
                ' first column is written.
                _nodeRow = Nothing

                'Add translations
                For i As Integer = 0 To LoadSaveParam.Count - 1

                    If (_nodeRow Is Nothing) Then

                        'New line
                        _nodeRow = _nodeRows.CreateChild("ROW")
                        n = _nodeRow.CreateChild("CLIENT")
                        n.SetValueString(_section.SectionName)
                        n = _nodeRow.CreateChild("KEY")
                        n.SetValueString(_element.Key)
                    End If

                    Dim _nodeValueName As String = "L" & (i + 1)
                    n = _nodeRow.CreateChild(_nodeValueName)
                    ' Every column is written even when its section is filtered out or the
                    ' translation is missing, as an empty string, so all rows have the same L
                    ' columns and stay aligned with the header.
                    Dim filter As LoadSaveParameter = LoadSaveParam.Item(i)

                    If filter.Contains(_section.SectionType) Then 'Which sections shall I export?
                        If _element.Translations.Contains(filter.CountryCode) Then 'Are there translations for the element?
                            n.SetValueString(CType(_element.Translations(filter.CountryCode), Translation).Value)
                        Else
                            n.SetValueString("")
                        End If
                    Else
                        n.SetValueString("")
                    End If

                Next
            Next
        Next

        ' Undoes the temporary filter so LoadSaveParam is empty again for the next save.
        If (temporaryLoadSaveParam) Then
            LoadSaveParam.Clear()
        End If

        Return g
    End Function

    Public Sub SaveToFile(ByVal filePath As String, ByVal fileFormat As EPersistFormat) Implements IConfig.SaveToFile
        Try
            ' The formatting flag is kept on this object and must be copied onto the graph before
            ' saving; failures are rethrown with the file path.
            Dim _dgraph As DGraph = Me.SaveToGraph
            _dgraph.WriteFormattedXML = _writeFormattedXML
            _dgraph.SaveToFile(fileFormat, filePath)
        Catch ex As Exception
            Throw New Exception("Error saving language config file '" & filePath & "'.", ex)
        End Try
    End Sub
End Class
End Namespace
