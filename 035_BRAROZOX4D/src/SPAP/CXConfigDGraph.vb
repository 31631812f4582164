' Keeps configuration rows in a DGraph tree whose root holds one VERSION node and one ROWS node,
' where each ROW child carries CLIENT, KEY, TYPE, VALUE, COMMENT and TARGETSYSTEM string nodes. A
' graph comes from CreateXConfig, LoadFile, SetNewRoot or the creation on first use in
' InsertOrUpdateValues. CheckBase builds the VERSION/ROWS skeleton on an empty graph, and
' CheckStrukturAndGetRows accepts an existing graph only when both nodes appear once and the
' version text matches. Rows are read in order through GetNextRow with a shared index cursor,
' while ReturnKeyValue goes through an XConfigProxy that LoadProxy rebuilds from all rows after
' loads and changes. Each member except LoadProxy rethrows its exceptions as ApplicationException.
Imports Zendelor.AddIn.LibDGraph2

Namespace SPAP
    Friend Class CXConfigDGraph
        ' This Class handels the XConfig in DGraph format
        ' and friend. You have to use a XConfigproxy to access the values
        ' of the XConfig
        Dim XConfigVersion As String
        ''' <summary>
        ''' The graph holding VERSION and ROWS. It is Nothing until CreateXConfig, LoadFile,
        ''' SetNewRoot or InsertOrUpdateValues provides one, and it is Nothing again after LoadFile
        ''' rejects a file's structure.
        ''' </summary>
        Dim MyLib As DGraph
        Private RowsRoot As DNode ' Access to all the rows (rows array)
        Private XConfigNode As DNode
        ''' <summary>
        ''' Holds Key, Type and Value of every row for ReturnKeyValue. LoadProxy rebuilds it from
        ''' the rows, so it reflects only changes made through methods that call LoadProxy.
        ''' </summary>
        Private XConfigProxy As New CXConfigProxy
        ''' <summary>
        ''' Position of the next row for GetNextRow; LoadProxy, LoadFile and CreateXConfig also
        ''' reset it.
        ''' </summary>
        Private index As Integer

        ''' <summary>
        ''' Changing the version decides both the text written into a VERSION node that CheckBase
        ''' creates later and the text a loaded graph must match; a VERSION node already in the
        ''' graph is not rewritten.
        ''' </summary>
        Public Property Version() As String
            Get
                Try
                    Return XConfigVersion
                Catch ex As Exception
                    ' Every catch in this class rethrows as ApplicationException with the caught
                    ' exception as inner exception. The stack trace is appended to the message
                    ' only when the caught exception itself has an inner exception.
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(value As String)
                Try
                    XConfigVersion = value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Returns MyLib as it stands, which is Nothing before a graph exists or after LoadFile
        ''' rejects a structure.
        ''' </summary>
        Public ReadOnly Property DGraph As DGraph
            Get
                Try
                    Return MyLib
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                    End If
                End Try
            End Get
        End Property
        ''' <summary>
        ''' With MyLib left Nothing, AddNewRow returns False and lookups find nothing until a graph
        ''' is created, loaded or set.
        ''' </summary>
        Public Sub New()
            ' Constructor
            Try
                MyLib = Nothing
                XConfigVersion = "XConfig V1"
                RowsRoot = Nothing
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Starts a fresh, empty graph and drops the row cursor and proxy contents. The VERSION and
        ''' ROWS nodes are not made here; CheckBase makes them on the first add or lookup.
        ''' </summary>
        Public Sub CreateXConfig()
            ' Clear the DGRAPH Class
            Try
                MyLib = DXBooster.ObjectFactory.CreateDGraph()
                RowsRoot = Nothing
                index = 0
                XConfigProxy.ClearAll()
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Returns False only when no graph exists. On a graph with no children it adds ROWS and
        ''' then VERSION carrying XConfigVersion, and points RowsRoot at ROWS. A graph that already
        ''' has children is left alone, so RowsRoot must then have been set by
        ''' CheckStrukturAndGetRows.
        ''' </summary>
        Private Function CheckBase() As Boolean
            Try
                ' Check if there is an Root ??
                If IsNothing(MyLib) Then
                    Return False
                Else
                    If MyLib.Children.Count = 0 Then
                        ' Creation order does not matter to the structure check, which finds both
                        ' nodes by type.
                        RowsRoot = MyLib.CreateChild("ROWS", False)
                        Dim V As DNode = MyLib.CreateChild("VERSION", False)
                        V.SetValueString(XConfigVersion)
                    End If
                End If
                Return True
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Appends a ROW with the six fields without checking for an existing Client/Key pair, so
        ''' two calls with the same key give two rows, and ExistsKey and UpdateKey then stop at the
        ''' first. The proxy is not refreshed here.
        ''' </summary>
        Public Function AddNewRow(ByVal Client As String, ByVal Key As String, ByVal Type As String, ByVal Value As String, ByVal Comment As String, Optional ByVal TargetSystem As String = "1") As Boolean
            Try
                AddNewRow = False
                If CheckBase() Then
                    ' Add new row to ROWS (R)
                    Dim Row As DNode = RowsRoot.CreateChild("ROW", False)
                    Dim Node As DNode = Row.CreateChild("CLIENT", False)
                    Node.SetValueString(Client)
                    Node = Row.CreateChild("KEY", False)
                    Node.SetValueString(Key)
                    Node = Row.CreateChild("TYPE", False)
                    Node.SetValueString(Type)
                    Node = Row.CreateChild("VALUE", False)
                    Node.SetValueString(Value)
                    Node = Row.CreateChild("COMMENT", False)
                    Node.SetValueString(Comment)
                    Node = Row.CreateChild("TARGETSYSTEM", False)
                    Node.SetValueString(TargetSystem)
                    AddNewRow = True
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Writes the whole graph, VERSION and ROWS included. With XMLFormat False it passes a
        ''' fixed EPersistFormat value to SaveToFile. When there is no graph yet, the call on MyLib
        ''' fails and surfaces as ApplicationException.
        ''' </summary>
        Public Sub SaveAsFile(ByVal FileName As String, ByVal XMLFormat As Boolean)
            Try
                If XMLFormat Then
                    MyLib.SaveToXMLFile(FileName)
                Else
                    MyLib.SaveToFile(CType(258, EPersistFormat), FileName)
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        Public Function LoadFile(ByVal FileName As String, ByRef msg As String) As Boolean
            ' The new graph replaces the old one before loading, so after a failed load the old
            ' content is gone and an empty graph remains. LoadFromFile reads the format the file
            ' holds, XML or the binary that SaveAsFile writes without XMLFormat.
            Try
                ' Create an Dgraph Object
                MyLib = DXBooster.ObjectFactory.CreateDGraph()
                RowsRoot = Nothing
                index = 0
                ' Success is assumed from here; each failure path sets False and msg before
                ' leaving.
                LoadFile = True
                ' A read error is not rethrown: the function returns False with a message naming
                ' the file, and the exception details are dropped.
                Try
                    MyLib.LoadFromFile(FileName)
                Catch ex As Exception
                    msg = "Could not load file " & FileName
                    LoadFile = False
                    Exit Function
                End Try
                ' On a bad structure the graph is discarded, unlike after a failed read, and the
                ' msg from the check is replaced by one naming the file.
                If Not CheckStrukturAndGetRows(msg) Then ' Graph only , not a valid XConfig in Graph
                    msg = "File " & FileName & " is not a XConfig file!"
                    MyLib = Nothing
                    LoadFile = False
                    Exit Function
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Accepts the graph only with exactly one VERSION child whose string equals XConfigVersion
        ''' and exactly one ROWS child, then points RowsRoot at ROWS and rebuilds the proxy.
        ''' Example: a file saved under "XConfig V1" is rejected once Version holds another text. A
        ''' Nothing graph returns False without touching msg; any other failure sets msg.
        ''' </summary>
        Private Function CheckStrukturAndGetRows(ByRef msg As String) As Boolean
            Try
                CheckStrukturAndGetRows = False
                If IsNothing(MyLib) Then
                    Exit Function
                Else
                    If MyLib.HasChildren Then
                        Dim Ch As DNodeCollection = MyLib.GetChildrenOfType("VERSION")
                        If Ch.Count = 1 Then
                            Dim V As DNode = Ch.Item(0)
                            ' String.Equals compares exactly, so case and spaces must match.
                            If V.GetValueString.Equals(XConfigVersion) Then
                                Ch = MyLib.GetChildrenOfType("ROWS")
                                If Ch.Count = 1 Then
                                    RowsRoot = Ch.Item(0)
                                    LoadProxy()
                                    CheckStrukturAndGetRows = True
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If
                msg = "Not a valid DGraph"
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Walks all rows from the first through GetNextRow and hands each row's Key, Type and
        ''' Value to the proxy; Client, Comment and TargetSystem are read but not passed on. The
        ''' index is reset afterwards, so a row iteration a caller had in progress restarts at the
        ''' first row.
        ''' </summary>
        Private Sub LoadProxy()
            XConfigProxy.ClearAll()
            ' These locals persist across rows, so a row lacking one of the field nodes keeps the
            ' value read from the row before it.
            Dim _Client As String = ""
            Dim _Key As String = ""
            Dim _Type As String = ""
            Dim _Value As String = ""
            Dim _Comment As String = ""
            Dim _TargetSystem As String = ""
            ResetIndex()
            Do While GetNextRow(_Client, _Key, _Type, _Value, _Comment, _TargetSystem)
                Call XConfigProxy.SetKeyValue(_Key, _Type, _Value)
            Loop
            ResetIndex()
        End Sub

        ''' <summary>
        ''' Returns the row at the current index and advances the index. At the end it returns False
        ''' without rewinding, so ResetIndex is needed before reading again. Only outputs whose node
        ''' exists in the row are assigned; the others keep what the caller passed in. Example: with
        ''' two rows, three calls after ResetIndex give True, True, False.
        ''' </summary>
        Public Function GetNextRow(ByRef Client As String, _
                                        ByRef Key As String, _
                                        ByRef Type As String, _
                                        ByRef Value As String, _
                                        ByRef Comment As String, _
                                        Optional ByRef Targetsystem As String = "1") As Boolean

            Try
                ' With no ROWS node known, the function leaves with the Boolean default False.
                If IsNothing(RowsRoot) Then Exit Function
                GetNextRow = False
                If index < RowsRoot.Children.Count Then
                    Dim Row As DNode = RowsRoot.Children.Item(index)
                    For Each Node As DNode In Row.Children
                        Select Case Node.Type
                            Case "CLIENT"
                                Client = CType(Node.Value, String)
                            Case "KEY"
                                Key = CType(Node.Value, String)
                            Case "TYPE"
                                Type = CType(Node.Value, String)
                            Case "VALUE"
                                Value = CType(Node.Value, String)
                            Case "COMMENT"
                                Comment = CType(Node.Value, String)
                            Case "TARGETSYSTEM"
                                Targetsystem = CType(Node.Value, String)
                        End Select
                    Next Node
                    GetNextRow = True
                    index = index + 1
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Rewinds the GetNextRow cursor to the first row.
        ''' </summary>
        Public Sub ResetIndex()
            Try
                index = 0
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Counts every child of ROWS. It returns 0 when no ROWS node is known, including for a
        ''' graph from CreateXConfig before CheckBase has run.
        ''' </summary>
        Public Function Count() As Integer
            Try
                If IsNothing(RowsRoot) Then
                    Return 0
                Else
                    Return RowsRoot.Children.Count
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Returns the result of the structure check; when the new graph is Nothing this is False
        ''' and msg is left as it was.
        ''' </summary>
        Public Function SetNewRoot(ByVal NewXConfigDgraph As DGraph, ByRef msg As String) As Boolean
            ' ClearXConfig empties the ROWS node of the previous graph itself, so that graph
            ' object is left without rows before MyLib is switched.
            Try
                Call ClearXConfig()
                XConfigProxy.ClearAll()
                RowsRoot = Nothing
                MyLib = NewXConfigDgraph
                If Not IsNothing(NewXConfigDgraph) Then
                    ' An empty new graph gets the skeleton first, so the check below accepts it. A
                    ' non-empty graph must already carry a matching VERSION and ROWS; if it does
                    ' not, MyLib keeps the new graph while RowsRoot stays Nothing.
                    If Not MyLib.HasChildren Then
                        CheckBase()
                    End If
                End If
                SetNewRoot = CheckStrukturAndGetRows(msg)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Removes all rows but keeps the VERSION and ROWS nodes, so the graph still passes
        ''' CheckStrukturAndGetRows. The index is not rewound, and when no ROWS node is known,
        ''' nothing is cleared, including the proxy.
        ''' </summary>
        Public Sub ClearXConfig()
            Try
                If Not IsNothing(RowsRoot) Then
                    RowsRoot.RemoveAllChildren()
                    XConfigProxy.ClearAll()
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Searches the graph rows directly, not the proxy. An empty Client matches any client;
        ''' otherwise a row must hold both that client and the key. Example: with rows (A,k1) and
        ''' (B,k2), ("",k2) gives True and ("A",k2) gives False.
        ''' </summary>
        Public Function ExistsKey(ByVal Client As String, ByVal Key As String) As Boolean
            Dim FoundKey As Boolean
            Try
                ExistsKey = False
                ' Builds the skeleton on an empty graph. The result is not needed, because without
                ' a graph RowsRoot stays Nothing and the loop is skipped.
                CheckBase()
                If Not IsNothing(RowsRoot) Then
                    For Each Row As DNode In RowsRoot.Children
                        Dim FoundClient As Boolean = False
                        If Client = "" Then
                            FoundClient = True
                        End If
                        FoundKey = False
                        For Each Node As DNode In Row.Children
                            ' And does not short-circuit, so Node.Type is still compared after a
                            ' match, with no effect on the result.
                            If (Not FoundClient) And Node.Type = "CLIENT" Then
                                If Client = CType(Node.Value, String) Then
                                    FoundClient = True
                                End If
                            End If
                            If (Not FoundKey) And Node.Type = "KEY" Then
                                If Key = CType(Node.Value, String) Then
                                    FoundKey = True
                                End If
                            End If
                        Next
                        If FoundClient And FoundKey Then
                            ExistsKey = True
                            Exit For
                        End If
                    Next Row
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' The lookup goes to the proxy with Key and KeyType only, and Client is not passed on, so
        ''' rows of different clients with the same key are not told apart here. InDefaultExValue is
        ''' handed to the proxy by reference.
        ''' </summary>
        Public Function ReturnKeyValue(ByVal Client As String, _
                                       ByVal Key As String, _
                                       ByVal KeyType As String, _
                                       ByRef InDefaultExValue As String) As Boolean
            Try
                ' CheckBase gives an empty graph its ROWS node, so the proxy is consulted; with no
                ' graph at all the result is False.
                CheckBase()
                If Not IsNothing(RowsRoot) Then
                    Return XConfigProxy.ReturnKeyValue(Key, KeyType, InDefaultExValue)
                Else
                    Return False
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Matches rows as ExistsKey does and changes only the first match. Its TYPE, VALUE,
        ''' COMMENT and TARGETSYSTEM nodes are overwritten, while CLIENT and KEY stay as they are,
        ''' and a node the row lacks is not added. LoadProxy then rebuilds the proxy, which also
        ''' rewinds the GetNextRow index. Returns False when there are no rows or none match.
        ''' </summary>
        Friend Function UpdateKey(ByVal Client As String, _
                                  ByVal Key As String, _
                                  ByVal Type As String, _
                                  ByVal Value As String, _
                                  ByVal Comment As String, _
                                  Optional ByVal TargetSystem As String = "1") As Boolean
            Dim FoundKey As Boolean
            Try
                UpdateKey = False
                CheckBase()
                If Not IsNothing(RowsRoot) AndAlso RowsRoot.HasChildren Then
                    For Each Row As DNode In RowsRoot.Children
                        Dim FoundClient As Boolean = False
                        If Client = "" Then
                            FoundClient = True
                        End If
                        FoundKey = False
                        For Each Node As DNode In Row.Children
                            If (Not FoundClient) And Node.Type = "CLIENT" Then
                                If Client = CType(Node.Value, String) Then
                                    FoundClient = True
                                End If
                            End If
                            If (Not FoundKey) And Node.Type = "KEY" Then
                                If Key = CType(Node.Value, String) Then
                                    FoundKey = True
                                End If
                            End If
                        Next
                        If FoundClient And FoundKey Then ' Update this row
                            For Each Node As DNode In Row.Children
                                Select Case Node.Type
                                    Case "TYPE" : Node.Value = Type
                                    Case "VALUE" : Node.Value = Value
                                    Case "COMMENT" : Node.Value = Comment
                                    Case "TARGETSYSTEM" : Node.Value = TargetSystem
                                End Select
                            Next Node
                            Call LoadProxy()
                            UpdateKey = True
                            Exit For
                        End If
                    Next Row
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
        ''' <summary>
        ''' Creates a graph on first use, tries UpdateKey, and appends a row only when nothing
        ''' matched. Example: two calls with the same Client and Key leave one row holding the
        ''' second call's values.
        ''' </summary>
        Public Function InsertOrUpdateValues(ByVal Client As String, _
                                             ByVal Key As String, _
                                             ByVal Type As String, _
                                             ByVal Value As String, _
                                             ByVal Comment As String, _
                                             Optional ByVal TargetSystem As String = "1") As Boolean
            Try
                If IsNothing(MyLib) Then
                    CreateXConfig()
                End If
                If Not UpdateKey(Client, Key, Type, Value, Comment, TargetSystem) Then
                    ' Add a new row
                    InsertOrUpdateValues = AddNewRow(Client, Key, Type, Value, Comment, TargetSystem)
                    ' AddNewRow does not touch the proxy, so it is rebuilt here; on the update
                    ' path UpdateKey has already rebuilt it.
                    LoadProxy()
                Else
                    InsertOrUpdateValues = True
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                End If
            End Try
        End Function
    End Class
End Namespace
