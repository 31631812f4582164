Namespace SPAP
Friend Class FrmSupport
    ''' <summary>
    ''' Index in intSupport.Log of the next event to copy. It counts every event already processed,
    ''' including ones the level filters dropped, so it is not the number of rows in DataGridLog.
    ''' </summary>
    Private mLogPosition As Integer
    ''' <summary>
    ''' Set for the length of a tick's copy loop, so a tick that starts before the previous one has
    ''' finished skips its work instead of copying the same events twice.
    ''' </summary>
    Private mAddingData As Boolean = False
    Private mBooster As CBoost
    ''' <summary>
    ''' Set once closing has started. FormClosing checks it so that SupportDialogClosing is not
    ''' repeated after the Exit menu or Deactivate has already run it; nothing here resets it to
    ''' False.
    ''' </summary>
    Private OnExit As Boolean = False

    ''' <summary>
    ''' Write-only. The stored object is used only when closing, to call HideSupportDialog, and may
    ''' be left unset, in which case that call is skipped.
    ''' </summary>
    Public WriteOnly Property Booster() As CBoost
        Set(value As CBoost)
            Try
                mBooster = value
            Catch ex As Exception

            End Try
        End Set
    End Property

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Try
            SupportDialogClosing()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub FrmSupport_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub FrmSupport_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        Try
            ' Reload runs before the timer is enabled, so the static views are filled before log
            ' polling begins.
            Reload()
            TimerEvents.Enabled = True
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the configuration grid, the batch grid, the exception tree and the system tree in
    ''' that order. Each step clears its control first, so calling this again replaces the contents
    ''' rather than appending; DataGridLog is not touched.
    ''' </summary>
    Public Sub Reload()
        Try
            CreateConfig()
            CreateBatch()
            CreateExceptions()
            CreateSystemInfo()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub CreateConfig()
        Try
            DataGridConfig.Rows.Clear()
            For Each Item In intSupport.Config.SelectItems
                AddDataIntoGrid(DataGridConfig, Item)
            Next
            ' The error text from Config is shown after its rows have been listed.
            TxtError.Text = intSupport.Config.ReturnError
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub CreateBatch()
        Try
            DataGridViewBatch.Rows.Clear()
            For Each Item In intSupport.Batch.SelectItems
                AddDataIntoGrid(DataGridViewBatch, Item)
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub CreateExceptions()
        Try
            ' Each exception becomes one top-level node labelled with its timestamp, holding the
            ' exception text as its single child; node order follows the enumeration order of the
            ' dictionary's keys.
            Dim Exceptions As Dictionary(Of Integer, SExceptionStructure) = intSupport.GetExceptions
            TreeViewExceptions.Nodes.Clear()
            For Each Key As Integer In Exceptions.Keys
                Dim CurrentItem As SExceptionStructure = Exceptions(Key)
                Dim NewParentNode As TreeNode = TreeViewExceptions.Nodes.Add(CurrentItem.TimeStamp)
                NewParentNode.Nodes.Add(CurrentItem.Exception)
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub CreateSystemInfo()
        Try
            Dim ParentNodeList As Dictionary(Of String, List(Of String))
            TreeViewSystem.Nodes.Clear()
            ParentNodeList = intSupport.GetSystemInformation
            ' Each key becomes a top-level node and each string in its list a child, in list
            ' order; a key with an empty list gives a parent with no children.
            For Each ParentNode As String In ParentNodeList.Keys
                Dim NewParentNode As TreeNode = TreeViewSystem.Nodes.Add(ParentNode)
                Dim ChildNodeList As List(Of String) = ParentNodeList(ParentNode)
                For CurrentChildNode As Integer = 0 To ChildNodeList.Count - 1
                    NewParentNode.Nodes.Add(ChildNodeList(CurrentChildNode))
                Next
            Next
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a ten-cell configuration row and returns the index that Rows.Add gives it.
    ''' </summary>
    Private Function AddDataIntoGrid(Grid As DataGridView, Item As CSupportConfigItem) As Integer
        Try
            Dim RowNumber As Integer = -1
            Dim RowValues(9) As Object
            RowValues(0) = Item.TimeStamp
            RowValues(1) = Item.Key
            If Item.StoredInConfig = True Then
                RowValues(2) = "TRUE"
            Else
                RowValues(2) = "FALSE"
            End If
            ' Column 3 marks values that differ from their default, e.g. a default of "5" with a
            ' configured "7" gives "TRUE", and equal values give "FALSE".
            If Item.DefaultValue <> Item.ConfigValue Then
                RowValues(3) = "TRUE"
            Else
                RowValues(3) = "FALSE"
            End If
            RowValues(4) = Item.DefaultValue
            RowValues(5) = Item.ConfigValue
            RowValues(6) = Item.RequestType
            RowValues(7) = Item.StoredType
            RowValues(8) = Item.Comment
            RowValues(9) = Item.TargetSystem
            RowNumber = Grid.Rows.Add(RowValues)
            Return RowNumber
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Function AddDataIntoGrid(Grid As DataGridView, Item As CSupportBatchItem) As Integer
        Try
            Dim RowNumber As Integer = -1
            ' VB array bounds are inclusive, so this array has six slots; only slots 0 to 4 are
            ' filled and the last one stays Nothing.
            Dim RowValues(5) As Object
            RowValues(0) = Item.TimeStamp
            RowValues(1) = Item.Key
            RowValues(2) = Item.CurrentValue
            RowValues(3) = Item.DefaultValue
            RowValues(4) = Item.PropertyValue
            RowNumber = Grid.Rows.Add(RowValues)
            Return RowNumber
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Sub ReloadToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ReloadToolStripMenuItem.Click
        Try
            Reload()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Clears the shared log and the grid together and rewinds the position to 0, so the next tick
    ''' starts from events added after the reset.
    ''' </summary>
    Private Sub ResetToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ResetToolStripMenuItem.Click
        Try
            intSupport.Log.Clear()
            DataGridLog.Rows.Clear()
            mLogPosition = 0
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub TimerEvents_Tick(sender As System.Object, e As System.EventArgs) Handles TimerEvents.Tick
        Try
            If mAddingData = False Then
                mAddingData = True
                ' The log holds fewer events than have been processed, for example because it was
                ' cleared elsewhere. The grid is emptied and the position rewound, e.g. position
                ' 50 with a count of 3 becomes position 0, and this tick adds nothing; the next
                ' tick copies all 3.
                If mLogPosition > intSupport.Log.Count Then
                    DataGridLog.Rows.Clear()
                    mLogPosition = 0
                ElseIf mLogPosition < intSupport.Log.Count Then
                    ' Past 10000 events the whole log is cleared along with the grid. The loop
                    ' below then sees a count of 0, so e.g. position 9990 with a count of 10005
                    ' ends with no rows and none of the 15 newer events shown.
                    If intSupport.Log.Count > 10000 Then
                        intSupport.Log.Clear()
                        DataGridLog.Rows.Clear()
                        mLogPosition = 0
                    End If
                    ' Count is read again on each pass, so events appended while the loop runs are
                    ' copied in the same tick.
                    Do While mLogPosition < intSupport.Log.Count
                        AddDataIntoGrid(DataGridLog, intSupport.Log.GetEvent(mLogPosition))
                        ' The position advances even when the level filter rejected the event, so
                        ' a rejected event is not looked at again when its menu item is later
                        ' checked.
                        mLogPosition += 1
                    Loop
                End If
                mAddingData = False
            End If
        Catch ex As Exception
            ' The guard is cleared before rethrowing so that one failed tick does not block all
            ' later ticks.
            mAddingData = False
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds a seven-cell log row and adds it only if the menu item for the event's type is
    ''' checked; otherwise it returns -1 and adds nothing.
    ''' </summary>
    Private Function AddDataIntoGrid(Grid As DataGridView, Item As sSupportLogEvent) As Integer
        Try
            Dim RowNumber As Integer = -1
            Dim RowValues(6) As Object
            RowValues(0) = Item.TimeStamp
            ' Columns 1 to 3 hold exactly one "TRUE": column 1 for a source of "Ctx_App", column 2
            ' for "Booster", and column 3 for any other source.
            Select Case Item.Source
                Case "Ctx_App"
                    RowValues(1) = "TRUE"
                    RowValues(2) = "FALSE"
                    RowValues(3) = "FALSE"
                Case "Booster"
                    RowValues(1) = "FALSE"
                    RowValues(2) = "TRUE"
                    RowValues(3) = "FALSE"
                Case Else
                    RowValues(1) = "FALSE"
                    RowValues(2) = "FALSE"
                    RowValues(3) = "TRUE"
            End Select
            RowValues(4) = Item.Type.ToString
            RowValues(5) = Item.FunctionName
            RowValues(6) = Item.Message
            ' A type passes only when its own menu item is checked, e.g. a DebugEvent with Debug
            ' unchecked returns -1; a type outside these four always returns -1.
            If (Item.Type = SupportLogEventType.ErrorEvent And ErrorsToolStripMenuItem.Checked = True) Then
                RowNumber = Grid.Rows.Add(RowValues)
                Return RowNumber
            ElseIf (Item.Type = SupportLogEventType.DebugEvent And DebugToolStripMenuItem.Checked = True) Then
                RowNumber = Grid.Rows.Add(RowValues)
                Return RowNumber
            ElseIf (Item.Type = SupportLogEventType.InfoEvent And InfosToolStripMenuItem.Checked = True) Then
                RowNumber = Grid.Rows.Add(RowValues)
                Return RowNumber
            ElseIf (Item.Type = SupportLogEventType.NoiseEvent And NoiseToolStripMenuItem.Checked = True) Then
                RowNumber = Grid.Rows.Add(RowValues)
                Return RowNumber
            Else
                Return -1
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Private Sub ErrorsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ErrorsToolStripMenuItem.Click
        Try
            ' Toggling changes only which future events are added; rows already in the grid stay.
            ErrorsToolStripMenuItem.Checked = Not ErrorsToolStripMenuItem.Checked
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub DebugToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DebugToolStripMenuItem.Click
        Try
            DebugToolStripMenuItem.Checked = Not DebugToolStripMenuItem.Checked
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub InfosToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InfosToolStripMenuItem.Click
        Try
            InfosToolStripMenuItem.Checked = Not InfosToolStripMenuItem.Checked
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub NoiseToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles NoiseToolStripMenuItem.Click
        Try
            NoiseToolStripMenuItem.Checked = Not NoiseToolStripMenuItem.Checked
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub FrmSupport_Deactivate(sender As Object, e As System.EventArgs) Handles Me.Deactivate
        Try
            ' Deactivate also fires when focus simply moves elsewhere, so the close path runs only
            ' if the form is already invisible.
            If Me.Visible = False Then SupportDialogClosing()
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub SupportDialogClosing()
        Try
            ' The timer is stopped first so that no tick adds rows to the hidden form, and OnExit
            ' is set before the Booster is told, so that any FormClosing that follows skips this
            ' method.
            TimerEvents.Enabled = False
            Me.Visible = False
            OnExit = True
            If IsNothing(mBooster) Then
            Else
                mBooster.HideSupportDialog()
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Private Sub FrmSupport_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Closing is not cancelled here; after the close path runs once, the form goes on
            ' closing.
            If OnExit = False Then
                OnExit = True
                SupportDialogClosing()
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
End Class
End Namespace
