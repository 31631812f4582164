Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DCore.AC
Imports Zendelor.AddIn.DCore.SP
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DContext.Context
Imports Zendelor.AddIn.DKernel
Imports Zendelor.AddIn.DKernel.Kernel
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DXBooster


Namespace SPAP
Partial Class VerifyHandler

#Region "Variables for menues"
    'For performance improvement we init the menuwrappers only one time
#End Region
#Region "Verify Menu"

#Region "Function Menu"

    'Wrapper for Verify [Information]
    Friend Sub Verify_Menu_Wrapper(ByVal MenuGroupName As String, ByVal VerifyMenuID As Integer, Optional ByRef FunctionName As String = "")

        'Init
        Dim Info As String = ""

        ' The menu group is only resolved when no FunctionName is passed. A caller that passes a
        ' name skips the lookup and dispatches it directly. FunctionName is ByRef, so the resolved
        ' name is written back to the caller.
        If FunctionName = "" Then

            'Load the menue defintion
            'check if we call the correct menu should not be neccessary, but I don't trust this...
            Select Case MenuGroupName
                Case "Verify_Menu_Information"
                    ' The wrapper for each group must already be set and built for this group
                    ' name. A mismatch throws rather than running a command from another menu.
                    If Vf_Info.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_Info.SplitterFunction)
                    FunctionName = Vf_Info.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_BoosterMain"
                    If Vf_BoosterMain.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_BoosterMain.SplitterFunction)
                    FunctionName = Vf_BoosterMain.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_BoosterMaster"
                    If Vf_BoosterMaster.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_BoosterMaster.SplitterFunction)
                    FunctionName = Vf_BoosterMaster.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_BoosterLearn"
                    If Vf_BoosterLearn.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_BoosterLearn.SplitterFunction)
                    FunctionName = Vf_BoosterLearn.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_Training"
                    If Vf_Training.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_Training.SplitterFunction)
                    FunctionName = Vf_Training.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_Clearing"
                    If Vf_Clearing.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_Clearing.SplitterFunction)
                    FunctionName = Vf_Clearing.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_Functions"
                    If Vf_Functions.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_Functions.SplitterFunction)
                    FunctionName = Vf_Functions.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_Workflow"
                    If Vf_Workflow.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_Workflow.SplitterFunction)
                    FunctionName = Vf_Workflow.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_Support"
                    If Vf_Support.SplitterFunction <> MenuGroupName Then Throw New ApplicationException("Verify_Menu_Wrapper: Missmatch with " & Vf_Support.SplitterFunction)
                    FunctionName = Vf_Support.GetFunctionsID(VerifyMenuID)
                Case "Verify_Menu_Extension1"
                    ' Build a extension menu for the customer
                    CustomSubMenuXBooster(VerifyMenuID)
                    ' The extension menu is handled by CustomSubMenuXBooster alone and never
                    ' reaches the FunctionName dispatch below.
                    Exit Sub
                Case Else
                    Throw New ApplicationException("Verify_Menu_Wrapper: Unkown group " & MenuGroupName)
            End Select

        End If


        Dim AnswerText As String = ""

        Dim Doc As Document = Nothing
        Dim Result As RID = Nothing
        Dim SuperDoc As SuperDoc = Nothing
        ' Every command below needs the current document. If GetComponent fails, the call ends
        ' without a message. Extension1 has already returned above, so it runs even without a
        ' document.
        If CVerifyCorePointer.GetComponent(Doc, SuperDoc, Result) = False Then Exit Sub

        Select Case FunctionName
            Case "InfoTraining"
                'Information > Trained data
                Info = VerInt_GetTrainedInformation( _
                    gBooster.GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!"))
                VerInt_ShowInformation(Info)
            Case "InfoClearing"
                'Information > Clearing data
                Info = gBooster.GetXClearingFieldInformationOfCreditor(gBooster.GetErrorPattern(155, "Bestätigung für |1~S|2~S"), _
                                                gBooster.GetErrorPattern(156, "Keine Bestätigung für |1~S"), _
                                                gBooster.GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!"))
                VerInt_ShowInformation(Info)

            Case "InfoBooster"
                'Information > Booster data
                Info = gBooster.GetXBoostFieldInformationOfCreditor(gBooster.GetErrorPattern(157, "Nachbearbeitung für |1~S|2~S"), _
                                                gBooster.GetErrorPattern(158, "Keine Nachbearbeitung für |1~S"), _
                                                gBooster.GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!"))
                VerInt_ShowInformation(Info)
            Case "InfoAll"
                'Information > All
                Info = VerInt_GetTrainedInformation(gBooster.GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!")) & vbCrLf & _
                       gBooster.GetXClearingFieldInformationOfCreditor(gBooster.GetErrorPattern(155, "Bestätigung für |1~S|2~S"), _
                                                gBooster.GetErrorPattern(156, "Keine Bestätigung für |1~S")) & vbCrLf & _
                       gBooster.GetXBoostFieldInformationOfCreditor(gBooster.GetErrorPattern(157, "Nachbearbeitung für |1~S|2~S"), _
                                                gBooster.GetErrorPattern(158, "Keine Nachbearbeitung für |1~S"))
                VerInt_ShowInformation(Info)

                '------------------

            Case "TrainingTrainField"
                'Training > Train Field
                VerInt_TrainField(False, False)
            Case "TrainingTrainFieldNoCheck"
                'Training > Train Field without checking of the result
                VerInt_TrainField(True, False)
            Case "TrainingDeleteTrainField"
                'Training > Delete training of field
                VerInt_DeleteFieldTraining()
            Case "TrainingDeleteAllTrainField"
                'Training > Delete training of field for all creditors
                VerInt_DeleteAllFieldTraining()

            Case "TrainingDactylogramTrain"
                'Training > Train Dactylogram
                VerInt_Dactylogram_Add()
            Case "TrainingDactylogramCount"
                'Training > Count example in Dactylogram
                VerInt_Dactylogram_Count()
            Case "TrainingDactylogramDelete"
                'Training > Delete last example in Dactylogram
                VerInt_Dactylogram_Delete(False)
            Case "TrainingDactylogramDeleteAll"
                'Training > Delete all examples in Dactylogram
                VerInt_Dactylogram_Delete(True)

            Case "TrainingReloadAll"
                'Training > Reload all
                VerInt_ReloadTrainedFields(ETrainingReloadMode.TrainingMode_All)
            Case "TrainingReloadToday"
                'Training > Reload of all today
                VerInt_ReloadTrainedFields(ETrainingReloadMode.TrainingMode_Today)
            Case "TrainingReloadSinceBatch"
                'Training > Reload since verify of batch
                VerInt_ReloadTrainedFields(ETrainingReloadMode.TrainingMode_SinceBatch)
            Case "TrainingReloadLastVerify"
                'Training > Reload last verify run
                VerInt_ReloadTrainedFields(ETrainingReloadMode.TrainingMode_LastVerifyRun)

                '------------------

            Case "SupportDialog"
                'Support > Generate a dialog
                gBooster.ShowSupportDialog()

            Case "SupportException"
                'Support > Throw a exception
                Call modBase.ThrowException("Test")
            Case "SupportClearException"
                'Support > Clear AccPayExceptions
                gDBooster.ClearExceptions()
            Case "SupportLogAccPay"
                'Support > Turn on/off log for acc pay
                gSupportLogAccPay = Not gSupportLogAccPay
                modDebug.log2Log("Verify_Menu_Wrapper", "Set logging of AccPay to " & gSupportLogAccPay)
                ' The flag has already been toggled. A failure while setting the menu check mark
                ' is ignored, so the flag and the check mark can then differ.
                Try
                    CVerifyCorePointer.VerifyCore.SetMenuEntryCheckState(VerifyMenuID, gSupportLogAccPay)
                Catch ex As Exception

                End Try

            Case "SupportLogBooster"
                'Support > Turn on/off log for booster
                gDBooster.SupportLogBooster = Not gDBooster.SupportLogBooster
                modDebug.log2Log("Verify_Menu_Wrapper", "Set logging of Booster to " & gDBooster.SupportLogBooster)
                ' As above, the booster log flag stays toggled even if the check mark cannot be
                ' set.
                Try
                    CVerifyCorePointer.VerifyCore.SetMenuEntryCheckState(VerifyMenuID, gDBooster.SupportLogBooster)
                Catch ex As Exception

                End Try


            Case "SupportLogCtx"

            Case "SupportLogCreditorSettings"
                'Support > Turn on/off log for creditor settings
                gSupportLogCreditorSettings = Not gSupportLogCreditorSettings
                modDebug.log2Log("Verify_Menu_Wrapper", "Set logging of creditor settings to " & gSupportLogCreditorSettings)

                ' As above, the creditor settings log flag stays toggled even if the check mark
                ' cannot be set.
                Try
                    CVerifyCorePointer.VerifyCore.SetMenuEntryCheckState(VerifyMenuID, gSupportLogCreditorSettings)
                Catch ex As Exception

                End Try

                '------------------

            Case "ClearingAdd"
                'Clearing > Add should clear
                VerInt_ClearingAdd(True, False)

            Case "ClearingAddComment"
                'Clearing > Add should clear with comment
                VerInt_ClearingAdd(True, True)

            Case "ClearingDelete"
                'Clearing > Delete should clear
                If ShowMessageBoxYesNo(Utils.Config.GetErrorPattern(246, "Wollen sie wirklich löschen?"), Utils.Config.GetErrorPattern(249, "Bestätigung löschen")) <> MsgBoxResult.Yes Then Return

                'Delete the clearing
                gBooster.DeleteClearingField(AnswerText)

                'Show result
                VerInt_ShowBoostInformation(AnswerText)
            Case "ClearingSuppress"
                'Clearing > Suppress should clear
                VerInt_ClearingAdd(False, False)

            Case "ClearingGlobals.SPAP.VisitedRegions"
                'Clearing > Visited regions
                If Doc Is Nothing Then Return
                If Result Is Nothing Then Return

                'Make unvisit
                Globals.SPAP.VisitedRegions.Reset()
                ' During the revalidation below, the list holds a single entry instead of being
                ' empty.
                Globals.SPAP.VisitedRegions.Add("ZZZZZZ")

                ' Exceptions from revalidation are swallowed. The visited list is still rebuilt
                ' from whatever region states are present afterwards.
                Try
                    'Recalculate visited using table of visited groups
                    AccPayGlobals.CoreApplication.Validator.RevalidateRegion(Result.ToRegion)
                    AccPayGlobals.CoreApplication.DocHandler.TranslateResultState(Result, SuperDoc)
                    AccPayGlobals.CoreApplication.Validator.EvaluateAscendingTree(SuperDoc)
                Catch ex As Exception

                End Try

                'Save visited
                Globals.SPAP.VisitedRegions.Reset()
                Dim lVList As String = ""
                For Each Reg As Region In Result.Regions
                    If Reg.State >= EFieldState.FieldState_Visited Then
                        Globals.SPAP.VisitedRegions.Add(Reg.Name)
                        lVList &= Reg.Name & ";"
                    End If
                Next
                ' The property name is the literal "VisitedRegions", not the value of that object.
                gSPCore.SaveDocModelSPAPProperty(SuperDoc, "VisitedRegions", lVList, True)

                '------------------

            Case "BoostMainDeleteLocal"
                'Booster > Current document delete all booster
                If ShowMessageBoxYesNo(Utils.Config.GetErrorPattern(246, "Wollen sie wirklich löschen?"), Utils.Config.GetErrorPattern(247, "Nachbearbeitung löschen")) <> MsgBoxResult.Yes Then Return
                gBooster.DeleteXBoostField(AnswerText)
                VerInt_ShowBoostInformation(AnswerText)

            Case "BoostMainDeleteAll"
                'Booster > Current document all booster fields
                If ShowMessageBoxYesNo(Utils.Config.GetErrorPattern(246, "Wollen sie wirklich löschen?"), Utils.Config.GetErrorPattern(247, "Nachbearbeitung löschen")) <> MsgBoxResult.Yes Then Return
                gBooster.DeleteXBoostFields(AnswerText)
                VerInt_ShowBoostInformation(AnswerText)

            Case "BoostMainExecuteLocal"
                'Booster > Current document local
                gBooster.int_ExecuteBooster(SuperDoc, Result, gTraining.referenceField, False)

            Case "BoostMainExecuteAll"
                'Booster > Current document global
                gBooster.int_ExecuteBooster(SuperDoc, Result, gTraining.referenceField, True)

            ' Booster display is switched off while the field is set and then set to True
            ' afterwards, not back to its earlier value.
            Case "BoostMasterDelete"
                'Booster > Delete booster field
                gBooster.ShowXBoostInformation = False
                gBooster.SetXBoostField("0", "1", "", "Delete", False, False, AnswerText)
                VerInt_ShowBoostInformation(AnswerText)
                gBooster.ShowXBoostInformation = True
            Case "BoostMasterSearchRE"
                'Booster > Search regular expression
                VerInt_BoostMasterSearchRE(False)
            Case "BoostMasterSubRE"
                'Booster > Substitution regular expression
                VerInt_BoostMasterSubRE(False)
            Case "BoostMasterPipedSubRE"
                'Booster > Substitution regular expression - piped
                VerInt_BoostMasterPipedSubRE(False)

            ' The same display switch applies here. The exchange is fixed to quantity and single
            ' price of the position table.
            Case "BoostMasterExchange"
                'Booster > Exchange( and copy )two field
                gBooster.ShowXBoostInformation = False
                gBooster.SetPipedXBoostField("7", "1", "Exchange", "", "", gFieldMapping.TableOfPositionData, gFieldMapping.PosQuantity, gFieldMapping.TableOfPositionData, gFieldMapping.PosSinglePrice, AnswerText)
                VerInt_ShowBoostInformation(AnswerText)
                gBooster.ShowXBoostInformation = True

            Case "BoostMasterChooseAlternative"
                'Booster > Choose alternative value
                VerInt_BoostMasterChooseAlternative()
            Case "BoostMasterCalculate"
                'Booster > Calculate fields
                VerInt_BoostMasterCalculate()
            Case "BoostMasterFrmRE"
                'Booster > Formatted regular expressions
                VerInt_BoostMasterFrmRE()

            Case "BoostLearnSearchRE"
                'Training > Search regular expression
                VerInt_BoostMasterSearchRE(True)
            Case "BoostLearnSubRE"
                'Training > Substitution regular expression
                VerInt_BoostMasterSubRE(True)
            Case "BoostLearnPipedSubRE"
                'Training > Substitution regular expression - piped
                VerInt_BoostMasterPipedSubRE(True)
                '------------------

            Case "WorkflowWait1"
                'Workflow > Make command wait 1
                VerInt_OnMarkDocSplitOut(SuperDoc, Result, "Q" & Globals.SPAP.Config.gl_Env_Wait1)
            Case "WorkflowWait2"
                'Workflow > Make command wait 2
                VerInt_OnMarkDocSplitOut(SuperDoc, Result, "Q" & Globals.SPAP.Config.gl_Env_Wait2)
            Case "WorkflowSupervisor"
                'Workflow > Make command supervisor
                VerInt_OnMarkDocSplitOut(SuperDoc, Result, "QSupervisor")
            Case "WorkflowSupervisorWithComment"
                'Workflow > Make command supervisor with a comment

                'Ask for a comment
                Dim Comment As String = ShowMessageInputBox(Utils.Config.GetErrorPattern(258, "Mitteilung für dieses Dokument"), Utils.Config.GetErrorPattern(166, "Dokument Statusmeldung"), False)
                ' An empty comment leaves any earlier VerifyComment on the document unchanged, and
                ' the document is routed to the supervisor anyway.
                If Comment <> "" Then
                    'Set comment
                    SuperDoc.UserProperty("VerifyComment") = Comment
                End If

                'Do the routing
                VerInt_OnMarkDocSplitOut(SuperDoc, Result, "QSupervisor")

            Case "WorkflowAnalyzeNow"
                'Workflow > Trigger verify post analysis

                If Not Doc Is Nothing Then

                    CVerifyCorePointer.VerifyCore.CommitJob(EVerifyJobReason.VJR_PostAnalyze)

                End If

                '------------------

            Case "FunctionRowInExtraCharge"
                'Function > Put row in and set extra charge

                VerInt_FunctionRowInExtraCharge(SuperDoc, Result)

            Case "FunctionAddRow"
                'Function > Add row

                VerInt_FunctionAddRow(SuperDoc, Result)

            Case "FunctionAddExtraChargeToValueOfGood"
                'Function > Add extra charge to value of goods

                VerInt_FunctionAddExtraChargeToValueOfGood(SuperDoc, Result)

            Case "FunctionSumExtraCharge"
                'Function > Sum extra charge

                VerInt_FunctionSumExtraCharge(SuperDoc, Result)

            Case "FunctionFillPosNetAll"
                'Function > Fill pos net all

                VerInt_FunctionFillPosNetAll(SuperDoc, Result)

            Case "FunctionFillColumn"
                'Function > Fill column by example

                VerInt_FunctionFillColumn(SuperDoc, Result)

                '------------------

            Case "FunctionClearGroupOrColumn"
                'Function > Clear group or column

                VerInt_FunctionClearGroupOrColumn(SuperDoc, Result)

            Case "FunctionReplaceTableWithPositionInformation"
                'Function > Add pos table with pos information

                VerInt_FunctionReplaceTableWithPositionInformation(SuperDoc, Result)

            Case "FunctionReplaceTableFromValueOfGoods"
                'Function > Add pos table from value of goods

                VerInt_FunctionReplaceTableFromValueOfGoods(SuperDoc, Result)

                '------------------

            Case "FunctionCredIdFromOrdernumber"
                'Function > Creditor id from ordernumber

                VerInt_FunctionCredIdFromOrdernumber(SuperDoc, Result)

            Case "FunctionCalculateField"
                'Function > Calculate a certain field

                VerInt_FunctionCalculateField(SuperDoc, Result)

            Case "FunctionCalculate"
                'Function > Calculate

                VerInt_FunctionCalculate(SuperDoc, Result)

            Case "FunctionCalculateCurrent"
                'Function > Calculate currency

                VerInt_FunctionCalculateCurrent(SuperDoc, Result)

            Case "FunctionHandleNonInvoiceDoc"
                'Function > Change from non invoice

                VerInt_FunctionHandleNonInvoiceDoc(SuperDoc, Result)

            ' Any name not listed here throws, including a name a wrapper resolves but this Select
            ' does not handle.
            Case Else
                Throw New ApplicationException("Unkown " & FunctionName)

        End Select


    End Sub

    ''' <summary>
    ''' Moves the net amount of the active position row into extra charges 1, takes it off the value
    ''' of goods, deletes the row, revalidates and puts the focus on a neighbouring row. Any
    ''' exception inside is shown as an error, and ReleaseActiveControl always runs in Finally, so every
    ''' early Exit Sub still releases the control.
    ''' </summary>
    Private Sub VerInt_FunctionRowInExtraCharge(ByVal SuperDoc As SuperDoc, ByVal Result As RID)

        Dim ValueOfGoodsField As Field = Nothing
        Dim ExtraChargeField As Field = Nothing
        Dim PosNetAmountField As Field = Nothing
        Dim PosTable As Table = Nothing

        'Get a ActiveControl
        Try

            'Get a ActiveControl
            If CVerifyCorePointer.GetActiveControl() = False Then

                'No active control
            Else

                'Get current region
                Dim ActiveField As Field = Nothing
                ' Only a field region can be used. Any other region type leaves ActiveField empty,
                ' and the function then does nothing.
                If CVerifyCorePointer.VerifyCore.CurrentRegion.RegionType = ERegionType.RegionType_Field Then
                    ActiveField = CVerifyCorePointer.VerifyCore.CurrentRegion.ToField
                Else
                    ActiveField = Nothing
                End If

                'Got it ?
                If ActiveField Is Nothing Then

                ElseIf ActiveField.Parent.Name <> gFieldMapping.TableOfPositionData Then
                    'this+1 position does not exist
                    ShowMessageBoxError(Utils.Config.GetErrorPattern(307, "Funktion nur in einer Positionszeile möglich!"))
                    ' The edit view is refreshed after the error box, before leaving.
                    CVerifyCorePointer.EditView.Update()
                    Exit Sub

                Else

                    'Get position data
                    If Not gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, PosTable) Then Exit Sub
                    If Not gSPCore.Result_GetRegion(Result, gFieldMapping.ExtraCharges1, ExtraChargeField) Then Exit Sub
                    If Not gSPCore.Result_GetRegion(Result, gFieldMapping.ValueOfGoods, ValueOfGoodsField) Then Exit Sub

                    'Get pos netamount
                    Dim i As Integer = ActiveField.RowIndex
                    Dim pRow As Row = PosTable.Rows(i)
                    ' A row without a total net amount field ends the function without a message.
                    If Not gSPCore.Row_GetRegion(pRow, gFieldMapping.PosTotalNetAmount, PosNetAmountField) Then Exit Sub

                    ' All three amount fields must be at least Corrected. Otherwise nothing is
                    ' changed, so invalid amounts are never moved between fields.
                    If ValueOfGoodsField.State < EFieldState.FieldState_Corrected Or ExtraChargeField.State < EFieldState.FieldState_Corrected Or PosNetAmountField.State < EFieldState.FieldState_Corrected Then
                        'No noemnclature
                        ShowMessageBoxError(Utils.Config.GetErrorPattern(306, "Funktion nicht möglich, da Felder ungültig sind!"))
                        CVerifyCorePointer.EditView.Update()
                        Exit Sub
                    End If

                    'Change value of goods
                    Dim ichActExtraCharge As Decimal = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ExtraChargeField.Value.Text)
                    Dim ichActValueOfGoods As Decimal = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(ValueOfGoodsField.Value.Text)
                    Dim ichActVNetAmount As Decimal = AccPayGlobals.CoreApplication.Utilities.VariantFromAmount(PosNetAmountField.Value.Text)

                    'Get summary field
                    Dim CurRegion As Region = ActiveField
                    ' The focus target is taken before the row is removed, because the row indices
                    ' shift after Remove. It is the next row, or the previous one when the active
                    ' row is the last.
                    If ActiveField.RowIndex < PosTable.Rows.Count - 1 Then
                        CurRegion = PosTable.Rows(ActiveField.RowIndex + 1).Regions(ActiveField.Name)
                    Else
                        CurRegion = PosTable.Rows(ActiveField.RowIndex - 1).Regions(ActiveField.Name)
                    End If

                    'add
                    ichActExtraCharge = Math.Round(ichActExtraCharge + ichActVNetAmount, 2)
                    ExtraChargeField.Value.Text = AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(ichActExtraCharge)
                    'sub
                    ichActValueOfGoods = Math.Round(ichActValueOfGoods - ichActVNetAmount, 2)
                    ValueOfGoodsField.Value.Text = AccPayGlobals.CoreApplication.Utilities.AmountFromVariant(ichActValueOfGoods)

                    'Delete row
                    PosTable.Rows.Remove(ActiveField.RowIndex)

                    'Revalidate table
                    AccPayGlobals.CoreApplication.Validator.NotifyTableRowDeleted(PosTable)
                    ' NotifyTableRowDeleted comes before RevalidateRegion, so the table is
                    ' revalidated after the validator has been told about the removed row.
                    AccPayGlobals.CoreApplication.Validator.RevalidateRegion(PosTable)

                    'Revalidate all
                    Dim Revals As RevalidateRegionList = DXBooster.ObjectFactory.CreateRevalidateRegionList
                    Revals.Add(ValueOfGoodsField)
                    Revals.Add(ExtraChargeField)
                    AccPayGlobals.CoreApplication.Validator.RevalidateRegions(Revals)

                    'Result
                    AccPayGlobals.CoreApplication.DocHandler.TranslateResultState(Result, SuperDoc)
                    ' The result state is translated before the ascending tree is evaluated, in
                    ' the same order as for visited regions above.
                    AccPayGlobals.CoreApplication.Validator.EvaluateAscendingTree(SuperDoc)

                    'Switch now
                    CVerifyCorePointer.Navigator.SetActiveField(CurRegion)

                End If
            End If

        Catch ex As Exception
            ShowMessageBoxError(Utils.Config.GetErrorPattern(0, ex.Message))
        Finally
            'Release
            CVerifyCorePointer.ReleaseActiveControl()
        End Try


    End Sub

#End Region

#End Region

End Class
End Namespace
