Imports BRAROZO.X4D
Imports Zendelor.AddIn.DCore

Namespace Global.BRAROZO.ALRITO.SPAP
  ''' <summary>
  ''' Per-document state: remembers whether the training question was already asked for the current
  ''' document.
  ''' </summary>
  Class CDocumentState
    ''' <summary>
    ''' Id of the document last passed to EnterNewDoc, compared with each incoming document's Id to
    ''' detect a switch.
    ''' </summary>
    Private DocId As String
    Private _TrainingExists_Asked As Boolean

    Public Sub New()
      Try
        DocId = ""
        _TrainingExists_Asked = False
      Catch ex As Exception
        ' Every catch block here wraps the error in an ApplicationException that keeps the
        ' original as inner exception; the stack trace is added to the message only when the
        ' caught exception itself has an inner exception.
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
        End If
      End Try
    End Sub

    ''' <summary>
    ''' Stays True until EnterNewDoc receives a document with a different Id, for example: enter A,
    ''' set True, enter A again keeps True, enter B resets False.
    ''' </summary>
    Property TrainingExists_Asked As Boolean
      Get
        Try
          Return _TrainingExists_Asked
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Get
      Set(value As Boolean)
        Try
          _TrainingExists_Asked = value
        Catch ex As Exception
          If IsNothing(ex.InnerException) Then
            Throw New ApplicationException(ex.Message, ex)
          Else
            Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
          End If
        End Try
      End Set
    End Property

    ''' <summary>
    ''' Document must not be Nothing.
    ''' </summary>
    Sub EnterNewDoc(ByVal Document As SuperDoc)
      Try
        ' Only a different Id clears the flag. Entering the same document again keeps it.
        If Document.Id <> DocId Then
          ' Storing the new Id before clearing the flag means later calls with this same document
          ' leave the caller's flag untouched.
          DocId = Document.Id
          _TrainingExists_Asked = False
          Exit Sub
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
