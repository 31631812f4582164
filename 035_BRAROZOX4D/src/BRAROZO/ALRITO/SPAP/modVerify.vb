' Caches a verification component and its views in shared fields, tracks visited region names, and
' writes column definitions into a graph. CVerifyCorePointer gets the core once from
' App.Component.ToVerify() and reads its edit, image, navigator and tree views from it. Each of
' its properties calls GetComponent only when its own field is empty, and ReleaseComponent clears
' the cache so that the next access fetches the core again. CVisitedRegions keeps a list of region
' names with no duplicates. CVerify_OnJobListPrepare gathers column definitions through AddColumn,
' then OnJobListPrepare writes them into a DGraph as a COLUMNS node.
Imports BRAROZO.X4D
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.LibDGraph2
Imports System.Collections.Generic

Namespace Global.BRAROZO.ALRITO.SPAP
    ''' <summary>
    ''' All members are Shared, so every caller in the process sees one cached core and one set of
    ''' views. The private constructor stops outside code from creating an instance.
    ''' </summary>
    Friend Class CVerifyCorePointer
        ''' <summary>
        ''' A non-Nothing value here marks the cache as filled. GetComponent returns early while it
        ''' is set, so the view fields are refreshed only after this field goes back to Nothing.
        ''' </summary>
        Private Shared m_VerifyCore As Zendelor.AddIn.Verify.VerifyCore = Nothing
        Private Shared m_EditView As Zendelor.AddIn.Verify.EditView = Nothing
        Private Shared m_ImageView As Zendelor.AddIn.Verify.ImageView = Nothing
        Private Shared m_Navigator As Zendelor.AddIn.Verify.Navigator = Nothing
        Private Shared m_TreeView As Zendelor.AddIn.Verify.TreeView = Nothing
        ''' <summary>
        ''' This field is filled only by GetActiveControl and cleared only by ReleaseActiveControl.
        ''' Neither GetComponent nor ReleaseComponent touches it.
        ''' </summary>
        Private Shared m_ActiveControl As Zendelor.AddIn.Verify.Control = Nothing

        Public Shared ReadOnly Property VerifyCore() As Zendelor.AddIn.Verify.VerifyCore
            Get
                Try
                    ' Fetches lazily on first use. If no core is available, GetComponent leaves
                    ' this field Nothing and the getter returns Nothing, so the next access tries
                    ' again.
                    If m_VerifyCore Is Nothing _
                Then GetComponent()
                    Return m_VerifyCore
                Catch ex As Exception
                    ' Every catch block in this file has this shape. When the caught exception has
                    ' no inner exception, the new message is its message unchanged. Otherwise the
                    ' caught exception's stack trace is added to the text, and the caught
                    ' exception becomes the inner exception in both cases.
                    If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        Public Shared ReadOnly Property EditView() As Zendelor.AddIn.Verify.EditView
            Get
                Try
                    ' Suppose the core is cached but its EditView came back Nothing. GetComponent
                    ' then exits early without reading it again, so this getter keeps returning
                    ' Nothing until ReleaseComponent runs. The same holds for the other three
                    ' views.
                    If m_EditView Is Nothing _
                    Then GetComponent()
                    Return m_EditView
                Catch ex As Exception
                    If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        Public Shared ReadOnly Property ImageView() As Zendelor.AddIn.Verify.ImageView
            Get
                Try
                    If m_ImageView Is Nothing _
                    Then GetComponent()
                    Return m_ImageView
                Catch ex As Exception
                    If IsNothing(ex.InnerException) _
                    Then Throw New ApplicationException(ex.Message, ex) _
                    Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        Public Shared ReadOnly Property Navigator() As Zendelor.AddIn.Verify.Navigator
            Get
                Try
                    If m_Navigator Is Nothing _
                    Then GetComponent()
                    Return m_Navigator
                Catch ex As Exception
                    If IsNothing(ex.InnerException) _
                    Then Throw New ApplicationException(ex.Message, ex) _
                    Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        Public Shared ReadOnly Property TreeView() As Zendelor.AddIn.Verify.TreeView
            Get
                Try
                    If m_TreeView Is Nothing _
                    Then GetComponent()
                    Return m_TreeView
                Catch ex As Exception
                    If IsNothing(ex.InnerException) _
                    Then Throw New ApplicationException(ex.Message, ex) _
                    Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        Public Shared ReadOnly Property ActiveControl() As Zendelor.AddIn.Verify.Control
            Get
                Try
                    ' Unlike the view properties, this getter never fetches anything. It returns
                    ' Nothing until GetActiveControl has run.
                    Return m_ActiveControl
                Catch ex As Exception
                    If IsNothing(ex.InnerException) _
                    Then Throw New ApplicationException(ex.Message, ex) _
                    Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns True when a core is already cached or was just obtained. When ToVerify returns
        ''' Nothing, the function returns False and sets all four view fields to Nothing.
        ''' </summary>
        Public Shared Function GetComponent() As Boolean
            GetComponent = False
            Try
                If Not IsNothing(m_VerifyCore) Then
                    GetComponent = True
                    Exit Function
                End If
                m_VerifyCore = App.Component.ToVerify()
                If m_VerifyCore Is Nothing Then
                    m_EditView = Nothing
                    m_ImageView = Nothing
                    m_Navigator = Nothing
                    m_TreeView = Nothing
                    GetComponent = False
                    Exit Function
                Else
                    ' The views are read once here and kept. Later calls do not read them again
                    ' while the core stays cached.
                    m_EditView = m_VerifyCore.EditView
                    m_ImageView = m_VerifyCore.ImageView
                    m_Navigator = m_VerifyCore.Navigator
                    m_TreeView = m_VerifyCore.TreeView
                End If
                GetComponent = True
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Function

        ''' <summary>
        ''' Makes sure the core is loaded, then fills the three ByRef arguments from the core's
        ''' current document. It returns True even when there is no current document, and then all
        ''' three outputs are Nothing. It returns False only when no core is available, and in that
        ''' case the arguments keep the values the caller passed in.
        ''' </summary>
        Public Shared Function GetComponent(ByRef Document As Zendelor.AddIn.DCore.Document, ByRef SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByRef Result As Zendelor.AddIn.DRID.RID) As Boolean
            GetComponent = False
            Try
                If GetComponent() Then
                    Document = m_VerifyCore.CurrentDocument
                    If Not IsNothing(Document) Then
                        SuperDoc = m_VerifyCore.CurrentDocument.SuperDoc
                        Result = m_VerifyCore.CurrentDocument.Result
                    Else
                        SuperDoc = Nothing
                        Result = Nothing
                    End If
                    GetComponent = True
                    Exit Function
                Else
                    GetComponent = False
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Function

        ''' <summary>
        ''' Clears the four views and the core, so the next property access or GetComponent call
        ''' fetches them again. Returns True only if a core was cached. The cached active control is
        ''' left as it is.
        ''' </summary>
        Public Shared Function ReleaseComponent() As Boolean
            Try
                If Not IsNothing(m_EditView) Then m_EditView = Nothing
                If Not IsNothing(m_ImageView) Then m_ImageView = Nothing
                If Not IsNothing(m_Navigator) Then m_Navigator = Nothing
                If Not IsNothing(m_TreeView) Then m_TreeView = Nothing
                If m_VerifyCore IsNot Nothing Then
                    m_VerifyCore = Nothing
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Function

        Public Shared Function GetActiveControl() As Boolean
            Try
                ' Reads m_EditView directly without fetching, so GetComponent must have succeeded
                ' first. If it hasn't, the Nothing view raises an exception, which the catch below
                ' wraps.
                m_ActiveControl = m_EditView.ActiveControl
                Return Not IsNothing(m_ActiveControl)
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Function

        Public Shared Function ReleaseActiveControl() As Boolean
            Try
                ' Clears only the cached active control. The core and the views stay cached.
                If m_ActiveControl IsNot Nothing Then m_ActiveControl = Nothing
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Function

        Private Sub New()
            Try
                m_EditView = Nothing
                m_ImageView = Nothing
                m_Navigator = Nothing
                m_TreeView = Nothing
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Holds an ordered list of region names with no repeats. Membership checks scan the list from
    ''' start to end. For example, Add "A", Add "B", then Add "A" again leaves the list as B, A.
    ''' </summary>
    Friend Class CVisitedRegions
        Private mRegions As LinkedList(Of String)

        Public Sub New()
            Try
                mRegions = New LinkedList(Of String)
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        Public Sub Reset()
            Try
                mRegions.Clear()
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        Public Sub Add(ByVal RegionName As String)
            Try
                ' Contains uses the default string equality, which is case-sensitive. New names go
                ' to the front of the list.
                If Not mRegions.Contains(RegionName) Then mRegions.AddFirst(RegionName)
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        Public Sub Remove(ByVal RegionName As String)
            Try
                ' Because Add never stores a duplicate, this removes the only copy of the name. A
                ' name that isn't in the list is ignored.
                If mRegions.Contains(RegionName) Then mRegions.Remove(RegionName)
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        Public Function HasApprove(ByVal RegionName As String) As Boolean
            Try
                ' True exactly when the name was added and has not been removed since the last
                ' Reset.
                Return mRegions.Contains(RegionName)
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Collects column definitions through AddColumn, then writes them into a job-list graph in
    ''' OnJobListPrepare. Dispose empties the collection.
    ''' </summary>
    Public Class CVerify_OnJobListPrepare
        Implements IDisposable

        ''' <summary>
        ''' Makes Dispose clear the columns only once.
        ''' </summary>
        Dim disposedValue As Boolean = False        ' To detect redundant calls

        ''' <summary>
        ''' Keyed by ColumnName, so each name holds a single definition.
        ''' </summary>
        Private Columns As Generic.Dictionary(Of String, VerifyColumnItem)

        'Constructor
        Public Sub New()
            Try
                Columns = New Dictionary(Of String, VerifyColumnItem)
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        Public Sub AddColumn(ByVal ColumnName As String, ByVal ColumnDisplayName As String, ByVal Width As Integer)
            Try
                ' The first definition for a name wins. For example, AddColumn("Qty", "Quantity",
                ' 80) followed by AddColumn("Qty", "Amount", 120) keeps "Quantity" and width 80.
                If Not Me.Columns.ContainsKey(ColumnName) Then
                    Dim NewColumnItem As New VerifyColumnItem
                    '   Tạo mới đối tượng định nghĩa cột cho View
                    NewColumnItem.ColumnDisplayName = ColumnDisplayName
                    NewColumnItem.ColumnName = ColumnName
                    NewColumnItem.Width = Width
                    '   Thêm cột vào tập hợp
                    Me.Columns.Add(ColumnName, NewColumnItem)
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        Public Sub OnJobListPrepare(ByVal Graph As DGraph)
            Try
                ' Nothing is written when the graph is Nothing or has no children yet.
                If Not Graph Is Nothing AndAlso Graph.Children.Count > 0 Then
                    ' The COLUMNS node is created even when no columns were added, which leaves an
                    ' empty COLUMNS node in the graph.
                    Dim colsNode As DNode = Graph.CreateChild("COLUMNS", False)
                    If Me.Columns.Count > 0 Then
                        ' Columns are written in the order the Dictionary enumerates its keys.
                        ' That type does not promise this order matches the order of the AddColumn
                        ' calls.
                        For Each key As String In Me.Columns.Keys
                            Dim ColumnItem As VerifyColumnItem = Me.Columns(key)
                            '   Xây dựng cây thông tin định nghĩa cột
                            Dim ColNode As DNode = colsNode.CreateChild("COLUMN", False)
                            ' Each COLUMN node carries the name and display name as attributes and
                            ' the width as the node's integer value.
                            ColNode.Attribute("Name") = ColumnItem.ColumnName
                            ColNode.Attribute("Display_Name") = ColumnItem.ColumnDisplayName
                            ColNode.SetValueInt(ColumnItem.Width)
                        Next
                    End If
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) _
                Then Throw New ApplicationException(ex.Message, ex) _
                Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End Try
        End Sub

        '//////// Thuộc tính: "App" ////////
        '   Ứng dụng ZendeLor
        Public Property App() As Zendelor.AddIn.DCore.Controller
            Get
                ' Reads and writes the shared AccPayGlobals.CoreApplication. Setting it through
                ' one instance changes what every other instance, and any other code that uses
                ' that global, sees.
                Return AccPayGlobals.CoreApplication
            End Get
            Set(ByVal Value As Zendelor.AddIn.DCore.Controller)
                AccPayGlobals.CoreApplication = Value
            End Set
        End Property

        '//////// Thuộc tính: "SystemLanguage" ////////
        '   Ngôn ngữ mặc định
        Public ReadOnly Property SystemLanguage() As String
            Get
                Try
                    ' Asks gSPCore on each read. The language is not cached.
                    Return AccPayGlobals.gSPCore.GetUILanguage()

                Catch ex As Exception
                    If IsNothing(ex.InnerException) _
                    Then Throw New ApplicationException(ex.Message, ex) _
                    Else Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Clears the column definitions only on the first call that has disposing True.
        ''' disposedValue is set even when disposing is False, so a later call with True does not
        ''' clear them either.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    ' Delete all properties & values in Collection
                    Me.Columns.Clear()
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            ' Tells the garbage collector that no finalization is needed for this object after an
            ' explicit Dispose.
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' A plain holder with public fields. It is nested and Private, so only this class creates
        ''' and reads it.
        ''' </summary>
        Private Class VerifyColumnItem

            Public ColumnName As String
            Public ColumnDisplayName As String
            Public Width As Integer
#Region " Constructor & Destructor "
            Public Sub New()
            End Sub

#End Region
        End Class
    End Class
End Namespace
