Imports Zendelor.AddIn.Verify

Namespace SPCore
Public Class CVerifyGUI

  ''' <summary>
  ''' Values are passed to the client enum by number through Enum.ToObject, so Warning (2) becomes
  ''' the client constant with value 2; reordering these changes what the client shows.
  ''' </summary>
  Public Enum EVerifyMessageBoxOptions
    None
    Information
    Warning
    [Error]
    Question
  End Enum

#Region " -------------------------------- MsgBox ---------------------------------"

  ' Displays a message in a dialog box, waits for the user to click a button, and returns a String indicating which button the user clicked.
  Public Shared Function MsgBox(ByVal VerifyCore As VerifyCore, _
                                ByVal text As String, _
                                ByVal caption As String) As String
    ' The native path always shows an Information box with a single OK button and returns the
    ' MsgBoxResult name, for example "Ok".
    If Not IsVerifyWithMsgBox(VerifyCore) Then Return Interaction.MsgBox(text, MsgBoxStyle.Information, caption).ToString
    Return VerifyMsgBox(VerifyCore, text, caption)
  End Function

  ' Displays a message in a dialog box, waits for the user to click a button
  Public Shared Function MsgBox(ByVal VerifyCore As VerifyCore, _
                                ByVal text As String, _
                                ByVal caption As String, _
                                ByVal buttons() As String, _
                                ByVal options As EVerifyMessageBoxOptions) As String
    ' Init return value.
    Dim result As String = String.Empty

    ' Check Verify-Version and show the MessageBox (native or with FrmNote).
    If Not IsVerifyWithMsgBox(VerifyCore) Then
      ' The buttons array must not be Nothing. With zero buttons nothing is shown and an empty
      ' string is returned. With one button the native box returns "Ok" rather than buttons(0).
      If buttons.Length = 1 Then
        result = Interaction.MsgBox(text, MsgBoxStyle.Information, caption).ToString()
      ElseIf buttons.Length > 1 Then
        ' Only the first two entries are used: buttons(0) labels the OK button and buttons(1) the
        ' cancel button, and the clicked label is returned.
        result = ShowNoteForm(text, buttons(0), buttons(1), caption)
      End If
    Else
      ' Show Verify Messagebox.
      result = VerifyMsgBox(VerifyCore, text, caption, buttons, options)
    End If

    ' Return the clicked button.
    Return result
  End Function

#End Region

#Region " -------------------------------- InputBox ---------------------------------"

  ' Displays a prompt in a dialog box, waits for the user to input text, and returns a String containing the contents of the text box.
  Public Shared Function InputBox(ByVal VerifyCore As VerifyCore, _
                                  ByVal text As String, _
                                  ByVal caption As String, _
                                  Optional ByVal defaultResponse As String = "") As String
    Dim result As String = String.Empty
    If Not IsVerifyWithMsgBox(VerifyCore) Then
      ' Passing -1 for both positions centres the box; Cancel returns an empty string.
      result = Microsoft.VisualBasic.InputBox(text, caption, defaultResponse, -1, -1)
    Else
      result = VerifyInputBox(VerifyCore, text, caption, defaultResponse)
    End If

    Return result
  End Function

#End Region

#Region " -------------------------------- MsgBox privat ---------------------------------"

  ''' <summary>
  ''' The lookup matches exact parameter types; if no such overload exists, no dialog appears and an
  ''' empty string is returned.
  ''' </summary>
  Private Shared Function VerifyMsgBox(ByVal VerifyCore As VerifyCore, _
                                       ByVal text As String, _
                                       ByVal caption As String) As String
    Dim result As String = String.Empty

    ' prüft, ob die VERIFY-Funktionalität verstanden wird
    Dim type As Type = VerifyCore.GetType
    Dim methode As System.Reflection.MethodInfo = _
      type.GetMethod("ShowMessageBox", _
      New Type() {GetType(String), _
                  GetType(String)})
    If Not methode Is Nothing Then

      result = methode.Invoke(VerifyCore, _
                     New Object() {text, _
                                   caption}).ToString
    End If

    Return result
  End Function

  Private Shared Function VerifyMsgBox(ByVal VerifyCore As VerifyCore, _
                                       ByVal text As String, _
                                       ByVal caption As String, _
                                       ByVal options As EVerifyMessageBoxOptions) As String
    Dim result As String = String.Empty

    '
    ' Holt sich die VERIFY-Funktionalität
    '
    ' Ermittelt die Assembly, die zum Verify Objekt gehört.
    Dim type As Type = VerifyCore.GetType
    Dim ass As Reflection.Assembly = Reflection.Assembly.GetAssembly(type)
    ' The client enum is resolved by its full name in the assembly that defines the runtime type
    ' of VerifyCore, so the signature below matches that client's own type.
    Dim EMessageBoxOptionsType As Type = ass.GetType("Zendelor.AddIn.Verify.EMessageBoxOptions")

    '
    ' Ruft die Funktion auf.
    '
    Dim methode As System.Reflection.MethodInfo = _
      type.GetMethod("ShowMessageBox", _
      New Type() {GetType(String), _
                  GetType(String), _
                  EMessageBoxOptionsType})
    If Not methode Is Nothing Then

      ' sucht die entsprechende Enum-Konstante
      result = methode.Invoke(VerifyCore, _
                     New Object() {text, _
                                   caption, _
                                   [Enum].ToObject(EMessageBoxOptionsType, CInt(options))}).ToString
    End If

    Return result
  End Function

  ''' <summary>
  ''' IsVerifyWithMsgBox checks only the two-string overload, so this four-parameter overload can
  ''' still be absent; in that case no dialog appears and an empty string is returned.
  ''' </summary>
  Private Shared Function VerifyMsgBox(ByVal VerifyCore As VerifyCore, _
                                       ByVal text As String, _
                                       ByVal caption As String, _
                                       ByVal buttons() As String, _
                                       ByVal options As EVerifyMessageBoxOptions) As String
    Dim result As String = String.Empty

    '
    ' Holt sich die VERIFY-Funktionalität
    '
    ' Ermittelt die Assembly, die zum Verify Objekt gehört.
    Dim type As Type = VerifyCore.GetType
    Dim ass As Reflection.Assembly = Reflection.Assembly.GetAssembly(type)
    ' Resolved by full name in the client's assembly, so the parameter type matches that client's
    ' enum exactly.
    Dim EMessageBoxOptionsType As Type = ass.GetType("Zendelor.AddIn.Verify.EMessageBoxOptions")

    '
    ' Ruft die Funktion auf.
    '
    Dim methode As System.Reflection.MethodInfo = _
      type.GetMethod("ShowMessageBox", _
      New Type() {GetType(String), _
                  GetType(String), _
                  GetType(String()), _
                  EMessageBoxOptionsType})
    If Not methode Is Nothing Then
      ' sucht die entsprechende Enum-Konstante
      result = methode.Invoke(VerifyCore, _
                     New Object() {text, _
                                   caption, _
                                   buttons, _
                                   [Enum].ToObject(EMessageBoxOptionsType, CInt(options))}).ToString
    End If

    Return result
  End Function

#End Region

#Region " -------------------------------- InputBox privat ---------------------------------"

  ''' <summary>
  ''' Callers gate on ShowMessageBox, not ShowInputBox; if ShowInputBox is absent, the user is not
  ''' prompted and an empty string is returned.
  ''' </summary>
  Private Shared Function VerifyInputBox(ByVal VerifyCore As VerifyCore, _
                                         ByVal text As String, _
                                         ByVal caption As String, _
                                         ByVal defaultResponse As String) As String
    Dim result As String = String.Empty

    ' prüft, ob die VERIFY-Funktionalität verstanden wird
    Dim type As Type = VerifyCore.GetType
    Dim methode As System.Reflection.MethodInfo = _
                 type.GetMethod("ShowInputBox", _
                                New Type() {GetType(String), _
                                            GetType(String), _
                                            GetType(String)})
    If Not methode Is Nothing Then
      ' Aufruf des Dialoges
      result = methode.Invoke(VerifyCore, _
                              New Object() {text, _
                                            caption, _
                                            defaultResponse}).ToString
    End If

    Return result
  End Function

#End Region

#Region " -------------------------------- private ---------------------------------"

  ' Zeigt den FrmNote Dialog und gibt den Text des gedrückten Buttons zurück
  Private Shared Function ShowNoteForm(ByVal text As String, _
                                     ByVal buttonOKText As String, _
                                     ByVal buttonCancelText As String, _
                                     ByVal caption As String) As String
    ' Initiiere mit Rückgabe OK.
    Dim fResult As Boolean = True
    ' Any error while building or showing the form is dropped, and fResult stays True, so the OK
    ' text is returned.
    Try
      ' Temporär Dialog erzeugen und anzeigen
      Using frm As New FrmNote
        ' Informationen setzen
        frm.FormTitel = caption
        frm.FormInformation = text
        ' Butten Eigenschaften
        frm.FormButtonOk = buttonOKText
        frm.FormButtonCancel = buttonCancelText
        ' Dialog anzeigen
        frm.ShowDialog()
        ' Ergebnis einlesen
        fResult = frm.FormResult
      End Using
    Catch ex As Exception

    Finally

    End Try

    ' Rückgabe wenn OK gedrückt wurde den OK Text
    If fResult Then
      Return buttonOKText
      ' Rückgabe wenn Abbrechen gedrückt wurde den Break Text
    Else
      Return buttonCancelText
    End If
  End Function

  Public Shared Function IsNativeVerify(ByVal VerifyCore As VerifyCore) As Boolean
    ' Prüfe welche Verify Version vorliegt
    If Not IsAtLeastVerifyVersion(VerifyCore, 3, 0, 26, 150) Then Return True

    ' Prüfe ob WebVerify verwendet wird.
    Dim type As Type = VerifyCore.GetType
    Dim proIsWebVerify As System.Reflection.PropertyInfo = type.GetProperty("IsWebVerify")

    ' Default Wert erzeugen (es wird Verify verwendet).
    Dim fIsWebVerify As Boolean = True

    ' Wenn WebVerify verwendet wird den Default Wert überschreiben.
    If proIsWebVerify IsNot Nothing Then
      ' The property value is negated, so True here means the client is not the web variant.
      fIsWebVerify = Not CBool(proIsWebVerify.GetValue(VerifyCore, Nothing))
    End If

    Return fIsWebVerify
  End Function

  ''' <summary>
  ''' Both the version check and the exact two-string ShowMessageBox overload must pass.
  ''' </summary>
  Private Shared Function IsVerifyWithMsgBox(ByVal VerifyCore As VerifyCore) As Boolean
    ' prüft, ob die VERIFY-Funktionalität verstanden wird
    If Not IsAtLeastVerifyVersion(VerifyCore, 3, 0, 26, 150) Then Return False

    Dim type As Type = VerifyCore.GetType
    Dim methode As System.Reflection.MethodInfo = _
      type.GetMethod("ShowMessageBox", _
      New Type() {GetType(String), _
                  GetType(String)})

    Return Not methode Is Nothing
  End Function

  Public Shared Function IsAtLeastVerifyVersion(ByVal VerifyCore As VerifyCore, ByVal major As Integer, ByVal minor As Integer, ByVal mini As Integer, ByVal build As Integer) As Boolean
    Try
      IsAtLeastVerifyVersion = False

      If IsNothing(VerifyCore) Then Exit Function

      Dim sVersion() As String = Split(VerifyCore.Version, ".")

      If CLng(sVersion(0)) > major Then
        IsAtLeastVerifyVersion = True
        Exit Function
      ElseIf CLng(sVersion(0)) = major Then

        If CLng(sVersion(1)) > minor Then
          IsAtLeastVerifyVersion = True
          Exit Function
        ElseIf CLng(sVersion(1)) = minor Then
          If CLng(sVersion(2)) > mini Then
            IsAtLeastVerifyVersion = True
            Exit Function
          ElseIf CLng(sVersion(2)) = mini Then
            If CLng(sVersion(3)) >= build Then
              IsAtLeastVerifyVersion = True
              Exit Function
            End If

          End If

        End If

      End If

      IsAtLeastVerifyVersion = False

    Catch ex As Exception
      ' Every error is rethrown wrapped; the stack trace goes into the message only when the
      ' original has an inner exception.
      If IsNothing(ex.InnerException) Then
        Throw New ApplicationException(ex.Message, ex)
      Else
        Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
      End If
    End Try
  End Function

#End Region

End Class
End Namespace
