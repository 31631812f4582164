' Turns a configuration graph, read from a file or from a CID custom node, into a tree of typed
' ConfigParam objects, and writes that tree back the same way. On load, CreateSerializedParams
' reads each ROW node into a flat list of SerializedParam objects, picking the class from the TYPE
' and SUBTYPE values. CreateNodesRecursive then rebuilds the hierarchy by following each entry's
' semicolon-separated child keys. On save, SerializeNodesRecursive flattens the tree parent-first,
' and SaveToGraph writes one ROW per entry. Every collection and parameter built here receives
' m_SharedParamList, and Clear replaces both it and m_ParamTree, so any load that gets data
' discards the previous content.
Imports Zendelor.DCID.Interop
Imports Zendelor.LibDGraph2.Interop

Namespace SPConfig
Public Class ParameterConfig
    Implements IConfig
    ''' <summary>
    ''' Opaque object held for callers; nothing in this class reads it.
    ''' </summary>
    Private _tag As Object

    ''' <summary>
    ''' Legacy version node, written on every save next to CONFIGVERSION so older readers still find
    ''' it.
    ''' </summary>
    Private Const OldSPAPConfigVersionNode As String = "VERSION"
    Private Const OldSPAPConfigVersion As String = "XConfig V1"
    ''' <summary>
    ''' Node that holds m_Version; it is read on load and rewritten on save.
    ''' </summary>
    Private Const ConfigVersionNode As String = "CONFIGVERSION"
    ''' <summary>
    ''' Root-level parameters only; deeper levels hang off each parameter's Children collection.
    ''' </summary>
    Private m_ParamTree As ConfigParamCollection
    ''' <summary>
    ''' Handed to every ConfigParamCollection and ConfigParam built here; GetConfigParam looks names
    ''' up in this list, not in the tree.
    ''' </summary>
    Private m_SharedParamList As ConfigParamCollection
    Private _writeFormattedXML As Boolean
    ''' <summary>
    ''' Overwritten by CreateSerializedParams from CONFIGVERSION, which passes "1.0.0" as the last
    ''' argument; Clear never resets it, so a reload keeps the last value read.
    ''' </summary>
    Private m_Version As String = "2.1.0"

    ''' <summary>
    ''' Clear runs first so ParamTree and ParamList are never Nothing.
    ''' </summary>
    Public Sub New()
        Me.Clear()
    End Sub

    ''' <summary>
    ''' Loads immediately, so a Nothing cid or a bad node makes the constructor throw.
    ''' </summary>
    Public Sub New(ByVal cid As CID, ByVal itemName As String)
        Me.Clear()
        Me.LoadFromCID(cid, itemName)
    End Sub

    ''' <summary>
    ''' Stores an object with the configuration object
    ''' </summary>
    Public Property Tag() As Object
        Get
            Return _tag
        End Get
        Set(ByVal value As Object)
            _tag = value
        End Set
    End Property

    ''' <summary>
    ''' The shared list is created before the tree because the tree's collection is built around it;
    ''' references obtained earlier from ParamTree or ParamList stay bound to the old objects.
    ''' </summary>
    Public Sub Clear() Implements IConfig.Clear
        m_SharedParamList = ConfigParamCollection.CreateSharedParamList
        m_ParamTree = New ConfigParamCollection(m_SharedParamList)
        _writeFormattedXML = False
    End Sub

    Public Property Version() As String
        Get
            Return m_Version
        End Get
        Set(ByVal value As String)
            m_Version = value
        End Set
    End Property

    Public Property WriteFormattedXML() As Boolean Implements IConfig.WriteFormattedXML
        Get
            Return _writeFormattedXML
        End Get
        Set(ByVal value As Boolean)
            _writeFormattedXML = value
        End Set
    End Property

    Public ReadOnly Property ConfigType() As ConfigTypes Implements IConfig.ConfigType
        Get
            Return ConfigTypes.ParameterConfig
        End Get
    End Property

    Public ReadOnly Property ParamTree() As ConfigParamCollection
        Get
            Return m_ParamTree
        End Get
    End Property

    Public ReadOnly Property ParamList() As ConfigParamCollection
        Get
            Return m_SharedParamList
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing both when the name is absent and when the stored object is not of ParamType,
    ''' e.g. asking for ConfigParamInteger on a key stored as a string gives Nothing instead of an
    ''' InvalidCastException.
    ''' </summary>
    Public Function GetConfigParam(Of ParamType As ConfigParam)(ByVal paramName As String) As ParamType
        If Me.m_SharedParamList.Contains(paramName) AndAlso TypeOf Me.m_SharedParamList.Item(paramName) Is ParamType Then
            Return DirectCast(Me.m_SharedParamList.Item(paramName), ParamType)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the format that DGraph detected while reading; any failure, parsing included, is
    ''' rethrown wrapped with the file path.
    ''' </summary>
    Public Function LoadFromFile(ByVal filePath As String) As EPersistFormat Implements IConfig.LoadFromFile
        Try
            Dim graph As DGraph = New DGraph
            'load file
            Dim format As EPersistFormat = graph.LoadFromFile(filePath)
            LoadFromGraph(graph)
            Return format
        Catch ex As Exception
            Throw New Exception("Error loading language config file '" & filePath & "'.", ex)
        End Try
    End Function

    ''' <summary>
    ''' Reads the custom node named itemName from the CID's base configuration; if that yields
    ''' Nothing, LoadFromGraph leaves the current content unchanged.
    ''' </summary>
    Public Sub LoadFromCID(ByVal cid As CID, ByVal itemName As String) Implements IConfig.LoadFromCID
        Try
            If (cid Is Nothing) Then Throw New Exception("Invalid cid object")
            'load tree
            Dim graph As DGraph = cid.BaseConfiguration.CustomNode(itemName)
            LoadFromGraph(graph)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Stores a freshly built graph under itemName; the WriteFormattedXML flag is applied only by
    ''' SaveToFile, not here.
    ''' </summary>
    Public Sub SaveToCID(ByVal cid As CID, ByVal itemName As String) Implements IConfig.SaveToCID
        If cid Is Nothing Then Throw New Exception("Invalid cid object")
        cid.BaseConfiguration.CustomNode(itemName) = Me.SaveToGraph
    End Sub

    Public Sub SaveToFile(ByVal filePath As String, ByVal fileFormat As EPersistFormat) Implements IConfig.SaveToFile
        Try
            Dim graph As DGraph = Me.SaveToGraph
            ' The formatting flag must be set on the graph before SaveToFile writes it.
            graph.WriteFormattedXML = _writeFormattedXML
            graph.SaveToFile(fileFormat, filePath)
        Catch ex As Exception
            Throw New Exception("Error saving language config file '" & filePath & "'.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Expects the graph to have exactly one ROWS child containing ROW nodes; any other ROWS count
    ''' yields an empty list. Reading the version here also updates m_Version as a side effect.
    ''' </summary>
    Private Function CreateSerializedParams(ByVal graph As DGraph) As SerializedParamList
        Dim sParamList As New SerializedParamList
        If graph Is Nothing Then Return sParamList

        If graph.HasChildren Then
            DGraphUtils.GetSingleStringValue(graph.Root, ConfigVersionNode, m_Version, False, "1.0.0")

            Dim dChildRows As DNodeCollection = graph.GetChildrenOfType("ROWS")
            If dChildRows.Count = 1 Then
                Dim dChildRow As DNode = dChildRows.Item(0)
                For Each dRowSec As DNode In dChildRow.GetChildrenOfType("ROW")
                    Dim children As DNodeCollection = dRowSec.GetChildrenOfType("TYPE")
                    Dim cNode As DNode
                    Dim sType As String
                    Dim sParam As SerializedParam
                    ' A ROW with zero or several TYPE children stops the parse and returns only
                    ' the rows before it, e.g. rows A, B without TYPE, and C yield just A.
                    If children.Count = 1 Then
                        cNode = children.Item(0)
                        sType = cNode.GetValueString
                        ' The subclass is chosen so that later DirectCasts succeed: STRING with
                        ' STRINGLIST or REGEXP, and INTEGER with BITMASK, get their own classes;
                        ' every other combination, SF2CONFIG included, uses the base class.
                        If sType = "STRING" Then
                            children = dRowSec.GetChildrenOfType("SUBTYPE")
                            If children.Count = 1 Then
                                cNode = children.Item(0)
                                Dim sSubType As String = CStr(cNode.Value)
                                If sSubType = "STRINGLIST" Then
                                    sParam = New SerializedParamStringList
                                ElseIf sSubType = "REGEXP" Then
                                    sParam = New SerializedParamRegExp
                                Else
                                    sParam = New SerializedParam
                                End If
                            Else
                                sParam = New SerializedParam
                            End If
                        ElseIf sType = "INTEGER" Then
                            children = dRowSec.GetChildrenOfType("SUBTYPE")
                            If children.Count = 1 Then
                                cNode = children.Item(0)
                                Dim sSubType As String = CStr(cNode.Value)
                                If sSubType = "BITMASK" Then
                                    sParam = New SerializedParamBitMask
                                Else
                                    sParam = New SerializedParam
                                End If
                            Else
                                sParam = New SerializedParam
                            End If
                        Else
                            sParam = New SerializedParam
                        End If
                    Else
                        'no type node
                        Return sParamList
                    End If

                    'Read values
                    sParam.ReadValuesFromRow(dRowSec)

                    sParamList.Add(sParam)
                Next
            End If
        End If

        Return sParamList
    End Function

    ''' <summary>
    ''' Nothing leaves the current tree untouched; anything else replaces it, and an empty sequence
    ''' leaves an empty tree.
    ''' </summary>
    Public Sub LoadFromSerializedParams(ByVal serializedParams As IEnumerable(Of SerializedParam))
        Try
            If serializedParams Is Nothing Then Exit Sub

            Me.Clear()
            'write param tree in own object model
            CreateParamTree(serializedParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Chains the graph-to-flat-list step with the flat-list-to-tree step; a Nothing graph is
    ''' ignored.
    ''' </summary>
    Public Sub LoadFromGraph(ByVal graph As DGraph) Implements IConfig.LoadFromGraph
        Try
            If graph Is Nothing Then Exit Sub

            Dim sParams As SerializedParamList = Me.CreateSerializedParams(graph)

            Me.LoadFromSerializedParams(sParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new graph with CONFIGVERSION, VERSION and ROWS children in that order; the ROWS
    ''' node is written even when the tree is empty.
    ''' </summary>
    Public Function SaveToGraph() As DGraph Implements IConfig.SaveToGraph
        Try
            Dim treeRoot As New DGraph

            Dim cGraph As New DGraph
            Dim _cElem As DNode

            ' =======================================================
            ' v.2.1.0  additional extra node for the config version
            '          parameters
            ' =======================================================
            _cElem = cGraph.CreateChild(ParameterConfig.ConfigVersionNode)

            ' The two checks run in sequence, so "1.0.0" becomes "2.0.0" and then "2.1.0"; any
            ' other value is written unchanged. This also changes m_Version on the object itself.
            If Me.m_Version = "1.0.0" Then Me.m_Version = "2.0.0"
            If Me.m_Version = "2.0.0" Then Me.m_Version = "2.1.0"

            _cElem.SetValueString(Me.m_Version)

            ' =======================================================
            ' v.2.1.0 - the old version node is kept for backward
            '           compatibility
            ' =======================================================

            'write old spap config version node
            _cElem = cGraph.CreateChild(ParameterConfig.OldSPAPConfigVersionNode)
            _cElem.SetValueString(ParameterConfig.OldSPAPConfigVersion)

            Dim _cElemRows As DNode = cGraph.CreateChild("ROWS")
            'save first row if param tree not empty
            If Not Me.m_ParamTree Is Nothing AndAlso Me.m_ParamTree.Count > 0 Then
                'save all params
                Dim sParamList As SerializedParamList = Me.SerializeParamTree

                ' Rows come out in the depth-first, parent-first order of SerializeParamTree.
                For Each param As SerializedParam In sParamList
                    'create row element
                    Dim _cElemRow As DNode = _cElemRows.CreateChild("ROW")
                    param.WriteValuesToRow(_cElemRow)
                Next
            End If

            Return cGraph
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Roots are the keys flagged isRootGroup, kept in input order, and that order becomes the
    ''' order of ParamTree. The method returns False only for Nothing.
    ''' </summary>
    Private Function CreateParamTree(ByVal sParams As IEnumerable(Of SerializedParam)) As Boolean
        Try
            If sParams Is Nothing Then Return False
            '1.0. Get root groups
            Dim rootGroups As New List(Of String)
            For Each sParam As SerializedParam In sParams
                If sParam.isRootGroup Then
                    rootGroups.Add(sParam.Key)
                End If
            Next

            ' Clear runs again here, so CreateNodesRecursive builds against a fresh shared list.
            Clear()

            m_ParamTree = CreateNodesRecursive(sParams, Nothing, rootGroups)

            Return True
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Flattens the tree parent-first; an empty tree gives an empty list.
    ''' </summary>
    Public Function SerializeParamTree() As SerializedParamList
        Try
            Dim sParams As New SerializedParamList()

            SerializeNodesRecursive(m_ParamTree, sParams, "")

            Return sParams
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' For each key in roots, takes the first entry with that key, so duplicate keys resolve to the
    ''' first. Keys with no entry are skipped. Example: G (GROUP, Children "A;B"), A (BOOLEAN
    ''' "True") and B (INTEGER "5") with roots [G] give group G with children A=True and B=5, each
    ''' with Parent G.
    ''' </summary>
    Private Function CreateNodesRecursive(ByVal sParams As IEnumerable(Of SerializedParam), ByVal parent As ConfigParam, ByVal roots As List(Of String)) As ConfigParamCollection
        Dim nodes As New ConfigParamCollection(m_SharedParamList)
        If roots.Count > 0 Then

            For Each r As String In roots

                Dim serializedParam As SerializedParam
                serializedParam = (From item In sParams Where item.Key = r).FirstOrDefault
                If serializedParam Is Nothing Then Continue For

                Dim _param As ConfigParam = Nothing

                Select Case serializedParam.Type

                    Case "BOOLEAN"
                        Dim cboolean As New ConfigParamBoolean(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_Boolean}
                        ' Boolean.Parse accepts only true or false text, ignoring case and
                        ' surrounding spaces; any other value throws and aborts the whole load.
                        cboolean.Value = Boolean.Parse(serializedParam.Value)

                        _param = cboolean

                    Case "STRING"
                        Select Case serializedParam.SubType
                            Case "REGEXP"
                                ' This cast holds only when the entry is the subclass that
                                ' CreateSerializedParams picks for this subtype; a plain
                                ' SerializedParam supplied through LoadFromSerializedParams would
                                ' throw InvalidCastException.
                                Dim sParamRefExp As SerializedParamRegExp = DirectCast(serializedParam, SerializedParamRegExp)

                                Dim cRegExp As New ConfigParamRegExp(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_RegExp}
                                cRegExp.Value = sParamRefExp.Value

                                _param = cRegExp
                            Case "STRINGLIST"
                                Dim sParamStringList As SerializedParamStringList = DirectCast(serializedParam, SerializedParamStringList)

                                Dim cStringList As New ConfigParamStringList(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_StringList}
                                cStringList.Value = sParamStringList.Value
                                cStringList.ListDelimiter = sParamStringList.ListDelimiter

                                _param = cStringList

                            ' SF2CONFIG entries are plain SerializedParam objects, so only Value
                            ' is carried over.
                            Case "SF2CONFIG"
                                Dim cSF2Config As New ConfigParamSF2Config(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_SF2Config}
                                cSF2Config.Value = serializedParam.Value

                                _param = cSF2Config

                            Case Else

                                Dim cstring As New ConfigParamString(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_String}
                                cstring.Value = serializedParam.Value

                                _param = cstring
                        End Select

                    Case "INTEGER"
                        Select Case serializedParam.SubType
                            Case "BITMASK"
                                Dim sParamBitMask As SerializedParamBitMask = DirectCast(serializedParam, SerializedParamBitMask)

                                Dim cBitMask As New ConfigParamBitMask(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_BitMask}
                                ' BitCount comes from the bitmask subclass; the value text must
                                ' convert to Integer or the load throws.
                                cBitMask.Value = CInt(sParamBitMask.Value)
                                cBitMask.BitCount = sParamBitMask.BitCount

                                _param = cBitMask

                            Case Else
                                Dim cInteger As New ConfigParamInteger(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_Integer}
                                ' CInt throws on non-numeric text, which aborts the load.
                                cInteger.Value = CInt(serializedParam.Value)

                                _param = cInteger
                        End Select

                    Case "DOUBLE"
                        Dim cDouble As New ConfigParamDouble(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_Double}
                        ' Invariant culture makes "1.5" parse the same on every machine locale,
                        ' matching the invariant ToString used when saving.
                        cDouble.Value = Convert.ToDouble(serializedParam.Value, System.Globalization.CultureInfo.InvariantCulture)

                        _param = cDouble

                    Case "GROUP"
                        Dim cGroup As New ConfigParam(serializedParam.Key, m_SharedParamList) With {.Type = ConfigParam.ParamType.pt_Group}

                        _param = cGroup

                    ' Unknown types are dropped along with their whole subtree, because children
                    ' are reached only through their parent.
                    Case Else
                        _param = Nothing
                End Select

                If _param IsNot Nothing Then
                    'general properties
                    _param.Key = serializedParam.Key
                    _param.Comment = serializedParam.Comment
                    _param.Parent = parent

                    ' Empty entries are removed, so an empty Children string gives no children and
                    ' "A;;B" gives A and B.
                    Dim childNodes As List(Of String) = New List(Of String)(serializedParam.Children.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
                    ' Children are built before ImageName is set and before this node is added to
                    ' nodes, so each subtree is complete by the time its parent joins the
                    ' collection.
                    _param.Children = CreateNodesRecursive(sParams, _param, childNodes)

                    _param.ImageName = serializedParam.ImageName
                    Try
                        nodes.Add(_param)
                    Catch ex As Exception
                        Throw ex
                    End Try
                End If
            Next

        End If


        Return nodes
    End Function

    ''' <summary>
    ''' Pre-order walk: each parameter is added before its children, and parentName "" marks the top
    ''' level.
    ''' </summary>
    Private Sub SerializeNodesRecursive(ByVal nodes As ConfigParamCollection, ByVal sParams As SerializedParamList, Optional ByVal parentName As String = "")
        If nodes.Count > 0 Then
            Dim sParam As SerializedParam = Nothing

            For Each _param As ConfigParam In nodes
                'create serialized param
                Select Case _param.Type

                    Case ConfigParam.ParamType.pt_Group
                        sParam = New SerializedParam()
                        sParam.Type = "GROUP"

                    Case ConfigParam.ParamType.pt_Boolean
                        sParam = New SerializedParam()
                        sParam.Type = "BOOLEAN"

                        ' Boolean ToString writes "True" or "False", which Boolean.Parse reads
                        ' back on load.
                        sParam.Value = DirectCast(_param, ConfigParamBoolean).Value.ToString

                    Case ConfigParam.ParamType.pt_String
                        sParam = New SerializedParam()
                        sParam.Type = "STRING"

                        sParam.Value = DirectCast(_param, ConfigParamString).Value

                    Case ConfigParam.ParamType.pt_Integer
                        sParam = New SerializedParam
                        sParam.Type = "INTEGER"

                        sParam.Value = DirectCast(_param, ConfigParamInteger).Value.ToString

                    Case ConfigParam.ParamType.pt_Double
                        sParam = New SerializedParam
                        sParam.Type = "DOUBLE"

                        ' Invariant culture always uses a dot as the decimal separator, the form
                        ' that loading expects.
                        sParam.Value = DirectCast(_param, ConfigParamDouble).Value.ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Case ConfigParam.ParamType.pt_StringList
                        ' The subclass is needed so that ListDelimiter travels with the value; the
                        ' bitmask and regular expression cases below use their subclasses the same
                        ' way.
                        Dim sParamStringList As New SerializedParamStringList
                        sParamStringList.Type = "STRING"
                        sParamStringList.SubType = "STRINGLIST"

                        sParamStringList.ListDelimiter = DirectCast(_param, ConfigParamStringList).ListDelimiter
                        sParamStringList.Value = DirectCast(_param, ConfigParamStringList).Value

                        sParam = sParamStringList

                    Case ConfigParam.ParamType.pt_RegExp
                        Dim sParamRegExp As New SerializedParamRegExp
                        sParamRegExp.Type = "STRING"
                        sParamRegExp.SubType = "REGEXP"

                        sParamRegExp.Value = DirectCast(_param, ConfigParamRegExp).Value

                        sParam = sParamRegExp

                    Case ConfigParam.ParamType.pt_BitMask
                        Dim sParamBitMask As New SerializedParamBitMask
                        sParamBitMask.Type = "INTEGER"
                        sParamBitMask.SubType = "BITMASK"
                        sParamBitMask.BitCount = DirectCast(_param, ConfigParamBitMask).BitCount

                        sParamBitMask.Value = DirectCast(_param, ConfigParamBitMask).Value.ToString

                        sParam = sParamBitMask

                    ' Written as a STRING with the SF2CONFIG subtype; on reload that pair maps
                    ' back to a plain SerializedParam and then to ConfigParamSF2Config.
                    Case ConfigParam.ParamType.pt_SF2Config
                        sParam = New SerializedParam()
                        sParam.Type = "STRING"
                        sParam.SubType = "SF2CONFIG"

                        sParam.Value = DirectCast(_param, ConfigParamSF2Config).Value

                    ' Parameters of other types are not written, and neither are their children,
                    ' since recursion happens only inside the block below.
                    Case Else
                        sParam = Nothing
                End Select

                If sParam IsNot Nothing Then
                    sParam.Key = _param.Key
                    sParam.Comment = _param.Comment

                    'set children
                    Dim strChildren As String = String.Empty
                    ' Keys are joined with a trailing separator, which is trimmed below, e.g.
                    ' children A and B give "A;B;" and then "A;B".
                    For Each child As ConfigParam In _param.Children
                        strChildren = strChildren & child.Key & ";"
                    Next
                    If _param.Children.Count > 0 Then
                        strChildren = strChildren.TrimEnd(";".ToCharArray)
                    End If
                    sParam.Children = strChildren

                    ' Only top-level entries are flagged as roots, which is exactly what
                    ' CreateParamTree uses to find the starting keys on reload.
                    sParam.isRootGroup = (parentName.Length = 0)
                    sParam.ImageName = _param.ImageName
                    sParam.Parent = parentName

                    sParams.Add(sParam)

                    'serialize children
                    SerializeNodesRecursive(_param.Children, sParams, _param.Key)

                End If
            Next

        End If
    End Sub

End Class
End Namespace
