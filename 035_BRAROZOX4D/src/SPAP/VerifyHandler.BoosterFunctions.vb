' Adds manual actions to the verification screen: calculating a field from a formula, storing
' regex or formula post-processing rules for a field, setting the clearing field, routing a
' document to a wait or supervisor queue, and learning, counting or deleting creditor
' dactylograms. The field handlers share one pattern: take the active control, act only when the
' current region is a field, show a dialog, write through gBooster, refresh the image view, and
' release the control in Finally. The boost dialogs all read and write the shared LastREValues, so
' the last expression entered carries over from one call to the next. Adding a dactylogram takes
' two calls, and the dactylogramStep1Active flag switches between them.
Imports Zendelor.AddIn.DLib.DataTypes
Imports Zendelor.AddIn.DLib.Lib
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.Verify
Imports Zendelor.AddIn.VerifyGUI
Imports BRAROZO.X4D.SPCore
Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP
Partial Class VerifyHandler

#Region "Verify Internal Calls: Dactylogram Creditor"

#End Region               'Dactylogram

#Region "Verify Internal Calls: RE and Booster"

    ''' <summary>
    ''' Works out a value from a formula the user enters and writes it into the current field. The
    ''' dialog starts with the field's current text. Only a successful calculation changes the
    ''' field, and the field is then revalidated.
    ''' </summary>
    Private Sub VerInt_FunctionCalculateCurrent(ByVal SuperDoc As SuperDoc, ByVal Result As RID)
        Dim katResult As Double
        Try
            ' When the control cannot be taken, nothing is done, but Finally still releases it and
            ' the image view is still updated.
            If CVerifyCorePointer.GetActiveControl Then


                Dim Field As Field = Nothing
                ' Only a plain field region is used; for any other region type Field stays Nothing
                ' and the handler does nothing.
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField

                End If
                If Not Field Is Nothing Then
                    Dim ReDialog As New CFrmREData
                    ReDialog.FrmValueRE1 = Field.Value.Text

                    If gBooster.ShowSimpleDialog(ReDialog, GetErrorPattern(313, "Zu berechnen"), GetErrorPattern(314, "Mathematische Formel"), Nothing, GetErrorPattern(233, "Die Berechnung kennt Punkt vor Strich Rechnung. Inhalte von Regionen können mit @RegionenName@ als Platzhalter geholt werden (Keine Tabellenregion)"), GetErrorPattern(243, "Ok"), GetErrorPattern(244, "Abbruch")) Then
                        Dim ErrorMsg = ""
                        ' Calculate returns False on failure and puts the reason in ErrorMsg.
                        ' katResult is only read on the success path, so its value after a failure
                        ' does not matter.
                        If gBooster.Calculate(Result, ReDialog.FrmValueRE1, katResult, ErrorMsg) Then
                            ' The Double is formatted for this field by name before it is stored,
                            ' so the text follows the field's own format and not the default
                            ' Double-to-string conversion.
                            Field.Value.Text = gSPCore.GetJalnevoFormatFromVariant(katResult, Field.Name)
                            ' Revalidation makes the validator see the new value at once, without
                            ' waiting for the user to edit the field again.
                            CoreApplication.Validator.RevalidateRegion(Field.ToRegion)
                        Else
                            ' ErrorMsg goes through GetErrorPattern with id 0, so the text is
                            ' shown as Calculate returned it.
                            ShowMessageBoxError(GetErrorPattern(0, ErrorMsg))
                        End If
                    End If
                End If
            End If
        Catch exc As Exception
            'Nothing we can do
        Finally
            ' Runs on every exit, including a swallowed exception, so the active control taken
            ' above is always given back.
            CVerifyCorePointer.ReleaseActiveControl()
        End Try
        ' Sits outside the Try, and the Catch swallows all exceptions, so the view is refreshed on
        ' every path.
        CVerifyCorePointer.ImageView.Update()
    End Sub


    ''' <summary>
    ''' Reclassifies the current document to the page type mapped as "Other", which takes it out of
    ''' normal invoice handling. A missing RID leaves the document as it is.
    ''' </summary>
    Private Sub VerInt_FunctionHandleNonInvoiceDoc(ByVal SuperDoc As SuperDoc, ByVal Result As RID)
        If (Result Is Nothing) Then
            Return
        End If

        ' The classification uses the verify component of the running application, not the
        ' SuperDoc argument.
        Dim Verify As Zendelor.AddIn.Verify.VerifyCore = CoreApplication.Component.ToVerify()
        Verify.ClassifyDocument(Globals.SPAP.FingerprintMapping.Other_BasePageType)
    End Sub

    ''' <summary>
    ''' Marks the document to be split out to TargetQueue, records who did it and when, and then
    ''' moves to the next document.
    ''' </summary>
    Private Sub VerInt_OnMarkDocSplitOut(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, ByVal TargetQueue As String)
        If SuperDoc Is Nothing Then
            Return
        End If

        ' These three user properties are set before anything else, so the split-out flag is in
        ' place even when no comment is recorded below.
        SuperDoc.UserProperty("SplitOut") = True
        ' A queue name of "QSupervisor" gives the tag "KeepTogetherInQSupervisor".
        SuperDoc.UserProperty("SplitTag") = "KeepTogetherIn" + TargetQueue
        SuperDoc.UserProperty("WFParam3") = TargetQueue
        Dim VerComment As CLanguageTransformer = Nothing

        Dim _Zeit As Date = Now()
        ' The timestamp becomes the third placeholder of the comment pattern.
        Dim _Text As String = _Zeit.ToString("yyyy-MM-dd HH:mm")

        ' The two wait queues are "Q" followed by the configured name. A TargetQueue of "Q" plus
        ' the gl_Env_Wait1 value matches the first test.
        If TargetQueue = "Q" + Globals.SPAP.Config.gl_Env_Wait1 Or TargetQueue = "Q" + Globals.SPAP.Config.gl_Env_Wait2 Then
            ' The arguments are joined with "|" in the same order as the placeholders 1, 2 and 3:
            ' user name, document id, timestamp.
            VerComment = GetErrorPattern(255, "1~S| hat Dokument |2~S| am |3~D| auf Wiederlage gelegt", gBooster.CurrentUserName & "|" & SuperDoc.Id & "|" & _Text)

        ElseIf (TargetQueue = "QSupervisor") Then
            VerComment = GetErrorPattern(257, "1~S| hat Dokument |2~S| am |3~D| für den Supervisor markiert", gBooster.CurrentUserName & "|" & SuperDoc.Id & "|" & _Text)
        End If

        ' For a queue that is neither a wait queue nor the supervisor queue, VerComment stays
        ' Nothing and no comment is stored.
        If Not VerComment Is Nothing Then
            ' When the pattern cannot be stored as the SPMsg document property, the resolved text
            ' is kept in the plain VerifyComment user property instead.
            If Not gBooster.PatternStore2DocProperty(SuperDoc, Result, "SPMsg", "SplitOutReason", VerComment) Then
                SuperDoc.UserProperty("VerifyComment") = VerComment.Text
                log_debug("VerInt_OnMarkDocSplitOut", VerComment.Text)
            End If
        End If

        ' Advances even when no comment was written, so marking always leaves the current
        ' document.
        CVerifyCorePointer.Navigator.NextDocument()
    End Sub

    ''' <summary>
    ''' Sets the clearing field and returns whether SetClearingField reported success. It returns
    ''' False when the control cannot be taken or when the user leaves the comment empty.
    ''' </summary>
    Private Function VerInt_ClearingAdd(ByVal MustApprove As Boolean, ByVal ShowEditComment As Boolean) As Boolean

        Dim TheMsg As String
        Dim clrRes As Boolean = False
        TheMsg = ""


        ' Clearing messages are turned off while the field is set and turned on again at the end.
        ' Any message from SetClearingField is shown once through VerInt_ShowBoostInformation.
        gBooster.ShowClearingInformation = False
        If CVerifyCorePointer.GetActiveControl() Then

            Dim ApproveField As Boolean = True

            If ShowEditComment Then
                ' The input box opens with an empty default, so a cancelled or empty entry both
                ' lead to no clearing field being set.
                Dim _Response As String = CVerifyGUI.InputBox(
                                        CVerifyCorePointer.VerifyCore,
                                        GetErrorPattern(252, "Der Kommentar wird als Text unter dem zu bestätigenden Feld angezeigt").Text,
                                        GetErrorPattern(251, "Kommentar zum Bestätigungsfeld").Text, "")

                If _Response <> "" Then
                    ' A field set with a comment is always flagged "1", whatever MustApprove says.
                    clrRes = gBooster.SetClearingField("1", _Response, TheMsg)
                End If
            Else                          'So wie bisher, ohne Kommentar
                If MustApprove Then 'clear field muss bestätigt werden (=1) 
                    clrRes = gBooster.SetClearingField("1", "", TheMsg)
                Else
                    ' When no approval is needed, the value "0" is stored together with the text
                    ' "Suppress".
                    clrRes = gBooster.SetClearingField("0", "Suppress", TheMsg)
                End If
            End If

            VerInt_ShowBoostInformation(TheMsg)
            CVerifyCorePointer.ImageView.Update()
            ' Here the release happens only inside the If, after the control was actually taken,
            ' and not in a Finally.
            CVerifyCorePointer.ReleaseActiveControl()

        End If

        gBooster.ShowClearingInformation = True
        Return clrRes
    End Function

    ''' <summary>
    ''' Trains the current region through VerInt_TrainField. The learning paths of the boost
    ''' handlers store their rule only when this returns True.
    ''' </summary>
    Private Function VerInt_TrainOnlyRegion() As Boolean
        Return VerInt_TrainField(True, True)
    End Function

    'Standardboost ohne Parameter
    Private Sub VerInt_BoostMasterFrmRE()

        Dim TheMsg As String
        TheMsg = ""
        Try

            If CVerifyCorePointer.GetActiveControl Then

                Dim Field As Field = Nothing
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField

                End If
                If Not Field Is Nothing Then

                    LastREValues = gBooster.ShowREDialog(CVerifyCorePointer.VerifyCore.CurrentDocument.Result, Field, LastREValues)

                    'Update, um ggf. Änderungen anzeigen zu können
                    CVerifyCorePointer.ImageView.Update()
                End If
            End If

        Catch exc As Exception
            'Nothing we can do
        Finally
            CVerifyCorePointer.ReleaseActiveControl()
        End Try
    End Sub


    ''' <summary>
    ''' Stores a calculation rule for the current field from the formula entered in the shared
    ''' booster dialog.
    ''' </summary>
    Private Sub VerInt_BoostMasterCalculate()
        Dim TheMsg As String

        TheMsg = ""

        'Debug-Meldungen Abschalten
        gBooster.ShowXBoostInformation = False

        Try

            If CVerifyCorePointer.GetActiveControl Then

                Dim Field As Field = Nothing
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField

                End If
                If Not IsNothing(Field) Then
                    ' The table name is worked out the same way as in the regex handlers but is
                    ' not passed on in this handler.
                    Dim _TableRegionName As String = ""

                    If (Not IsNothing(Field.Parent)) Then
                        If (Field.Parent.RegionType = ERegionType.riTable) Then
                            _TableRegionName = Field.Parent.Name
                        End If
                    End If


                    ' The dialog gets LastREValues, and SetXBoostField then reads FrmValueRE1 from
                    ' that same object, so the formula written is whatever it holds once the
                    ' dialog returns True.
                    If gBooster.ShowSimpleBoosterDialog(CVerifyCorePointer.VerifyCore.CurrentDocument.Result, Field, LastREValues, GetErrorPattern(231, "Nachbearbeitung Berechnung"), GetErrorPattern(232, "Mathematische Formel"), Nothing, GetErrorPattern(233, "Die Berechnung kennt Punkt vor Strich Rechnung. Inhalte von Regionen können mit @RegionenName@ als Platzhalter geholt werden (Keine Tabellenregion)"), GetErrorPattern(243, "Ok"), GetErrorPattern(244, "Abbruch"), GetErrorPattern(245, "Test")) Then
                        ' The second argument is "1" here, as on the non-learning paths of the
                        ' regex handlers.
                        gBooster.SetXBoostField("8", "1", LastREValues.FrmValueRE1, "", False, False, TheMsg)

                        VerInt_ShowBoostInformation(TheMsg)
                    End If

                    'Update, um ggf. Änderungen anzeigen zu können
                    CVerifyCorePointer.ImageView.Update()
                End If
            End If

        Catch exc As Exception
            'Nothing we can do
        Finally
            CVerifyCorePointer.ReleaseActiveControl()
        End Try

        'Debug-Meldungen Anschalten
        gBooster.ShowXBoostInformation = True
    End Sub
    ''' <summary>
    ''' Stores a piped sub-expression rule for the current field. RE1 holds the expression and RE2
    ''' holds the "|"-separated parameters. With LearnRegion the region is trained first and the
    ''' rule is stored with "0"; otherwise it is stored with "1".
    ''' </summary>
    Private Sub VerInt_BoostMasterPipedSubRE(ByVal LearnRegion As Boolean)

        Dim TheMsg As String

        TheMsg = ""

        Try

            ' Turned off inside the Try so that the Finally turns it back on even after the early
            ' Return below.
            gBooster.ShowXBoostInformation = False             'Debug-Meldungen Abschalten

            If CVerifyCorePointer.GetActiveControl Then
                If LearnRegion Then
                    ' The training preconditions are checked before any dialog, so a failed check
                    ' shows nothing and leaves through Finally.
                    If Not VerInt_TrainCheckConditions() Then Return
                End If

                Dim Field As Field = Nothing
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField

                End If
                If Not IsNothing(Field) Then

                    ' Stays empty for a field outside a table. For a table cell it holds the
                    ' parent table's name, which is passed as the table part of both region
                    ' references below.
                    Dim _TableRegionName As String = ""

                    If (Not IsNothing(Field.Parent)) Then
                        If (Field.Parent.RegionType = ERegionType.riTable) Then
                            _TableRegionName = Field.Parent.Name
                        End If
                    End If


                    If gBooster.ShowSimpleBoosterDialog(CVerifyCorePointer.VerifyCore.CurrentDocument.Result, Field, LastREValues, GetErrorPattern(227, "Nachbearbeitung PipedSubRE"), GetErrorPattern(228, "Regulären Ausdruck der für den Inhalt gültig ist (~2)"), GetErrorPattern(229, "Parameter für den PipedSubRE, | ist Trennzeichen"), GetErrorPattern(230, "Passt der reguläre Ausdruck zum Inhalt, so wird entsprechend der Parameterreihenfolge die Teile extrahiert und als Ergebniss geschrieben"),
                        GetErrorPattern(243, "Ok"), GetErrorPattern(244, "Abbruch"), GetErrorPattern(245, "Test")) Then
                        If LearnRegion Then

                            ' If training fails, no rule is stored and no message is shown, even
                            ' though the dialog was confirmed.
                            If VerInt_TrainOnlyRegion() Then

                                ' The same table and field name are passed twice, once as the
                                ' source and once as the target.
                                gBooster.SetPipedXBoostField("5", "0", LastREValues.FrmValueRE1, LastREValues.FrmValueRE2, "", _TableRegionName, Field.Name, _TableRegionName, Field.Name, TheMsg)
                                VerInt_ShowBoostInformation(TheMsg)
                            End If
                        Else
                            gBooster.SetPipedXBoostField("5", "1", LastREValues.FrmValueRE1, LastREValues.FrmValueRE2, "", _TableRegionName, Field.Name, _TableRegionName, Field.Name, TheMsg)

                            VerInt_ShowBoostInformation(TheMsg)
                        End If
                    End If

                End If

                'Update, um ggf. Änderungen anzeigen zu können
                CVerifyCorePointer.ImageView.Update()
            End If

        Catch exc As Exception
            'Nothing we can do
        Finally
            CVerifyCorePointer.ReleaseActiveControl()
            gBooster.ShowXBoostInformation = True      'Debug-Meldungen Anschalten
        End Try
    End Sub

    ''' <summary>
    ''' Stores a sub-expression rule for the current field from a single regular expression in RE1,
    ''' with "@" as the fourth argument. The learning and non-learning paths work as in
    ''' VerInt_BoostMasterPipedSubRE.
    ''' </summary>
    Private Sub VerInt_BoostMasterSubRE(ByVal LearnRegion As Boolean)

        Dim TheMsg As String

        TheMsg = ""

        Try

            gBooster.ShowXBoostInformation = False             'Debug-Meldungen Abschalten

            If CVerifyCorePointer.GetActiveControl Then

                If LearnRegion Then
                    ' Returning here still runs the Finally, which releases the control and turns
                    ' XBoost messages back on.
                    If Not VerInt_TrainCheckConditions() Then Return
                End If

                Dim Field As Field = Nothing
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField
                End If
                If Not IsNothing(Field) Then

                    ' Filled as in the piped handler but not passed to SetXBoostField.
                    Dim _TableRegionName As String = ""

                    If (Not IsNothing(Field.Parent)) Then
                        If (Field.Parent.RegionType = ERegionType.riTable) Then
                            _TableRegionName = Field.Parent.Name
                        End If
                    End If

                    ' Passing Nothing as the third text leaves the dialog without a parameter
                    ' prompt, unlike the piped variant.
                    If gBooster.ShowSimpleBoosterDialog(CVerifyCorePointer.VerifyCore.CurrentDocument.Result, Field, LastREValues, GetErrorPattern(224, "Nachbearbeitung SubRE"), GetErrorPattern(225, "Bitte geben Sie einen Zendelor RegExp ein (Tipp:~2)"), Nothing, GetErrorPattern(226, "Passt der reguläre Ausdruck zum Inhalt, so wird der entsprechende Teil extrahiert, wobei jede öffende Klammer gezählt wird."
                    ), GetErrorPattern(243, "Ok"), GetErrorPattern(244, "Abbruch"), GetErrorPattern(245, "Test")) Then
                        If LearnRegion Then

                            If VerInt_TrainOnlyRegion() Then
                                ' "0" is used only after successful region training. The
                                ' non-learning branch below stores the same rule with "1".
                                gBooster.SetXBoostField("3", "0", LastREValues.FrmValueRE1, "@", False, False, TheMsg)
                                VerInt_ShowBoostInformation(TheMsg)
                            End If
                        Else

                            gBooster.SetXBoostField("3", "1", LastREValues.FrmValueRE1, "@", False, False, TheMsg)
                            VerInt_ShowBoostInformation(TheMsg)
                        End If
                    End If
                    'Update, um ggf. Änderungen anzeigen zu können
                    CVerifyCorePointer.ImageView.Update()
                End If
            End If

        Catch exc As Exception
            'Nothing we can do
        Finally
            CVerifyCorePointer.ReleaseActiveControl()
            gBooster.ShowXBoostInformation = True      'Debug-Meldungen Anschalten
        End Try
    End Sub
    ''' <summary>
    ''' Stores a search-expression rule for the current field under rule code "1". Apart from the
    ''' code and the dialog texts, it follows VerInt_BoostMasterSubRE step by step.
    ''' </summary>
    Private Sub VerInt_BoostMasterSearchRE(ByVal LearnRegion As Boolean)

        Dim TheMsg As String

        TheMsg = ""

        Try

            gBooster.ShowXBoostInformation = False             'Debug-Meldungen Abschalten

            If CVerifyCorePointer.GetActiveControl Then

                If LearnRegion Then
                    ' The preconditions are checked before the field is looked up, so a non-field
                    ' region with LearnRegion still goes through this check first.
                    If Not VerInt_TrainCheckConditions() Then Return
                End If

                Dim Field As Field = Nothing
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField
                End If
                If Not IsNothing(Field) Then

                    Dim _TableRegionName As String = ""

                    If (Not IsNothing(Field.Parent)) Then
                        If (Field.Parent.RegionType = ERegionType.riTable) Then
                            _TableRegionName = Field.Parent.Name
                        End If
                    End If

                    ' The dialog help text says the search runs from the right and replaces the
                    ' content on a match. That behaviour lies inside the booster, not in this
                    ' handler.
                    If gBooster.ShowSimpleBoosterDialog(CVerifyCorePointer.VerifyCore.CurrentDocument.Result, Field, LastREValues, GetErrorPattern(221, "Nachbearbeitung SuchRE"), GetErrorPattern(222, "Bitte geben Sie einen regulären Ausdruck ein"), Nothing, GetErrorPattern(223, "Nach einer passenden Zeichenfolge wird von rechts gesucht und falls erfolgreich wird der Inhalt ersetzt!"
                    ), GetErrorPattern(243, "Ok"), GetErrorPattern(244, "Abbruch"), GetErrorPattern(245, "Test")) Then
                        If LearnRegion Then
                            ' Training and rule storage are tied together: a failed training
                            ' stores no search rule.
                            If VerInt_TrainOnlyRegion() Then

                                gBooster.SetXBoostField("1", "0", LastREValues.FrmValueRE1, "@", False, False, TheMsg)
                                VerInt_ShowBoostInformation(TheMsg)
                            End If
                        Else
                            ' Without learning, the rule is written at once with "1", and no
                            ' training is done.
                            gBooster.SetXBoostField("1", "1", LastREValues.FrmValueRE1, "@", False, False, TheMsg)
                            VerInt_ShowBoostInformation(TheMsg)
                        End If
                    End If
                    'Update, um ggf. Änderungen anzeigen zu können
                    CVerifyCorePointer.ImageView.Update()
                End If
            End If

        Catch exc As Exception
            'Nothing we can do
        Finally
            CVerifyCorePointer.ReleaseActiveControl()
            gBooster.ShowXBoostInformation = True      'Debug-Meldungen Anschalten
        End Try
    End Sub
    ''' <summary>
    ''' Stores the current field's text as a rule under code "13" without showing any dialog. An
    ''' empty field stores nothing.
    ''' </summary>
    Private Sub VerInt_BoostMasterChooseAlternative()
        Dim TheMsg As String

        TheMsg = ""

        Try

            'Debug-Meldungen Abschalten
            gBooster.ShowXBoostInformation = False

            If CVerifyCorePointer.GetActiveControl Then

                Dim Field As Field = Nothing
                If ((CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.FIELD)) Then
                    Field = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField
                End If
                If Not IsNothing(Field) Then

                    Dim _TableRegionName As String = ""

                    If (Not IsNothing(Field.Parent)) Then
                        If (Field.Parent.RegionType = ERegionType.riTable) Then
                            _TableRegionName = Field.Parent.Name
                        End If
                    End If


                    ' Only the field's current content is used. LastREValues is neither read nor
                    ' changed here.
                    If Field.Value.Text <> "" Then

                        ' TheMsg is filled here but not shown, so nothing is displayed after this
                        ' write.
                        gBooster.SetXBoostField("13", "1", Field.Value.Text, "", False, False, TheMsg)

                    End If
                End If
                'Update, um ggf. Änderungen anzeigen zu können
                CVerifyCorePointer.ImageView.Update()
            End If

        Catch exc As Exception
            'Nothing we can do
        Finally
            CVerifyCorePointer.ReleaseActiveControl()
            'Debug-Meldungen Anschalten
            gBooster.ShowXBoostInformation = True
        End Try
    End Sub

    ''' <summary>
    ''' Shows a booster message through the pattern store with id 0. An empty message shows nothing,
    ''' which lets callers pass TheMsg on without checking it.
    ''' </summary>
    Private Sub VerInt_ShowBoostInformation(ByVal Msg As String)

        If Msg <> "" Then ShowMessageBoxInformation(gBooster.GetErrorPattern(0, Msg))
    End Sub

#End Region               'Booster

#Region "Verify Internal Calls: Information"

    ''' <summary>
    ''' Shows msg in a verify message box with a localized "Information" caption and then refreshes
    ''' the image view. Nothing happens when msg is empty.
    ''' </summary>
    Private Sub VerInt_ShowInformation(ByVal msg As String)
        If (msg <> "") Then

            CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, msg, gBooster.GetErrorPattern(159, "Information").Text)
            CVerifyCorePointer.ImageView.Update()

        End If
    End Sub

#End Region

#Region "Verify Internal Calls: Dactylogram Recipient"

#End Region

#Region "Verify Internal Calls: Dactylogram Creditor"

    ''' <summary>
    ''' Works in two steps across two calls. While dactylogramStep1Active is set, it asks whether to
    ''' learn and, on Yes, unlocks the dactylogram fields for input. The next call learns from those
    ''' fields and locks them again.
    ''' </summary>
    Private Sub VerInt_Dactylogram_Add()
        ' An empty dactylogram mapping turns off all three dactylogram actions.
        If (gFieldMapping.Dactylogram = "") Then Return

        Dim _Daktylogramm As Zendelor.AddIn.DCore.Document = Nothing
        Dim _RIDResult As RID = Nothing
        Dim _RegistredXS4D As SuperDoc = Nothing

        ' GetComponent fills the document, the SuperDoc and the RID. When it fails, nothing is
        ' asked and the view is not refreshed.
        If (CVerifyCorePointer.GetComponent(_Daktylogramm, _RegistredXS4D, _RIDResult)) Then
            If dactylogramStep1Active Then
                ' The count passes True as the third argument, the same as the first value of
                ' VerInt_Dactylogram_Count, so the question reports the dactylograms that count
                ' for the current ID.
                Dim _DupCount As Integer = gSPCore.DactylogramCount(_RegistredXS4D, _RIDResult, True, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros)

                Dim caption As CLanguageTransformer = GetErrorPattern(200, "Daktylogram")
                Dim question As CLanguageTransformer


                ' With a count of 3 the question uses pattern 210, and "3" fills its first
                ' placeholder. With 0 it uses the shorter pattern 199.
                If _DupCount = 0 Then

                    question = GetErrorPattern(199, "Wollen Sie den Kreditor via Daktylogram lernen?")
                Else

                    question = GetErrorPattern(210, "Wollen Sie den Kreditor via Daktylogram lernen? Es liegen bereits |1~S| Daktylogramme vor!", CStr(_DupCount))
                End If


                ' The message box returns the caption of the pressed button. Only an exact match
                ' with the localized "Ja" text counts as Yes, and any other result, including
                ' closing the box, counts as No.
                Dim _Value = CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, question.Text, caption.Text, {(GetErrorPattern(404, "Ja").Text), (GetErrorPattern(405, "Nein").Text)}, CVerifyGUI.EVerifyMessageBoxOptions.Question)
                Dim _Buttret As MsgBoxResult
                If _Value = GetErrorPattern(404, "Ja").Text Then

                    _Buttret = MsgBoxResult.Yes
                Else

                    _Buttret = MsgBoxResult.No
                End If

                If (_Buttret = MsgBoxResult.Yes) Then

                    ' Both fields become editable and step 1 ends. The return skips the view
                    ' refresh because focus moves to the dactylogram field for entry.
                    SetReadOnly(gFieldMapping.Dactylogram, False)
                    SetReadOnly(gFieldMapping.DactylogramSafeguard, False)
                    dactylogramStep1Active = False
                    CVerifyCorePointer.Navigator.SetActiveField(_RIDResult.Regions(gFieldMapping.Dactylogram))
                    Return

                End If

            Else


                ' All messages are resolved to text before the call, so AddDactylogram reports in
                ' the user's language.
                Dim msgIdInvalid As CLanguageTransformer = GetErrorPattern(219, "Lieferanten ID ist ungültig.")
                Dim msgInsufficient As CLanguageTransformer = GetErrorPattern(203, "Eingabe reicht nicht aus: |1~S")
                Dim msgNoBoundingBox As CLanguageTransformer = GetErrorPattern(204, "Absicherung hat keine Boundingbox")
                Dim msgTrained As CLanguageTransformer = GetErrorPattern(205, "Daktylogramm wurde gelernt")
                Dim msgSafeguardTrained As CLanguageTransformer = GetErrorPattern(206, "Gesichertes Daktylogramm wurde gelernt")

                Dim moreInfo As String = Nothing
                ' moreInfo can be filled on both success and failure, and when present it replaces
                ' the default message in either case.
                If gSPCore.AddDactylogram(_RegistredXS4D, _RIDResult, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, msgIdInvalid.Text, msgInsufficient.Text, msgNoBoundingBox.Text, msgTrained.Text, msgSafeguardTrained.Text, moreInfo) Then
                    ' Success locks the fields again and goes back to step 1, so the next call
                    ' asks first.
                    SetReadOnly(gFieldMapping.Dactylogram, True)
                    SetReadOnly(gFieldMapping.DactylogramSafeguard, True)
                    dactylogramStep1Active = True

                    If (String.IsNullOrEmpty(moreInfo)) Then

                        ShowMessageBoxInformation(GetErrorPattern(201, "Daktylogramm wurden gelernt"))
                    Else

                        ShowMessageBoxInformation(moreInfo)

                    End If
                    ' Focus moves to the configured reference field and not back to the
                    ' dactylogram field.
                    CVerifyCorePointer.Navigator.SetActiveField(_RIDResult.Regions(gTraining.referenceField))
                    Return
                Else




                    ' On failure the flag stays False and the fields stay editable, so the next
                    ' call tries to learn again without asking.
                    If (String.IsNullOrEmpty(moreInfo)) Then
                        ShowMessageBoxError(GetErrorPattern(202, "Daktylogramm wurden nicht gelernt!"))
                    Else

                        ShowMessageBoxInformation(moreInfo)

                    End If


                End If



            End If

            ' Reached after a No answer or a failed learning attempt. Both successful branches
            ' return before this refresh.
            CVerifyCorePointer.ImageView.Update()
        End If

    End Sub

    ''' <summary>
    ''' Reports two counts for the current document, one with True and one with False as the third
    ''' argument, joined with "|" into the two placeholders. Counts of 2 and 7 give "2|7".
    ''' </summary>
    Private Sub VerInt_Dactylogram_Count()
        If (gFieldMapping.Dactylogram = "") Then Return

        Dim _Daktylogramm As Zendelor.AddIn.DCore.Document = Nothing
        Dim _RIDResult As RID = Nothing
        Dim _RegistredXS4D As SuperDoc = Nothing

        If (CVerifyCorePointer.GetComponent(_Daktylogramm, _RegistredXS4D, _RIDResult)) Then
            Dim result As CLanguageTransformer = GetErrorPattern(195, "Es liegen |1~S| Daktylogramms von insgesamt |2~S| für die aktuelle ID vor", gSPCore.DactylogramCount(_RegistredXS4D, _RIDResult, True, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros) & "|" & gSPCore.DactylogramCount(_RegistredXS4D, _RIDResult, False, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros))
            ShowMessageBoxInformation(result)

        End If


    End Sub

    ''' <summary>
    ''' Deletes dactylograms after confirmation. All=True passes False as the scope flag, the same
    ''' as the "in total" count, and All=False passes True, the same as the "current ID" count.
    ''' </summary>
    Private Sub VerInt_Dactylogram_Delete(ByVal All As Boolean)
        If (gFieldMapping.Dactylogram = "") Then Return

        Dim _Daktylogramm As Zendelor.AddIn.DCore.Document = Nothing
        Dim _RIDResult As RID = Nothing
        Dim _RegistredXS4D As SuperDoc = Nothing

        If (CVerifyCorePointer.GetComponent(_Daktylogramm, _RegistredXS4D, _RIDResult)) Then

            ' Counting and deleting use the same scope flag, so the confirmation appears only when
            ' entries exist in that scope. Otherwise the user is told that none exist.
            If gSPCore.DactylogramCount(_RegistredXS4D, _RIDResult, Not All, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros) > 0 Then

                If (All) Then
                    If (ShowMessageBoxYesNo(GetErrorPattern(208, "Sollen wirklich alle Daktylogramms gelöscht werden?")) = MsgBoxResult.Yes) Then
                        ' Both dactylogram fields are cleared before the stored entries are
                        ' deleted, so the document no longer shows values for dactylograms that
                        ' are gone.
                        ClearIField2ValidField(_RIDResult, gFieldMapping.Dactylogram)
                        ClearIField2ValidField(_RIDResult, gFieldMapping.DactylogramSafeguard)
                        gSPCore.DeleteDactylograms(_RegistredXS4D, _RIDResult, Not All, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros)
                        ShowMessageBoxInformation(GetErrorPattern(197, "Alle Daktylogramme wurden gelöscht"))
                    End If
                Else

                    ' Only the confirmation and result texts differ from the All branch. The
                    ' clearing and deletion calls are the same.
                    If (ShowMessageBoxYesNo(GetErrorPattern(209, "Sollen für die aktuelle ID die Daktylogramms gelöscht werden?")) = MsgBoxResult.Yes) Then
                        ClearIField2ValidField(_RIDResult, gFieldMapping.Dactylogram)
                        ClearIField2ValidField(_RIDResult, gFieldMapping.DactylogramSafeguard)
                        gSPCore.DeleteDactylograms(_RegistredXS4D, _RIDResult, Not All, Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros)
                        ShowMessageBoxInformation(GetErrorPattern(196, "Daktylogramme wurden gelöscht"))
                    End If

                End If
            Else
                ShowMessageBoxInformation(GetErrorPattern(198, "Es liegen keine Daktylogramms vor"))

            End If
        End If
    End Sub
#End Region

#Region "Verify Reload Trained Fields"

    ''' <summary>
    ''' Reloads every trained field by passing the All reload mode on to VerInt_ReloadTrainedFields.
    ''' </summary>
    Private Sub VerInt_ReloadTrainedFieldsAll()
        VerInt_ReloadTrainedFields(Zendelor.AddIn.DContext.Context.ETrainingReloadMode.All)
    End Sub

#End Region


#Region "Verify Reload Trainied Fields"

#End Region

End Class
End Namespace
