' A Windows Forms dialog for editing two instruction strings, a content sample and a comment, and
' for trying the instructions against the sample. The Values property moves those four texts
' between the text boxes and a CFrmREData object. The test buttons pass the current box contents
' to shared routines and show what comes back in TxtResult, each with its own prefix. Result must
' be set before either calculate button is used, because m_Result is handed to
' CalculateAndTransfer. IsSubWindow decides whether OK hides or closes the form.
#Region " Option Statements "
#End Region

#Region " Imports [Optional] "
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DRID
#End Region

Namespace SPAP
Friend Class FrmRegExp
    Inherits System.Windows.Forms.Form

#Region " Enumerations [Optional] "
#End Region

#Region " Constants [Optional] "
#End Region

#Region " Type Declarations [Optional] "
#End Region

#Region " Structure Declarations [Optional] "
#End Region

#Region " Event Argument Classes [Optional] "
#End Region

#Region " WinTypes [Optional] "
#End Region

#Region " API's [Optional] "
#End Region

#Region " Fields "

  ''' <summary>
  ''' Stays Nothing until the Result property is set; the calculate buttons pass it to
  ''' CalculateAndTransfer.
  ''' </summary>
  Private m_Result As RID = Nothing
  Private m_currentRegion As Field
  ''' <summary>
  ''' False by default, so OK closes the form unless the caller sets IsSubWindow to True first.
  ''' </summary>
  Private m_subwindow As Boolean = False

#End Region

#Region " Properties "

  Friend WriteOnly Property IsSubWindow() As Boolean
    Set(ByVal Value As Boolean)
      ' Each member uses the same handler. An exception with no inner exception is rethrown as an
      ' ApplicationException with its message. Otherwise the stack trace is appended to the
      ' message on a new line, and the original is kept as the inner exception.
      Try
        m_subwindow = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Write-only, so the form never hands the object back; it only stores the reference for the
  ''' calculate buttons.
  ''' </summary>
  Friend WriteOnly Property Result() As RID
    Set(ByVal Value As RID)
      Try
        m_Result = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property

  Friend WriteOnly Property CurrentRegion() As Field
    Set(ByVal Value As Field)
      Try
        m_currentRegion = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Get builds a new CFrmREData on every call, so changing the returned object does not change the
  ''' form. Set copies the four fields back into the text boxes; a Nothing value fails on the first
  ''' field and surfaces as an ApplicationException.
  ''' </summary>
  Friend Property Values() As CFrmREData
    Get
      Try
        Dim result As New CFrmREData

        result.FrmValueComment = Me.Comment
        result.FrmValueContent = Me.Content
        ' FrmValueRE1 maps to TxtRE and FrmValueRE2 to TxtRE2; Set uses the same mapping, so a Get
        ' followed by a Set round-trips unchanged.
        result.FrmValueRE1 = Me.Instruction1
        result.FrmValueRE2 = Me.Instruction2

        Return result
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Get
    Set(ByVal Value As CFrmREData)
      Try
        Me.Comment = Value.FrmValueComment
        Me.Content = Value.FrmValueContent
        Me.Instruction1 = Value.FrmValueRE1
        Me.Instruction2 = Value.FrmValueRE2
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Backed by TxtRE, which every test button passes as its expression text.
  ''' </summary>
  Friend Property Instruction1() As String
    Get
      Try
        Return TxtRE.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Get
    Set(ByVal Value As String)
      Try
        TxtRE.Text = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Backed by TxtRE2, which only the piped test reads.
  ''' </summary>
  Friend Property Instruction2() As String
    Get
      Try
        Return TxtRE2.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Get
    Set(ByVal Value As String)
      Try
        TxtRE2.Text = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property


  Friend Property Content() As String
    Get
      Try
        Return TxtContent.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Get
    Set(ByVal Value As String)
      Try
        TxtContent.Text = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property

  Friend Property Comment() As String
    Get
      Try
        Return TxtComment.Text
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Get
    Set(ByVal Value As String)
      Try
        TxtComment.Text = Value
      Catch ex As Exception
        If IsNothing(ex.InnerException) Then
          Throw New ApplicationException(ex.Message, ex)
        Else
          Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
        End If
      End Try
    End Set
  End Property


#End Region

#Region " Methods "

#Region " Testhilfen "

  ''' <summary>
  ''' TxtResult.Text is cleared and then passed as an argument. If the callee's parameter is ByRef,
  ''' VB copies the value back into the text box after the call, and that is what gets prefixed.
  ''' </summary>
  Private Sub BtnMatch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnMatch.Click
    Try
      TxtResult.Text = ""
      Dim sFinalValue As String = ""

      If e_ProcessValueByFormatExp(TxtRE.Text, TxtContent.Text, TxtResult.Text, True, TxtComment.Text, False, sFinalValue) Then
        TxtResult.Text = "Matched: " + TxtResult.Text
      Else
        ' On failure, a non-empty sFinalValue replaces the result text. For example, sFinalValue
        ' "" with TxtResult "abc" shows "No Match: abc", while sFinalValue "x" shows "No Match:
        ' x".
        TxtResult.Text = "No Match: " + If(sFinalValue = "", TxtResult.Text, sFinalValue)
      End If

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Differs from Find2_Click only in passing False as the fourth argument, so the two buttons
  ''' compare the effect of that flag on the same inputs.
  ''' </summary>
  Private Sub BtnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnFind1.Click
    Try
      TxtResult.Text = ""

      e_SearchRegExp(TxtRE.Text, TxtContent.Text, TxtResult.Text, False, TxtComment.Text)
      TxtResult.Text = "SearchRE = " + TxtResult.Text
    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Same as BtnFind_Click but with True as the fourth argument.
  ''' </summary>
  Private Sub Find2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFind2.Click
    Try
      TxtResult.Text = ""

      e_SearchRegExp(TxtRE.Text, TxtContent.Text, TxtResult.Text, True, TxtComment.Text)
      TxtResult.Text = "SearchRE = " + TxtResult.Text
    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Passes False as the fourth argument, while BtnSubRE4_Click passes True; both pass False as the
  ''' sixth.
  ''' </summary>
  Private Sub BtnSubRE3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubRE3.Click
    Try
      TxtResult.Text = ""
      Dim sFinalValue As String = ""

      ' Both branches write the same prefix, so the Boolean result does not change what is
      ' displayed; only the text left in TxtResult does.
      If e_ProcessValueByFormatExp(TxtRE.Text, TxtContent.Text, TxtResult.Text, False, TxtComment.Text, False, sFinalValue) Then
        TxtResult.Text = "SubRE: " + TxtResult.Text
      Else
        TxtResult.Text = "SubRE: " + TxtResult.Text
      End If

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  Private Sub BtnSubRE4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSubRE4.Click
    Try
      TxtResult.Text = ""
      Dim sFinalValue As String = ""

      ' Uses the same arguments as BtnMatch_Click, but it shows the raw result under one prefix
      ' and never uses sFinalValue.
      If e_ProcessValueByFormatExp(TxtRE.Text, TxtContent.Text, TxtResult.Text, True, TxtComment.Text, False, sFinalValue) Then
        TxtResult.Text = "SubRE: " + TxtResult.Text
      Else
        TxtResult.Text = "SubRE: " + TxtResult.Text
      End If

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Unlike the other tests, TxtResult is not cleared first, so its current text goes in as the
  ''' second argument. The call also passes the fixed count 5, an empty string, and TxtRE2 as the
  ''' second expression.
  ''' </summary>
  Private Sub BtnPipedSubRE5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPipedSubRE5.Click
    Try
      If e_PipedSubReg(TxtContent.Text, TxtResult.Text, 5, TxtRE.Text, TxtComment.Text, "", TxtRE2.Text) Then
        TxtResult.Text = "Piped: " + TxtResult.Text
      Else
        TxtResult.Text = "Piped: " + TxtResult.Text
      End If

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  Private Sub BtnCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCalculate.Click
    Try
      Dim sReturnMessage As String = ""
      ' If Result was never set, m_Result is passed as Nothing. The fifth argument is False here
      ' and True in BtnCalculate9_Click, and both pass "0" as the seventh argument.
      If CalculateAndTransfer(m_Result, TxtContent.Text, TxtResult.Text, TxtRE.Text, False, TxtComment.Text, "0", sReturnMessage) Then
        TxtResult.Text = "Calculated: " + TxtResult.Text
      Else
        ' On failure, the callee's message replaces the result box entirely, with no prefix.
        TxtResult.Text = sReturnMessage
      End If

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

  Private Sub BtnCalculate9_Click(sender As System.Object, e As System.EventArgs) Handles BtnCalculate9.Click
    Try
      Dim sReturnMessage As String = ""
      ' On failure, nothing is written, so TxtResult keeps whatever the call left there, and
      ' sReturnMessage is discarded.
      If CalculateAndTransfer(m_Result, TxtContent.Text, TxtResult.Text, TxtRE.Text, True, TxtComment.Text, "0", sReturnMessage) Then
        TxtResult.Text = "Calculated: " + TxtResult.Text
      End If

    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

#End Region

  Private Sub ButtonOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonOk.Click
    Try
      ' As a subwindow, the form is only hidden, so its instance and text boxes stay available for
      ' the caller to read Values afterwards. Otherwise, Close ends the form.
      If m_subwindow Then
        Me.Hide()
      Else
        Me.Close()
      End If
    Catch ex As Exception
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message + Microsoft.VisualBasic.vbNewLine + ex.StackTrace, ex)
      End If
    End Try
  End Sub

#End Region

End Class
End Namespace
