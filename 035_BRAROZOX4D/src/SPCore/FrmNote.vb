' Modal two-button dialog that CVerifyGUI.ShowNoteForm uses when the Verify message box is not
' available and more than one button label is given. The caller sets FormTitel, FormInformation,
' FormButtonOk and FormButtonCancel, calls ShowDialog, and then reads FormResult. FormResult can
' still be read after the dialog closes because m_result is a plain field. The Load handler seeds
' the result with True, and after that only the OK and Cancel click handlers change it.
Namespace SPCore
Friend Class FrmNote

#Region " ------------------------------ Variablen ------------------------------------ "

  ' Private Variablen
  Private m_result As Boolean

#End Region

#Region " ------------------------------ Properties Zugriff HMI ----------------------- "

  ' Propertys für den Zugriff auf das HMI vom Addin
  '
  ' Zugriff auf den Fenstertitel
  Friend Property FormTitel As String
    Get
      ' Each accessor in this class handles errors the same way. Any exception is rethrown as an
      ' ApplicationException that carries the original message and keeps the original as its inner
      ' exception. The stack trace is appended to the message only when the caught exception
      ' itself has an inner exception.
      Try
        Return Me.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Get
    Set(ByVal value As String)
      Try
        ' The title maps straight onto the form's own Text, so the caption passed to ShowNoteForm
        ' appears as the window title.
        Me.Text = value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Set
  End Property

  ' Zugriff auf den Informationstext
  Friend Property FormInformation As String
    Get
      Try
        ' Reads back from the TxtInfo control rather than from a separate field, so getter and
        ' setter always agree.
        Return Me.TxtInfo.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Get
    Set(ByVal value As String)
      Try
        Me.TxtInfo.Text = value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Set
  End Property

  ' Zugriff auf den Text des OK-Buttons
  Friend Property FormButtonOk As String
    Get
      Try
        Return Me.BtnOk.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Get
    Set(ByVal value As String)
      Try
        ' Setting the label changes only what the user sees; ShowNoteForm returns the string it
        ' passed in, not the text read back from this button.
        Me.BtnOk.Text = value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Set
  End Property

  ' Zugriff auf den Text des Abbrechen-Buttons
  Friend Property FormButtonCancel As String
    Get
      Try
        Return Me.BtnCancel.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Get
    Set(ByVal value As String)
      Try
        Me.BtnCancel.Text = value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Set
  End Property

  ' Rückgabe des Ergebnisses 
  Friend ReadOnly Property FormResult() As Boolean
    Get
      Try
        ' True stands for OK and False for Cancel, and ShowNoteForm maps this back to the matching
        ' label. Example: with labels Yes and No, clicking No leaves m_result False and the caller
        ' gets No.
        Return m_result
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New System.ApplicationException(ex.Message, ex)
        Else
          Throw New System.ApplicationException(ex.Message + vbCrLf + _
                                                ex.StackTrace, ex)
        End If
      Finally

      End Try
    End Get
  End Property

#End Region

#Region " ------------------------------ Button Ereignisse ---------------------------- "

  ' Schließt den Dialog
  Private Sub BtnOk_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles BtnOk.Click
    ' OK records True and then closes the dialog itself, which lets ShowDialog return in the
    ' caller.
    Try
      ' Rückgabe OK
      m_result = True
      ' Closing Formular
      Me.Close()
    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message + vbNewLine + _
                                              ex.StackTrace, ex)
      End If
    Finally

    End Try
  End Sub

#End Region

#Region " ------------------------------ Formular Ereignisse -------------------------- "

  ' Set ok as default
  Private Sub FrmNote_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
    ' Load runs once ShowDialog is called, after the caller has set the texts, and resets the
    ' result to True. A dialog closed without clicking either button, for instance from the title
    ' bar, therefore reports OK.
    Try

      ' Rückgabe OK
      m_result = True

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message + vbNewLine + _
                                              ex.StackTrace, ex)
      End If
    Finally

    End Try
  End Sub

  ''' <summary>
  ''' Cancel records False but, unlike the OK handler, does not call Close itself; the recorded
  ''' False is what ShowNoteForm turns into the cancel label.
  ''' </summary>
  Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
    Try
      ' Rückgabe BREAK
      m_result = False
    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New System.ApplicationException(ex.Message, ex)
      Else
        Throw New System.ApplicationException(ex.Message + vbNewLine + _
                                              ex.StackTrace, ex)
      End If
    Finally

    End Try
  End Sub

#End Region

End Class
End Namespace
