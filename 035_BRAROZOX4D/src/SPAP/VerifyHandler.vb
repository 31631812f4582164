' Reacts to events from a verification host as the user enters and leaves documents, navigates,
' works on fields and switches the UI language. Per-document state flows through this class and
' shared globals. Verify_OnDocEnter rebuilds the visited-region set, the table finder and the
' current document state, shows stored workflow and comment messages, and records whether a
' training reference was found. The next Verify_OnEndNavigation then runs the new-training check
' once, guarded by IsAfterOnDocEnter. Field handlers first get the document, super document and
' RID through CVerifyCorePointer.GetComponent, and Verify_OnFieldActivated and Verify_OnFieldExit
' share the training reference value captured on activation.
Imports BRAROZO.X4D.SPAP
Imports BRAROZO.X4D.SPCore
Imports BRAROZO.X4D.SPAP.Utils
Imports Zendelor.AddIn.Verify
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DCID
Imports BRAROZO.X4D.Translations
Imports BRAROZO.X4D.CMLController

Namespace SPAP
	''' <summary>
	''' Handles verify events and delegates functionality to submodules.
	''' </summary>
    Partial Friend Class VerifyHandler

#Region "Variables"
		''' <summary>
		''' Read only in Verify_OnDocEnter. When True, confirming a workflow message moves straight
		''' to the next document. Reset sets it to True.
		''' </summary>
		Private IfMarkedDocumentGo2NextDocument As Boolean
		''' <summary>
		''' Training reference text captured when that field is activated. Verify_OnFieldExit
		''' compares the exited value against it to detect a changed reference.
		''' </summary>
		Private BeforeTrainingId As String
		''' <summary>
		''' Set at the very end of a successful Verify_OnDocEnter and cleared by the first
		''' Verify_OnEndNavigation after it, so the training check there runs once per document
		''' entry.
		''' </summary>
		Private IsAfterOnDocEnter As Boolean
		''' <summary>
		''' Refreshed on document entry and on exit of the reference field, and forced False on that
		''' exit when training is disabled. It is passed to the training check in
		''' Verify_OnEndNavigation.
		''' </summary>
		Private bTrainingIdFound As Boolean
        Private dactylogramStep1Active As Boolean

        'Booster XBooster Custom Menü
        Private lastUILanguageCode As String
        ''' <summary>
        ''' Filled by Reset from CustomBoosterMenu.CreateCustomBoosterMenu, keyed by integer.
        ''' </summary>
        Private vf_XBooster_custom_menu As Dictionary(Of Integer, CustomBoosterMenu)

        Private Vf_Info As CVerifyMenuWrapper
        Private Vf_BoosterMain As CVerifyMenuWrapper
        Private Vf_BoosterMaster As CVerifyMenuWrapper
        Private Vf_BoosterLearn As CVerifyMenuWrapper
        Private Vf_Training As CVerifyMenuWrapper
        Private Vf_Clearing As CVerifyMenuWrapper
        Private Vf_Functions As CVerifyMenuWrapper
        Private Vf_Workflow As CVerifyMenuWrapper
        Private Vf_Support As CVerifyMenuWrapper

        Private LastREValues As CFrmREData = New CFrmREData()
        Private FunctionCalculate_Values As CFrmREData = Nothing
#End Region

#Region "Public Methods"
		''' <summary>
		''' Runs Reset, so a new handler starts from the same defaults as an explicitly reset one.
		''' </summary>
		Public Sub New()
			Reset()
		End Sub

		''' <summary>
		''' Restores the per-document flags, seeds the last applied UI language from configuration
		''' and rebuilds the custom menu dictionary.
		''' </summary>
		Public Sub Reset()
			IfMarkedDocumentGo2NextDocument = True
			BeforeTrainingId = ""
			IsAfterOnDocEnter = False
			bTrainingIdFound = False
            dactylogramStep1Active = True
            lastUILanguageCode = ""

            Dim uiLanguage As String = ""
            Dim locale As String = ""
            ' Both variables are filled by reference. Only the UI language is kept, so a later
            ' language-change event compares against the configured start language rather than an
            ' empty string.
            gBooster.XConfig.GetLanguageSettings(uiLanguage, locale)
            lastUILanguageCode = uiLanguage

            vf_XBooster_custom_menu = CustomBoosterMenu.CreateCustomBoosterMenu()
        End Sub

#End Region

        ''' <summary>
        ''' Normalises the document type field text. If ChangeDocTypeAfterOnComplete reports True,
        ''' nothing more happens. Otherwise the text is searched in the value column of the document
        ''' type table. Only when it is not found there is the key column searched. On a hit, the
        ''' text is replaced by the value column of the first matching row, and the doc-type change
        ''' is applied again. For example, text that matches only the key column of row 7 becomes
        ''' row 7's value text.
        ''' </summary>
        Public Function Verify_Reformat_CheckDocType(ByVal oDocTyp As Zendelor.AddIn.DRID.Field) As Boolean
            Dim SearchMatches() As Integer

            If Utils.Document.ChangeDocTypeAfterOnComplete(oDocTyp) = True Then
                Exit Function
            End If

            SearchMatches = gBooster.FullMatch(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnValue, oDocTyp.Value.Text, 1, 100)

            ' An empty match array (UBound of -1) means the text is not already a known value.
            If UBound(SearchMatches) < 0 Then
                SearchMatches = gBooster.FullMatch(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnKey, oDocTyp.Value.Text, 2, 100)
                If UBound(SearchMatches) >= 0 Then
                    oDocTyp.Value.Text = gCatDB.Select(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnValue, SearchMatches(0))
                    Utils.Document.ChangeDocTypeAfterOnComplete(oDocTyp)
                End If
            End If
        End Function

        ''' <summary>
        ''' When dynamic language is enabled, the language is reset only if the host UI language
        ''' differs from the last one applied. The menu is then rebuilt. If the component role
        ''' contains the configured document separator text, the separator variant is used; InStr
        ''' returns 0 when it is not contained. Either menu is built only if GetComponent succeeds.
        ''' </summary>
        Friend Sub Verify_OnChangeUILanguage()
            If Globals.SPAP.Config.gl_LanguageUseDynamic = True Then
                Dim uiLanguage As String = gSPCore.GetUILanguage()
                If lastUILanguageCode <> uiLanguage Then
                    gBooster.XConfig.ResetLanguage(uiLanguage)
                    lastUILanguageCode = uiLanguage
                End If
            End If
            If InStr(CoreApplication.ComponentRole, Globals.SPAP.Config.gl_Env_DocSeparator) = 0 Then 'Kein Dokumenttrenner
                If CVerifyCorePointer.GetComponent Then
                    VerInt_CreateMenuStructur()
                End If
            Else
                If CVerifyCorePointer.GetComponent Then
                    VerInt_CreateMenuStructur_DocSeparator()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Answers whether the host should create a field. With the training menu switched off, the
        ''' two dactylogram fields are always refused; every other decision goes to EnabledFields.
        ''' </summary>
        Friend Function Verify_OnCreateField(ByVal FieldName As String) As Boolean
            If Not Globals.SPAP.Config.gl_Training_CreateMenu Then
                If FieldName = gFieldMapping.Dactylogram OrElse FieldName = gFieldMapping.DactylogramSafeguard Then
                    Return False
                End If
            End If
            Return Globals.SPAP.Config.EnabledFields.IsEnabled(FieldName)
        End Function

        Friend Sub Verify_OnDocEnter()
            ' Must be read before the Reset on the next line clears the set. When it holds, the
            ' stored VisitedRegions property is ignored and the list is rebuilt from region states
            ' below.
            Dim AlleRegionBesucht As Boolean = Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ")
            Globals.SPAP.VisitedRegions.Reset()
            dactylogramStep1Active = True

            Dim oDoc As Zendelor.AddIn.DCore.Document = Nothing
            Dim oDCoreSD As SuperDoc = Nothing
            Dim oRID As Zendelor.AddIn.DRID.RID = Nothing

            ' Releasing first makes the following GetComponent acquire the references anew for the
            ' document being entered.
            CVerifyCorePointer.ReleaseComponent()

            If (CVerifyCorePointer.GetComponent(oDoc, oDCoreSD, oRID) = True) Then
                CRegionTagManager.Regionname = Globals.SPAP.Config.gl_RegionNameMessages

                ' The table search mode is read per creditor level from this RID. A table finder
                ' is initialised only in mode TS_On and only when a position table region exists.
                ' Verify_OnEndNavigation does its position handling only when the mode is not
                ' TS_On.
                Globals.SPAP.Config.TableSearchMode.ReadConfig_CreditorLevel(oRID)
                If Globals.SPAP.Config.TableSearchMode.GetMode() = SPAPTableSarchMode.Mode.TS_On Then
                    If Not oDCoreSD Is Nothing AndAlso Not oRID Is Nothing AndAlso oRID.Regions.ItemExists(gFieldMapping.TableOfPositionData) Then
                        Globals.SPAP.TableFinder = Utils.Table.GetInitializedTableFinder(oDCoreSD, oRID)
                    End If
                End If

                Dim DocWasVisited As String
                If AlleRegionBesucht Then
                    DocWasVisited = ""
                Else
                    DocWasVisited = gSPCore.LoadDocModelSPAPProperty(oDCoreSD, "VisitedRegions", "")
                End If
                ' This branch runs when nothing is stored or a rebuild is forced. Each region
                ' whose state is at least preprocessed counts as visited. The names are saved back
                ' as a semicolon-terminated list, for example regions A and B give "A;B;". With no
                ' RID, nothing is saved.
                If DocWasVisited.Trim = "" Then
                    If Not IsNothing(oRID) Then

                        For Each oRgnx As Zendelor.AddIn.DRID.Region In oRID.Regions

                            If CInt(oRgnx.State) >= CInt(ERegionState.rgStatePreprocessed) Then
                                Globals.SPAP.VisitedRegions.Add(oRgnx.Name)

                                DocWasVisited = DocWasVisited & oRgnx.Name & ";"

                            End If
                        Next

                        gSPCore.SaveDocModelSPAPProperty(oDCoreSD, "VisitedRegions", DocWasVisited, True)

                    End If
                Else
                    ' Empty entries are dropped, so the trailing separator in "A;B;" yields just A
                    ' and B.
                    Dim yx() As String = DocWasVisited.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    For Each rgn As String In yx
                        Globals.SPAP.VisitedRegions.Add(rgn)
                    Next
                End If

                ' Runs before the document null check, so the document state is updated even when
                ' no Document object came back.
                Globals.SPAP.CurrentDocState.EnterNewDoc(oDCoreSD)


                ' Leaving here keeps IsAfterOnDocEnter False, so Verify_OnEndNavigation skips its
                ' training check for this entry.
                If oDoc Is Nothing Then Exit Sub

                If gSupportLogAccPay = True Then
                    log2Log("Verify_OnDocEnter", "Enter document " & oDoc.Id, SupportLogEventType.DebugEvent)
                End If

                Dim strMsg As String = ""
                If Not IsNothing(oRID) Then
                    ' The pattern update runs only when the messages region exists. Any text it
                    ' returns in strMsg is shown as an error box, and strMsg is passed on again to
                    ' PatternLoadFromDocProperty below.
                    If oRID.Regions.ItemExists(Globals.SPAP.Config.gl_RegionNameMessages) Then
                        gBooster.PatterUpdate(oDCoreSD, oRID, strMsg)
                        If strMsg <> "" Then
                            CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, strMsg, gBooster.GetErrorPattern(253, "Sprachumsetzungsfehler", "").Text)
                        End If
                    End If
                End If

                'Prüfen ob Workflow Info vorliegt, wenn, dann nach verify springen 
                If CoreApplication.Config.DocPropertyExists(1, "SplitOut") Then
                    ' With the SplitOut flag set, the stored reason is shown with Ok and Delete
                    ' buttons; the plain strMsg is used when no text block was loaded. Ok
                    ' navigates to the next document and returns at once, skipping the comment,
                    ' company code and training steps. Delete clears both the stored reason and
                    ' the flag, then tells the user.
                    If CBool(oDCoreSD.UserProperty("SplitOut")) Then
                        Dim oTextBlock As CLanguageTransformer = Nothing
                        gBooster.PatternLoadFromDocProperty(oDCoreSD, oRID, "SPMsg", "SplitOutReason", oTextBlock, strMsg)
                        Dim sMessage As String
                        If Not oTextBlock Is Nothing Then
                            sMessage = oTextBlock.Text
                        Else
                            sMessage = strMsg    'Fallback für alte Workflow Infos 
                        End If
                        If sMessage <> "" Then
                            'Debug
                            If gSupportLogAccPay = True Then
                                log2Log("Verify_OnDocEnter", "Doc " & oDoc.Id & ":Workflow:" & sMessage, SupportLogEventType.DebugEvent)
                            End If

                            If ShowBoosterMessageBoxYesNo(sMessage, Utils.Config.GetErrorPattern(400, "Ok", ""), Utils.Config.GetErrorPattern(401, "Löschen", ""), Utils.Config.GetErrorPattern(167, "Workflowinformation", "")) Then
                                If IfMarkedDocumentGo2NextDocument = True Then
                                    CVerifyCorePointer.Navigator.NextDocument()
                                    Exit Sub
                                End If
                            Else
                                gBooster.PatternStore2DocProperty(oDCoreSD, oRID, "SPMsg", "SplitOutReason", Nothing)
                                oDCoreSD.UserProperty("SplitOut") = False
                                ShowMessageBoxInformation(Utils.Config.GetErrorPattern(190, "Workflowmarkierung wurde entfernt", ""), gBooster.GetErrorPattern(167, "Workflowinformation", ""))

                            End If
                        End If
                    Else
                        ' Without the flag, a leftover reason is still shown. Delete clears only
                        ' the stored reason; Ok keeps it and the document stays open.
                        Dim oTextBlock As CLanguageTransformer = Nothing
                        gBooster.PatternLoadFromDocProperty(oDCoreSD, oRID, "SPMsg", "SplitOutReason", oTextBlock, strMsg)
                        Dim sMessage As String
                        If Not oTextBlock Is Nothing Then
                            sMessage = oTextBlock.Text
                        Else
                            sMessage = strMsg    'Fallback für alte Workflow Infos 
                        End If
                        If sMessage <> "" Then
                            'Debug
                            If gSupportLogAccPay = True Then
                                log2Log("Verify_OnDocEnter", "Doc " & oDoc.Id & ":Workflow:" & sMessage, SupportLogEventType.DebugEvent)
                            End If

                            If ShowBoosterMessageBoxYesNo(sMessage, Utils.Config.GetErrorPattern(400, "Ok", ""), Utils.Config.GetErrorPattern(401, "Löschen", ""), Utils.Config.GetErrorPattern(167, "Workflowinformation", "")) Then
                            Else
                                gBooster.PatternStore2DocProperty(oDCoreSD, oRID, "SPMsg", "SplitOutReason", Nothing)
                            End If
                        End If

                    End If
                End If

                ' The verify comment is shown in the same Ok/Delete box. A False answer (the
                ' second button) blanks the property; Ok keeps it for the next entry.
                If Not oDCoreSD Is Nothing AndAlso Not IsNothing(oDCoreSD.UserProperty("VerifyComment")) AndAlso CStr(oDCoreSD.UserProperty("VerifyComment")) <> "" Then
                    If gSupportLogAccPay = True Then
                        log2Log("Verify_OnDocEnter", "Doc " & oDoc.Id & ":VerifyComment:" & CStr(oDCoreSD.UserProperty("VerifyComment")), SupportLogEventType.DebugEvent)
                    End If

                    If Not ShowBoosterMessageBoxYesNo(CStr(oDCoreSD.UserProperty("VerifyComment")), Utils.Config.GetErrorPattern(400, "Ok", ""), Utils.Config.GetErrorPattern(401, "Löschen", ""), Utils.Config.GetErrorPattern(166, "Dokument Statusmeldung", "")) Then
                        oDCoreSD.UserProperty("VerifyComment") = ""
                    End If
                End If

                ' Overwrites the shared company code for each entered document; it falls back to
                ' empty when the property is missing.
                Globals.SPAP.Config.gl_doc_Companycode = gSPCore.LoadDocModelProperty(oDCoreSD, "CompanyCode", "")
                ' Kept for the one-time training check in Verify_OnEndNavigation.
                bTrainingIdFound = gBooster.CheckAndSetIfTrainingIdWasFound(gTraining.referenceField)
                If gSupportLogAccPay = True Then
                    log2Log("Verify_OnDocEnter", "Doc " & oDoc.Id & ":CreditorFound:" & CStr(bTrainingIdFound), SupportLogEventType.DebugEvent)
                End If

                ' Runs only when a reference was found and either support log is on. The trained,
                ' clearing and post-processing summaries are split at CRLF before logging.
                If bTrainingIdFound AndAlso (gSupportLogCreditorSettings Or gSupportLogAccPay) Then
                    log2Log("Verify_OnDocEnter", Split("Doc " & oDoc.Id & "::" & VerInt_GetTrainedInformation(gBooster.GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!", "")), vbCrLf), SupportLogEventType.DebugEvent)
                    log2Log("Verify_OnDocEnter", Split("Doc " & oDoc.Id & "::" & gBooster.GetXClearingFieldInformationOfCreditor(gBooster.GetErrorPattern(155, "Bestätigung für |1~S|2~S", ""), gBooster.GetErrorPattern(156, "Keine Bestätigung für |1~S", ""), Nothing), vbCrLf), SupportLogEventType.DebugEvent)
                    log2Log("Verify_OnDocEnter", Split("Doc " & oDoc.Id & "::" & gBooster.GetXBoostFieldInformationOfCreditor(gBooster.GetErrorPattern(157, "Nachbearbeitung für |1~S|2~S", ""), gBooster.GetErrorPattern(158, "Keine Nachbearbeitung für |1~S", ""), Nothing), vbCrLf), SupportLogEventType.DebugEvent)
                End If

                ' Set last, so only an entry that passes every earlier exit arms the training
                ' check.
                IsAfterOnDocEnter = True

            End If
        End Sub

        ''' <summary>
        ''' Writes the current user name into the LastUser region when that region exists. It skips
        ''' the write when there is no user name, document or RID. Every path releases the
        ''' component, including a failed GetComponent.
        ''' </summary>
        Friend Sub Verify_OnDocExit(ByVal DocCheck As Boolean)
            Dim oDoc As Zendelor.AddIn.DCore.Document = Nothing
            Dim oRid As RID = Nothing
            Dim oDCoreSD As SuperDoc = Nothing
            If (CVerifyCorePointer.GetComponent(oDoc, oDCoreSD, oRid) = True) Then
                If Len(gBooster.CurrentUserName) = 0 Then CVerifyCorePointer.ReleaseComponent() : Exit Sub
                If oDoc Is Nothing Then CVerifyCorePointer.ReleaseComponent() : Exit Sub
                If oRid Is Nothing Then CVerifyCorePointer.ReleaseComponent() : Exit Sub
                If oRid.Regions.ItemExists("LastUser") Then
                    oRid.Regions("LastUser").ToField.Value.Text = gBooster.CurrentUserName
                End If
            End If
            CVerifyCorePointer.ReleaseComponent()
        End Sub

        ''' <summary>
        ''' The first navigation after a document entry runs the training check with the doc-enter
        ''' setting. Then, when table search is not TS_On, navigation is redirected in two cases.
        ''' One is a current region name that starts with "POS" (case-insensitive) but does not
        ''' exist in the RID, for example a removed "Pos_3_Amount". The other is no current region
        ''' while the active control is the position table.
        ''' </summary>
        Friend Sub Verify_OnEndNavigation(ByVal Mode As ENavigationMode)
            If IsAfterOnDocEnter = True Then

                IsAfterOnDocEnter = False

                If gTraining.isEnabled Then
                    CheckIfNewTrainingExists(Globals.SPAP.Config.gl_TrainingExists_OnDocEnter, bTrainingIdFound)
                End If
            End If

            If Globals.SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On Then
                Try
                    Dim oDoc As Zendelor.AddIn.DCore.Document = Nothing
                    Dim oRid As Zendelor.AddIn.DRID.RID = Nothing
                    Dim oDCoreSD As SuperDoc = Nothing
                    If (CVerifyCorePointer.GetComponent(oDoc, oDCoreSD, oRid) = True) Then
                        If Utils.Verify.GetCurrentRegionName(True) <> "" Then
                            If (Not oRid Is Nothing) AndAlso oRid.Regions.ItemExists(Utils.Verify.GetCurrentRegionName(True)) = False AndAlso UCase(Left(Utils.Verify.GetCurrentRegionName(True), 3)) = "POS" Then
                                VerInt_NavigateAgain2Group(oDoc, oDCoreSD, oRid, Mode)
                            End If
                        Else
                            If CVerifyCorePointer.GetActiveControl Then
                                If Not CVerifyCorePointer.ActiveControl Is Nothing Then
                                    If CVerifyCorePointer.ActiveControl.Name = gFieldMapping.TableOfPositionData Then
                                        VerInt_NavigateAgain2Group(oDoc, oDCoreSD, oRid, Mode)
                                    End If
                                End If
                            End If
                            ' Pairs with GetActiveControl, which is called only in this branch.
                            CVerifyCorePointer.ReleaseActiveControl()
                        End If
                    End If
                Catch ex As Exception
                    ' Exceptions are rewrapped as ApplicationException. When an inner exception
                    ' exists, the stack trace is added to the message.
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbCrLf & ex.StackTrace, ex)
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Hides the support dialog and prepares the booster before releasing the document. A
        ''' failure while releasing is swallowed so exit is not interrupted.
        ''' </summary>
        Friend Sub Verify_OnExit()
            'Supportdialog immer schließen
            gBooster.HideSupportDialog()
            'booster vorbereiten
            gBooster.PrepareOnExit()
            'doc freigeben
            Try
                CVerifyCorePointer.ReleaseComponent()
            Catch ex0 As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Sets up the control when it gets focus. The document type field gets script completions
        ''' and custom DB lookup without the alternatives list. Order number fields in search mode 1
        ''' get the same when order numbers are shown; otherwise they show alternatives only if any
        ''' exist. All other fields show alternatives only if any exist. The list opens by itself
        ''' when alternatives exist, the option is on, and the field is empty or its region is below
        ''' the preprocessed state.
        ''' </summary>
        Friend Sub Verify_OnFieldActivated(ByVal Field As Zendelor.AddIn.Verify.Control)
            If Field.Region Is Nothing Then Exit Sub

            Dim oDoc As Zendelor.AddIn.DCore.Document = Nothing
            Dim oRid As Zendelor.AddIn.DRID.RID = Nothing
            Dim oDCoreSD As SuperDoc = Nothing
            Dim strMsg As String

            If (CVerifyCorePointer.GetComponent(oDoc, oDCoreSD, oRid) = True) Then
                Dim oneField As Zendelor.AddIn.DRID.Field = Field.Region.ToField
                If Field.Name = gFieldMapping.DocumentType Then
                    'Activate Scripting
                    Field.ScriptCompletionsEnabled = True
                    Field.ShowFieldAlternatives = False
                    Field.CustomDBEnabled = True

                ElseIf Globals.SPAP.Config.gl_OrderNumberSearchMode = 1 And Field.Name = gFieldMapping.OrderNumber Or Globals.SPAP.Config.gl_OrderNumberSearchMode = 1 And Field.Name = gFieldMapping.PosOrderNumber Then
                    If Globals.SPAP.Config.gl_ShowOrderNumbers Then
                        'Activate Scripting
                        Field.ScriptCompletionsEnabled = True
                        Field.ShowFieldAlternatives = False
                        Field.CustomDBEnabled = True
                    Else
                        Field.ShowFieldAlternatives = AlternativesExists(oneField)
                        Field.CustomDBEnabled = True
                    End If
                Else
                    Field.ShowFieldAlternatives = AlternativesExists(oneField)
                End If

                If Field.Name = gTraining.referenceField Then
                    'put content of trainingid to var, if change. then do message
                    If Field.Region Is Nothing Then
                        BeforeTrainingId = ""
                    Else
                        BeforeTrainingId = oneField.Value.Text
                    End If
                End If

                'Alternativliste anzeigen
                If AlternativesExists(oneField) AndAlso Globals.SPAP.Config.gl_ShowAltListAutomaticIfEmpty AndAlso (Len(Field.Text) = 0 Or CInt(Field.Region.State) < CInt(ERegionState.rgStatePreprocessed)) Then
                    Field.ShowList()
                End If

                strMsg = ""
                Try
                    ' Builds the status text for a non-reference field from up to three pattern
                    ' texts (trained, clearing, post-processing), joined by single spaces and
                    ' trimmed. Any exception blanks it.
                    If gTraining.isEnabled AndAlso Field.Name <> gTraining.referenceField AndAlso IsFieldTrained(oneField) = True Then
                        strMsg = gBooster.GetErrorPattern(79, " Trainiert! ", "").Text
                    End If
                    If gTraining.isEnabled AndAlso (Field.Name <> gTraining.referenceField) Then
                        If gBooster.IsClearingField(oneField) Then
                            strMsg = Trim(strMsg & " " & gBooster.GetErrorPattern(80, " Bestätigung!", "").Text)
                        End If
                        If gBooster.IsXBoostField(Field.Region) Then
                            strMsg = Trim(strMsg & " " & gBooster.GetErrorPattern(81, " Nachbearbeitungsfeld!", "").Text)
                        End If
                    End If
                Catch ex As Exception
                    strMsg = ""
                End Try
                If IsNothing(strMsg) Or strMsg = "" Then
                    ' A blank-padded string sent as an unknown message overwrites the previous
                    ' status text.
                    CVerifyCorePointer.VerifyCore.SendStringMessage("                                           ", 0, EMessageType.vfUnknownMessage)

                Else
                    CVerifyCorePointer.VerifyCore.SendStringMessage(strMsg, 0, EMessageType.vfWarningMessage)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Thin wrappers over the shared VisitedRegions set, which Verify_OnDocEnter also fills and
        ''' persists.
        ''' </summary>
        Friend Sub Verify_VisitedRegions_Add(ByVal RegionName As String)
            Globals.SPAP.VisitedRegions.Add(RegionName)
        End Sub

        Friend Sub Verify_VisitedRegions_HasVisited(ByVal RegionName As String)
            Globals.SPAP.VisitedRegions.HasApprove(RegionName)
        End Sub

        Friend Sub Verify_VisitedRegions_Reset()
            Globals.SPAP.VisitedRegions.Reset()
        End Sub

        ''' <summary>
        ''' Marks the region as visited before GetComponent, so it counts even if that call fails.
        ''' For position order items and creditor ids, anything from the first '#' onward is cut
        ''' off; "4711 # Text" becomes "4711". If the text equals an alternative, the field takes
        ''' that alternative with its sheet index and side. The region is then revalidated, and only
        ''' the first match is used.
        ''' </summary>
        Friend Sub Verify_OnFieldChange(ByVal FieldControl As Zendelor.AddIn.Verify.Control)
            Dim oDoc As Zendelor.AddIn.DCore.Document = Nothing
            Dim oRid As Zendelor.AddIn.DRID.RID = Nothing
            Dim oDCoreSD As SuperDoc = Nothing

            Verify_VisitedRegions_Add(FieldControl.Name)

            If (CVerifyCorePointer.GetComponent(oDoc, oDCoreSD, oRid) = True) Then
                log_debug("OnFieldChange", "OnFieldChange")
                Dim iPos As Integer

                'artikel trim'en
                If FieldControl.Region.Name = gFieldMapping.PosOrderItem Or FieldControl.Region.Name = gFieldMapping.CreditorId Then
                    iPos = InStr(FieldControl.Text, "#")
                    If iPos > 0 Then
                        FieldControl.Text = Trim(Left(FieldControl.Text, iPos - 1))
                    End If
                End If

                Dim oField As Zendelor.AddIn.DRID.Field
                Dim oRegion As Zendelor.AddIn.DRID.Region
                oField = FieldControl.Region.ToField
                oRegion = FieldControl.Region

                ' Captured before Assign, so the image view is refreshed only when the chosen
                ' alternative lies on another sheet.
                Dim iCurrentIndex As Integer = oField.Value.SheetIndex

                For Each oAlt As Zendelor.AddIn.DRID.Value In oField.Alternatives
                    If oAlt.Text = FieldControl.Text Then
                        oField.Value.Assign(oAlt)

                        oField.Value.SheetIndex = oAlt.SheetIndex
                        oField.Value.SheetSide = oAlt.SheetSide

                        CoreApplication.Validator.RevalidateRegion(oRegion)

                        If (iCurrentIndex = oAlt.SheetIndex) Then
                        Else

                            If Not IsNothing(CVerifyCorePointer.ImageView) Then
                                CVerifyCorePointer.ImageView.Update()
                            End If

                        End If
                        Exit For
                    End If
                Next

                'CreditorId geändert --> ust-id kontrollieren
                If (FieldControl.Region.Name = gFieldMapping.CreditorId) Then
                    ' Runs when the creditor id changed and the sales tax id field is empty with
                    ' more than one alternative. Each alternative's tax id is looked up in
                    ' creditor data together with the entered creditor id. The first hit is
                    ' assigned, revalidated and propagated through result state and tree
                    ' evaluation, and the handler then returns.
                    If oRid.Regions.ItemExists(gFieldMapping.CreditorSalesTaxId) Then
                        Dim taxId_Field As Zendelor.AddIn.DRID.Field = oRid.Regions.Item(gFieldMapping.CreditorSalesTaxId).ToField
                        If taxId_Field.Value.Text = "" Then
                            If taxId_Field.Alternatives.Count > 1 Then
                                For Each oTaxIdAlt As Zendelor.AddIn.DRID.Value In taxId_Field.Alternatives
                                    Dim SearchMatches() As Integer = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnSalesTaxId, FieldControl.Text, oTaxIdAlt.Text, 1, 3, 10)
                                    If UBound(SearchMatches) >= 0 Then
                                        taxId_Field.Value.AssignEx(oTaxIdAlt)
                                        CoreApplication.Validator.RevalidateRegion(taxId_Field.ToRegion)
                                        CoreApplication.DocHandler.TranslateResultState(oRid, oDCoreSD)
                                        CoreApplication.Validator.EvaluateAscendingTree(oDCoreSD)
                                        Exit Sub
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If

            End If
        End Sub

        ''' <summary>
        ''' For float regions, non-empty numeric text with no comma or period is rewritten in the
        ''' host amount format and revalidated; "1500" passes 1500.0 to AmountFromVariant. Text with
        ''' separators is left alone. For the training reference, the check runs when the value
        ''' differs from the one captured on activation and the state is above unvalidated.
        ''' </summary>
        Friend Function Verify_OnFieldExit(ByVal Field As Zendelor.AddIn.DRID.Field) As EReturnValue
            Dim oRegTemp As RegionTemplate
            Dim result As EReturnValue
            Try
                oRegTemp = CoreApplication.Config.CID.RegionTemplates(Field.Name)
                If oRegTemp.RegionType = Zendelor.AddIn.DRID.ERegionType.regTypeFloat Then
                    If Len(Trim(Field.Value.Text)) > 0 Then
                        If InStr(Field.Value.Text, ",") = 0 And InStr(Field.Value.Text, ".") = 0 And MyIsNumeric(Field.Value.Text) = True Then
                            ' CDec throws on text outside the Decimal range. The exception is
                            ' passed on to the caller below as an ApplicationException.
                            Field.Value.Text = CoreApplication.Utilities.AmountFromVariant(CDbl(CDec(Field.Value.Text)))
                            CoreApplication.Validator.RevalidateRegion(Field.ToRegion)
                        End If
                    End If
                End If
                If Field.Name = gTraining.referenceField Then
                    'Trainings Variable neu bestimmen
                    If CInt(Field.State) > CInt(ERegionState.rgStateUnvalidated) Then
                        If BeforeTrainingId <> Field.Value.Text Then
                            ' Clearing the asked flag lets CheckIfNewTrainingExists ask again for
                            ' the new reference value.
                            Globals.SPAP.CurrentDocState.TrainingExists_Asked = False

                            CheckIfNewTrainingExists(Globals.SPAP.Config.gl_TrainingExists_OnNewValidLiefId, True)
                        End If
                    End If

                    ' An emptied reference clears the captured value, so the next non-empty value
                    ' counts as a change.
                    If Field.Value.Text = "" Then BeforeTrainingId = ""

                    If gTraining.isEnabled = True Then
                        bTrainingIdFound = gBooster.CheckAndSetIfTrainingIdWasFound(gTraining.referenceField)
                    Else
                        bTrainingIdFound = False
                    End If
                End If

                result = EReturnValue.RET_OK
            Catch ex As Exception
                ' Any failure, including the decimal conversion above, reaches the caller as an
                ' ApplicationException; otherwise the result is RET_OK.
                Throw New ApplicationException(ex.Message, ex)
            End Try

            Return result
        End Function

    End Class
End Namespace
