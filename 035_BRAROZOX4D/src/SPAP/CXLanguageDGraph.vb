' Keeps a multilingual text table in a DGraph whose root holds one ROWS node and one VERSION node,
' with one ROW child per entry and CLIENT, KEY and L1..L16 children under each ROW. Rows travel in
' and out as 18-element string arrays: index 0 is the client, 1 is the key, and 2..17 are the
' language columns L1..L16. LoadFile and SetNewRoot accept a graph only if its VERSION matches and
' it has a ROWS node, and they locate RowsRoot. GetNextRow then reads rows forward through a
' shared cursor. Lookups by client and key return the column picked by LanguageIndex, and
' InsertOrUpdateValues merges a row into a matching entry or appends a new one.
Imports Zendelor.AddIn
Imports ddgraph = Zendelor.AddIn.LibDGraph2.DGraph

Namespace SPAP
Friend Class CXLanguageDGraph
    Private _Version As String
    Private MyLib As LibDGraph2.DGraph
    Private RowsRoot As LibDGraph2.DNode
    Private XConfigNode As LibDGraph2.DNode

    ''' <summary>
    ''' A 1-based language column, so the default of 1 selects the L1 column.
    ''' </summary>
    Private _LIndex As Integer = 1
    Public Property LanguageIndex() As Integer
        Get
            Return _LIndex
        End Get
        Set(ByVal Value As Integer)
            ' Values outside 1..16 are ignored, so setting 0 or 17 keeps the previous index.
            If Value >= 1 And Value <= m_DifferentLanguages Then
                _LIndex = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' 18 transfer slots are the client, the key and the 16 language columns.
    ''' </summary>
    Private Const m_DifferentLanguages As Integer = 16, m_TransferListItems As Integer = 18
    Public ReadOnly Property MaxItemsInList() As Integer
        Get
            Return m_TransferListItems
        End Get
    End Property
    Public ReadOnly Property MaxLanguages() As Integer
        Get
            Return m_DifferentLanguages
        End Get
    End Property
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(ByVal Value As String)
            _Version = Value
        End Set
    End Property
    Public ReadOnly Property DGraph() As LibDGraph2.DGraph
        Get
            Return MyLib
        End Get
    End Property
    Public Sub New()
        MyBase.New()
        MyLib = Nothing
        ' New graphs are stamped with this string, and CheckStrukturAndGetRows requires an exact
        ' match when a graph is loaded.
        _Version = "XLanguage V1"
        RowsRoot = Nothing
    End Sub
    ''' <summary>
    ''' Replaces any existing graph with a fresh one and seeds its ROWS and VERSION nodes.
    ''' </summary>
    Public Sub CreateXLanguage()
        MyLib = DXBooster.ObjectFactory.CreateDGraph()
        CheckBase()
    End Sub
    Private Function CheckBase() As Boolean
        If (MyLib Is Nothing) Then Return False
        Dim Node As LibDGraph2.DNode
        ' Only an empty graph is seeded. A non-empty graph leaves RowsRoot as it was, which may be
        ' Nothing.
        If MyLib.Children.Count = 0 Then
            RowsRoot = MyLib.CreateChild("ROWS", 0)
            Node = MyLib.CreateChild("VERSION", 0)
            Node.SetValueString(_Version)
        End If
        Return True
    End Function
    ''' <summary>
    ''' An index of 3 gives "L3", the child type that AddNewRow writes for the third language.
    ''' </summary>
    Private Function CurrentIndexColumn() As String
        Return "L" & _LIndex
    End Function
    ''' <summary>
    ''' Inserts a new row. If user wants to update instead of insert use UpdateKey()
    ''' </summary>
    ''' <param name="Liste"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function AddNewRow(ByVal Liste() As String) As Boolean
        Dim rc As Boolean = False
        If CheckBase() Then
            Dim RowNode As LibDGraph2.DNode
            Dim ValueNode As LibDGraph2.DNode
            Dim iLpos As Integer

            ' Always appends, with no duplicate check. Liste needs at least 18 entries because L16
            ' reads Liste(17), and a shorter array throws IndexOutOfRangeException.
            RowNode = RowsRoot.CreateChild("ROW", 0)

            ValueNode = RowNode.CreateChild("CLIENT", 0)
            ValueNode.SetValueString(Liste(0))

            ValueNode = RowNode.CreateChild("KEY", 0)
            ValueNode.SetValueString(Liste(1))

            ' Column Ln takes Liste(n + 1), so L1 reads Liste(2) and L16 reads Liste(17).
            For iLpos = 1 To m_DifferentLanguages
                ValueNode = RowNode.CreateChild("L" & iLpos, 0)
                ValueNode.SetValueString(Liste(iLpos + 1))
            Next
            Return True
        End If
        Return rc
    End Function
    ''' <summary>
    ''' MyLib must already exist. The flag chooses between XML and the binary persist format.
    ''' </summary>
    Public Sub SaveAsFile(ByVal FileName As String, ByVal XMLFormat As Boolean)
        If XMLFormat = True Then
            MyLib.SaveToXMLFile(FileName)
        Else
            MyLib.SaveToFile(LibDGraph2.EPersistFormat.EPF_BINARY, FileName)
        End If
    End Sub
    Public Function LoadFile(ByVal FileName As String, ByRef msg As String) As Boolean
        ' The old graph is dropped and the row cursor rewound before loading, so a failed load
        ' never leaves a half-read cursor. XML and binary files are read here.
        MyLib = DXBooster.ObjectFactory.CreateDGraph()
        RowsRoot = Nothing
        ' index is the GetNextRow cursor, so reading restarts at the first row of the new graph.
        index = 0
        Dim rc As Boolean = True
        Try
            MyLib.LoadFromFile(FileName)
        Catch ex As Exception
            msg = "Could not load file " & FileName
            rc = False
            Return rc
        End Try
        ' The structure check also sets RowsRoot. On failure the graph is dropped, so Count
        ' returns 0 and GetNextRow returns False afterwards.
        If CheckStrukturAndGetRows(msg) = False Then
            msg = "File " & FileName & " is not a language file!"
            MyLib = Nothing
            rc = False
        End If
        Return rc
    End Function
    ''' <summary>
    ''' Succeeds only with exactly one VERSION child equal to _Version and exactly one ROWS child.
    ''' RowsRoot is assigned only on success, and msg is written only when a graph exists.
    ''' </summary>
    Private Function CheckStrukturAndGetRows(ByRef msg As String) As Boolean
        Dim rc As Boolean = False
        If MyLib Is Nothing Then
        Else
            If MyLib.HasChildren Then
                Dim clist As LibDGraph2.DNodeCollection
                Dim mynode As LibDGraph2.DNode
                clist = MyLib.GetChildrenOfType("VERSION")
                If clist.Count = 1 Then
                    mynode = clist(0)
                    If mynode.GetValueString.Equals(_Version) Then
                        clist = MyLib.GetChildrenOfType("ROWS")
                        If clist.Count = 1 Then
                            RowsRoot = clist(0)
                            Return True
                        End If
                    End If
                End If
            End If
            msg = "Not a valid DGraph"
        End If
        Return rc
    End Function



    ''' <summary>
    ''' Forward-only row cursor shared by GetNextRow, ResetIndex, LoadFile and SetNewRoot.
    ''' </summary>
    Dim index As Integer
    Public Function GetNextRow(ByRef Liste() As String) As Boolean
        Dim rc As Boolean = False
        If RowsRoot Is Nothing Then
            Exit Function
        End If
        ' A short array is replaced by a new 18-element one, because ReDim without Preserve clears
        ' it. Liste is ByRef, so the caller receives the new array.
        If UBound(Liste) < m_TransferListItems - 1 Then
            ReDim Liste(m_TransferListItems - 1)
        End If
        ' At the end of the rows it returns False and the cursor does not move.
        If index >= RowsRoot.Children.Count Then
            Exit Function
        End If
        Dim RowNode As LibDGraph2.DNode
        RowNode = RowsRoot.Children(index)
        ' Children are matched by type, not by position. Any slot whose column is missing from the
        ' row keeps whatever the array already held.
        For Each Node As LibDGraph2.DNode In RowNode.Children
            Select Case Node.Type
                Case "CLIENT"
                    Liste(0) = Node.Value
                Case "KEY"
                    Liste(1) = Node.Value
                Case Else
                    If Len(Node.Type) >= 2 And Left(Node.Type, 1) = "L" Then
                        ' Only an all-digit suffix is accepted, so "L7" is written to Liste(8).
                        If Node.Type.Substring(1).All(Function(ch) Char.IsNumber(ch)) Then
                            Liste(1 + CInt(Node.Type.Substring(1))) = Node.Value
                        End If
                    End If
            End Select
        Next
        rc = True
        ' The cursor advances only after a row has been read.
        index += 1
        Return rc
    End Function
    Public Sub ResetIndex()
        index = 0
    End Sub
    Public Function Count() As Integer
        If RowsRoot Is Nothing Then Return 0
        Return RowsRoot.Children.Count
    End Function
    ''' <summary>
    ''' The rows of the previous graph are removed first. An empty new graph is seeded so it passes
    ''' the structure check. Passing Nothing returns False without setting msg.
    ''' </summary>
    Public Function SetNewRoot(ByVal NewXLanguageDgraph As LibDGraph2.DGraph, ByRef msg As String) As Boolean
        ClearXLanguage()
        MyLib = NewXLanguageDgraph
        RowsRoot = Nothing
        index = 0
        If (Not NewXLanguageDgraph Is Nothing) AndAlso (MyLib.HasChildren = False) Then CheckBase()
        Return CheckStrukturAndGetRows(msg)
    End Function
    Public Sub ClearXLanguage()
        If Not RowsRoot Is Nothing Then
            RowsRoot.RemoveAllChildren()
        End If
    End Sub
    ''' <summary>
    ''' Checks if the key (KEY or Client-KEY) already exists in the language dgraph
    ''' </summary>
    ''' <param name="Client"></param>
    ''' <param name="Key"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ExistsKey(ByVal Client As String, ByVal Key As String) As Boolean
        Dim RowNode As LibDGraph2.DNode
        Dim rc As Boolean = False
        Dim ValueNode As LibDGraph2.DNode

        ' With no graph at all, RowsRoot stays Nothing and the result is False.
        CheckBase()
        If Not RowsRoot Is Nothing Then
            For Each RowNode In RowsRoot.Children
                Dim ClientFound As Boolean = False
                ' An empty client matches every row, so then only KEY decides and the first
                ' matching row wins.
                If Client = "" Then
                    ClientFound = True
                End If
                Dim KeyFound As Boolean = False
                For Each ValueNode In RowNode.Children
                    If (Not ClientFound) And ValueNode.Type = "CLIENT" Then
                        If Client = ValueNode.Value Then
                            ClientFound = True
                        End If
                    End If
                    If (Not KeyFound) And ValueNode.Type = "KEY" Then
                        If Key = ValueNode.Value Then
                            KeyFound = True
                        End If
                    End If
                Next
                If ClientFound And KeyFound Then
                    rc = True
                    Return rc
                End If
            Next
        End If
        Return rc
    End Function
    ''' <summary>
    ''' Returns the first found value (language) of a key <paramref name="Key" />
    ''' </summary>
    ''' <param name="Client">The client corresponding to the Key <paramref name="Key" /></param>
    ''' <param name="Key">The Key to search</param>
    ''' <param name="InDefaultValueExValue">In: Default Ex Value, Out: Value (which may be Ex Value) </param>
    ''' <returns><c>True</c> if found, <c>False</c> if not.</returns>
    ''' <remarks>If your value is the ex value you have to store it based on the return value</remarks>
    Public Function ReturnKeyValue(ByVal Client As String, ByVal Key As String, ByRef InDefaultValueExValue As String) As Boolean
        Dim rc As Boolean
        Dim RowNode As LibDGraph2.DNode
        Dim ValueNode As LibDGraph2.DNode
        Dim retvalue As String = InDefaultValueExValue

        CheckBase()

        If Not RowsRoot Is Nothing Then
            For Each RowNode In RowsRoot.Children
                ' retvalue is reset for each row, so a value from a row that does not match cannot
                ' leak through. A matching row that lacks the current language column returns the
                ' caller's default unchanged.
                retvalue = InDefaultValueExValue
                Dim ClientFound As Boolean = False
                If Client = "" Then
                    ClientFound = True
                End If
                Dim KeyFound As Boolean = False
                For Each ValueNode In RowNode.Children
                    If (Not ClientFound) And ValueNode.Type = "CLIENT" Then
                        If Client = ValueNode.Value Then
                            ClientFound = True
                        End If
                    End If
                    If (Not KeyFound) And ValueNode.Type = "KEY" Then
                        If Key = ValueNode.Value Then
                            KeyFound = True
                        End If
                    End If

                    ' The column follows LanguageIndex, so an index of 2 reads "L2".
                    If ValueNode.Type = CurrentIndexColumn() Then
                        retvalue = ValueNode.Value
                    End If

                Next
                If ClientFound And KeyFound Then
                    InDefaultValueExValue = retvalue
                    Return True
                End If
            Next
        End If
        ' rc is never assigned, so reaching this line returns False and the ByRef value is left
        ' untouched.
        Return rc
    End Function
    ''' <summary>
    ''' Finds the first row whose client and key match, where an empty client matches any row. Only
    ''' non-empty language entries overwrite, so Liste(3) = "" leaves L2 as it is. Returns False
    ''' when no row matches.
    ''' </summary>
    Private Function UpdateKey(ByVal Liste() As String) As Boolean
        Dim rc As Boolean
        CheckBase()
        If Not RowsRoot Is Nothing Then
            If RowsRoot.HasChildren() Then
                For Each RowNode As LibDGraph2.DNode In RowsRoot.Children
                    Dim ClientFound As Boolean = False
                    If Liste(0) = "" Then
                        ClientFound = True
                    End If
                    Dim KeyFound As Boolean = False
                    Dim ValueNode As LibDGraph2.DNode
                    For Each ValueNode In RowNode.Children
                        If (Not ClientFound) And ValueNode.Type = "CLIENT" Then
                            If Liste(0) = ValueNode.Value Then
                                ClientFound = True
                            End If
                        End If
                        If (Not KeyFound) And ValueNode.Type = "KEY" Then
                            If Liste(1) = ValueNode.Value Then
                                KeyFound = True
                            End If
                        End If
                        If ClientFound And KeyFound Then Exit For
                    Next
                    If ClientFound And KeyFound Then
                        For Each ValueNode In RowNode.Children
                            If Len(ValueNode.Type) >= 2 And Left(ValueNode.Type, 1) = "L" Then
                                ' The text after "L" is read as the column number, so "L10" takes
                                ' Liste(11).
                                If Liste(1 + CInt(Mid(ValueNode.Type, 2))) <> "" Then
                                    ValueNode.Value = Liste(1 + CInt(Mid(ValueNode.Type, 2)))
                                End If
                            End If
                        Next
                        rc = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return rc
    End Function
    ''' <summary>
    ''' Tries the update first and appends only when nothing matches, so this path never adds a
    ''' second row for the same client and key.
    ''' </summary>
    Public Function InsertOrUpdateValues(ByVal Liste() As String) As Boolean
        If MyLib Is Nothing Then CreateXLanguage()
        ' Zuerst Update
        If UpdateKey(Liste) Then Return True
        Return AddNewRow(Liste)
    End Function
    ''' <summary>
    ''' Appends with no duplicate check. Any exception, such as an array that is too short, becomes
    ''' False.
    ''' </summary>
    Public Function OnlyInsertValues(ByVal Liste() As String) As Boolean
        If MyLib Is Nothing Then CreateXLanguage()
        Try
            Return AddNewRow(Liste)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
