' A dialog for editing two instruction texts and a comment, with captions and labels the caller
' sets and a FormResult flag the caller reads once it closes. The caller fills the write-only and
' read-write properties before showing the form, then reads Text1, Text2, Comment and FormResult
' afterwards; each property passes straight through to a control, so nothing is cached. When a
' FrmRegExp has been supplied, through the second constructor or the FrmRE property, the Test
' button sends both instruction texts to that form, shows it modally and copies its values back.
' Each member catches any exception and rethrows it as an ApplicationException that wraps the
' original.
Namespace SPAP
Friend Class FrmBoost
    ''' <summary>
    ''' The test form stays Nothing when the parameterless constructor is used and FrmRE is never
    ''' set; the Shown handler then hides the Test button, and that keeps BtnTest_Click_1 from
    ''' running against Nothing.
    ''' </summary>
    Private mFrmRE As FrmRegExp = Nothing
    ''' <summary>
    ''' This starts True and only the Cancel button sets it False, so closing the window by any
    ''' other means reports True unless Cancel was clicked first.
    ''' </summary>
    Private m_result As Boolean = True

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Try
            InitializeComponent()
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Catch ex As Exception
            ' The caught exception becomes the inner exception of the new one. Its stack trace is
            ' added to the message only when it already wraps an inner exception, for example one
            ' that has passed through this pattern once before.
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The test form is stored only after InitializeComponent succeeds, so a failed designer setup
    ''' leaves mFrmRE unset while the exception is rethrown.
    ''' </summary>
    Public Sub New(ByVal FrmRE As FrmRegExp)

        ' Dieser Aufruf ist für den Designer erforderlich.
        Try
            InitializeComponent()
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            mFrmRE = FrmRE
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This gives True after OK, False after Cancel, and it holds whichever of the two buttons was
    ''' clicked last.
    ''' </summary>
    Friend ReadOnly Property FormResult() As Boolean
        Get
            Try
                Return m_result
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
    End Property
    Friend WriteOnly Property ButtonTextOk() As String
        Set(ByVal Value As String)
            Try
                BtnOk.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    Friend WriteOnly Property ButtonTextCancel() As String
        Set(ByVal Value As String)
            Try
                BtnCancel.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    Friend WriteOnly Property ButtonTextTest() As String
        Set(ByVal Value As String)
            Try
                BtnTest.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' This sets the form's own Text, which is its window caption.
    ''' </summary>
    Friend WriteOnly Property Titel() As String
        Set(ByVal Value As String)
            Try
                Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    Friend WriteOnly Property Label1() As String
        Set(ByVal Value As String)
            Try
                Lbl1.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    Friend WriteOnly Property Label2() As String
        Set(ByVal Value As String)
            Try
                Lbl2.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' This reads and writes TextBoxInstruction1 directly, so once the dialog closes it also
    ''' returns any text that the test form copied back.
    ''' </summary>
    Friend Property Text1() As String
        Get
            Try
                Return TextBoxInstruction1.Text
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                TextBoxInstruction1.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    Friend Property Text2() As String
        Get
            Try
                Return TextBoxInstruction2.Text
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                TextBoxInstruction2.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The comment box goes through the same direct control access as the instruction texts and is
    ''' never sent to the test form.
    ''' </summary>
    Friend Property Comment() As String
        Get
            Try
                Return TextBoxComment.Text
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                TextBoxComment.Text = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' This is the other way to attach the test form. It has to be set before the form is first
    ''' shown, because the Test button's visibility is decided only in the Shown handler.
    ''' </summary>
    Friend WriteOnly Property FrmRE() As FrmRegExp
        Set(ByVal Value As FrmRegExp)
            Try
                mFrmRE = Value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Only the second label and text box are hidden. Text2 can still be read and written, and the
    ''' Test button still sends TextBoxInstruction2's content to the test form.
    ''' </summary>
    Friend Sub HideSet2()
        Try
            Lbl2.Visible = False
            TextBoxInstruction2.Visible = False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Shown is raised once, on first display. So a FrmRE assigned later does not bring a hidden
    ''' Test button back, and clearing it later does not hide the button.
    ''' </summary>
    Private Sub FrmBoost_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            If mFrmRE Is Nothing Then
                BtnTest.Visible = False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' mFrmRE is not Nothing here, because the button is hidden at Shown when it is. IsSubWindow is
    ''' set True on every click before the modal call.
    ''' </summary>
    Private Sub BtnTest_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnTest.Click
        Try
            mFrmRE.Instruction1 = TextBoxInstruction1.Text
            mFrmRE.Instruction2 = TextBoxInstruction2.Text
            mFrmRE.IsSubWindow = True
            Dim res As DialogResult = mFrmRE.ShowDialog()
            ' Both texts are copied back no matter which DialogResult the test form returned, so
            ' whatever its Instruction1 and Instruction2 hold after closing replaces the current
            ' text.
            TextBoxInstruction1.Text = mFrmRE.Instruction1
            TextBoxInstruction2.Text = mFrmRE.Instruction2
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & ControlChars.NewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' This handler only clears the flag and does not call Close as BtnOk_Click does.
    ''' </summary>
    Private Sub BtnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        m_result = False
    End Sub
    ''' <summary>
    ''' Setting True here also undoes an earlier Cancel click whose dialog stayed open, and only
    ''' then does the form close.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        Me.m_result = True
        Me.Close()
    End Sub

End Class
End Namespace
