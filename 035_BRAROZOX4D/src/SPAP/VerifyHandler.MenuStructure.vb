' Builds the verifier's menu bar and wires each item to a handler function.
' VerInt_ResetAllVerifyMenuPointers first replaces the nine CVerifyMenuWrapper fields, taking each
' one's CreateMenu flag from configuration. One of two builders then checks whether the user is a
' supervisor and adds top-level menus through VerInt_AddMenuEntry, which stores the menu's
' position and index in its wrapper. VerInt_AddSubMenuEntry reads that stored position, so a
' wrapper's top-level entry must be added before its items. Each item's returned value is kept in
' the wrapper under a string identifier, and all items of one wrapper share that wrapper's
' SplitterFunction name.
Imports System.Windows.Forms
Imports Zendelor.AddIn
Imports Zendelor.AddIn.Verify
Imports BRAROZO.X4D.CAT
Imports BRAROZO.X4D.SPAP.Utils
Imports Zendelor.DCID.Interop
Imports Zendelor.Scripting.Interop
Imports Zendelor.DCore.Interop
Imports Zendelor.DRID.Interop
Imports Zendelor.AddIn.Core
Imports Zendelor.LibDGraph2.Interop
Imports AccPayGlobals
Imports BRAROZO.X4D.SPCore

Namespace SPAP
Partial Friend Class VerifyHandler

#Region "Member"

#End Region

#Region "Create Menu Structure"
	''' <summary>
	''' Builds the full verifier menu set: Info, Support, Functions, Workflow, Training, Clearing,
	''' custom booster functions, and the three booster menus. Menus with creditor-specific content
	''' also require training to be enabled.
	''' </summary>
	Private Sub VerInt_CreateMenuStructur()
		OutputDebugString("SPAPCore::VerInt_CreateMenuStructur - Enter")
		' Must run first: it recreates every wrapper, so no position or entry from an earlier
		' build survives into this one.
		VerInt_ResetAllVerifyMenuPointers()

		' Every supervisor check below reads this local variable, so the override on the next
		' lines widens all of them at once, including the system-wide dactylogram delete.
		Dim IsSupervisor As Boolean = VerInt_IsSupervisor()

		' --------------------
		' Anmerkung: sobald das LAUFENDE Training, etc. verwendet wird, ist der CurrentUserSubMenuOverrider mit 
		' Obacht zu verwenden (da sonst z.B. auch andere User zugriff bekommen auf diese Trainings und infolge 
		' dann irrtümlich alle Trainings löschen könnten, etc) - Es wäre ohnehin wenig sinnvoll, jedes Training 
		' doppelt ausführen - bzw. wäre es dann besser, bereits auf Dokumentseparationsebene eigene Trainingsdokumente 
		' zu verwenden.

		If AccPayGlobals.Globals.SPAP.Config.gl_CurrentUserSubMenuOverrider = True Then
			IsSupervisor = True 'Unless this is used, for example this currentuser... will delete everyone from doing the training, etc - if this is a issue we should seperate the trainings to the docsep level
		End If

		' This reduces to "supervisor, or submenus not restricted to supervisors". For example, a
		' non-supervisor with gl_ShowSubmenuOnlyInSupervisor = True gets no menus at all, while
		' the same user with False gets every menu whose own flags allow it.
		If (IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowSubmenuOnlyInSupervisor = False)) Then

			OutputDebugString("SPAPCore::VerInt_CreateMenuStructur - Checking parameter")
			' Records the verifier core's version in the booster support object before any menu is
			' built.
			gDBooster.Support.VerifyVersion = VerifyCore.Version
			' ------------------------------------------------------
			' Info menu
			If Vf_Info.CreateMenu AndAlso gTraining.isEnabled _
			  AndAlso ((IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowCreditorSpecificaOnlyInSupervisor = False))) _
			  AndAlso VerInt_AddMenuEntry(Vf_Info, 152, "Information", 6) Then

				' Reached only when Info's config flag is set, training is enabled, the
				' creditor-specific gate passes and the top-level "Information" entry was added. A
				' failed top-level add short-circuits the AndAlso chain, so these items are
				' skipped.
				VerInt_AddSubMenuEntry(Vf_Info, "InfoTraining", 105, "Training")
				VerInt_AddSubMenuEntry(Vf_Info, "InfoClearing", 113, "Bestätigungsfeld")
				VerInt_AddSubMenuEntry(Vf_Info, "InfoBooster", 114, "Nachbearbeitung")
				VerInt_AddSubMenuEntry(Vf_Info, "InfoAll", 130, "Kreditorspezifische Informationen")
			End If
			' ------------------------------------------------------
			' Support menu
			If Vf_Support.CreateMenu And CVerifyGUI.IsNativeVerify(VerifyCore) Then
				' The Support menu needs both its config flag and the native verifier. The plain
				' And evaluates IsNativeVerify even when CreateMenu is False.
				If VerInt_AddMenuEntry(Vf_Support, 168, "Support", 6) Then
					VerInt_AddSubMenuEntry(Vf_Support, "SupportDialog", 169, "Support Dialog")
					VerInt_AddSubMenuEntry(Vf_Support, "SupportLogAccPay", 170, "Logging AccPay")
					VerInt_AddSubMenuEntry(Vf_Support, "SupportLogBooster", 171, "Logging Booster")

					' CreditorSettings
					VerInt_AddSubMenuEntry(Vf_Support, "SupportLogCreditorSettings", 172, "Logging Creditorspezifika")

					' The two exception items appear only when a nonzero debug mask is configured.
					If AccPayGlobals.Globals.SPAP.Config.gl_SPAPDebugMask <> 0 Then
						VerInt_AddSubMenuEntry(Vf_Support, "SupportException", 173, "Erzeuge Exception")
						VerInt_AddSubMenuEntry(Vf_Support, "SupportClearException", 220, "Lösche alle Exceptions")
					End If

				End If
			End If
			' ------------------------------------------------------
			'-----------------------------------------------------------------create a second "extras" menu
			If Vf_Functions.CreateMenu Then
				OutputDebugString("SPAPCore::VerInt_CreateMenuStructur - Create menu extras")
				' Functions is added with menu index 7, while Info and Support use 6. The index is
				' passed to the verifier core and kept as ParentMenuIndex for the items.
				If VerInt_AddMenuEntry(Vf_Functions, 160, "Funktionen", 7) Then
					OutputDebugString("SPAPCore::VerInt_CreateMenuStructur - Menu extras created")
					' The trailing arguments set the keyboard shortcut for the item. Here, F2 with
					' no modifier triggers the row-to-extra-charge function.
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionRowInExtraCharge", 89, "Zeile in NK umwandeln", EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyF2)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionAddRow", 90, "Zeile zu vorheriger Zeile addieren", EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyF3)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionAddExtraChargeToValueOfGood", 91, "NK/Rabatt auf Warenwert anrechnen", EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyF5)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionSumExtraCharge", 92, "NK zusammenziehen", EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyF6)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionFillPosNetAll", 93, "Menge und gesamt Preis anhand Einzelpreis ableiten", EKeyShift.vfAlt, EKeyCode.vfKeyM)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionFillColumn", 94, "Tabellenspalte füllen", EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyF9)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionClearGroupOrColumn", 95, "Maske/Tabellenspalte löschen", EKeyShift.vfControl, EKeyCode.vfKeyF9)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionReplaceTableWithPositionInformation", 96, "Tabelle ersetzen anhand Bestellnummer und Ekpo")
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionReplaceTableFromValueOfGoods", 97, "Tabelle ersetzen anhand des Warenwertes")
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionCredIdFromOrdernumber", 98, "Lieferanten Id aus Bestellnummer ableiten", EKeyShift.vfControl, EKeyCode.vfKeyF1)
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionCalculateField", 131, "Feld neu berechnen", EKeyShift.vfAlt, EKeyCode.vfKeyC)
					' The calculate items are added only under the native verifier, even though
					' the rest of the Functions menu is not gated this way.
					If (CVerifyGUI.IsNativeVerify(VerifyCore)) Then
						VerInt_AddSubMenuEntry(Vf_Functions, "FunctionCalculate", 132, "Berechne", EKeyShift.vfAlt, EKeyCode.vfKeyT)
						VerInt_AddSubMenuEntry(Vf_Functions, "FunctionCalculateCurrent", 133, "Berechne mit aktuellem Feld", EKeyShift.vfAlt, EKeyCode.vfKeyR)
					End If
					' Kind of "undo/cancel" for verifier
					VerInt_AddSubMenuEntry(Vf_Functions, "FunctionHandleNonInvoiceDoc", 262, "Dokument nicht als Rechnung verarbeiten", EKeyShift.vfControl, EKeyCode.vfKeyN)

				End If
			End If
			' ------------------------------------------------------
			' Workflow menu
			If Vf_Workflow.CreateMenu _
			AndAlso VerInt_AddMenuEntry(Vf_Workflow, 164, "Workflow", 7) Then

				' The short-term resubmission item is offered only when document property
				' "SplitOut" exists at level 1 in the core application config.
				If CoreApplication.Config.DocPropertyExists(1, "SplitOut") Then
					VerInt_AddSubMenuEntry(Vf_Workflow, "WorkflowWait1", 106, "Dokument auf kurzzeitige Wiedervorlage legen", EKeyShift.vfAlt, EKeyCode.vfKeyF10)
				End If

				VerInt_AddSubMenuEntry(Vf_Workflow, "WorkflowSupervisor", 256, "Dokument markieren und später zum Supervisor schicken")
				' The empty argument leaves KeyShift at its default vfKeyShiftNone, so plain F10
				' is the shortcut. Alt+F10 and Ctrl+F10 go to the neighbouring items.
				VerInt_AddSubMenuEntry(Vf_Workflow, "WorkflowSupervisorWithComment", 259, "Dokument kommentiert markieren und später zum Supervisor schicken", , EKeyCode.vfKeyF10)
				VerInt_AddSubMenuEntry(Vf_Workflow, "WorkflowAnalyzeNow", 108, "Stapel sofort neu analysieren", EKeyShift.vfControl, EKeyCode.vfKeyF10)

			End If
			' ------------------------------------------------------
			' Training menu
			'-----------------------------------------------------------modified 03.04.2006(CreditorSettings)
			If Vf_Training.CreateMenu AndAlso gTraining.isEnabled _
				AndAlso ((IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowCreditorSpecificaOnlyInSupervisor = False))) _
				 AndAlso VerInt_AddMenuEntry(Vf_Training, 163, "Training", 7) Then

				' The F12 family separates training variants by modifier: none trains the field,
				' Alt trains without a content check, and Ctrl cancels the field training.
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingTrainField", 99, "Feld trainieren", EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyF12)
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingTrainFieldNoCheck", 174, "Feld trainieren ohne Inhaltsprüfung", EKeyShift.vfAlt, EKeyCode.vfKeyF12)
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingDeleteTrainField", 100, "Feld-Training stornieren", EKeyShift.vfControl, EKeyCode.vfKeyF12)
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingDeleteAllTrainField", 175, "Alle Feld-Trainings löschen")

				' The dactylogram items depend on that field being enabled in the SPAP
				' configuration, independently of the menu's own flag.
				If AccPayGlobals.Globals.SPAP.Config.EnabledFields.Dactylogram.isEnabled = True Then
					VerInt_AddSubMenuEntry(Vf_Training, "TrainingDactylogramTrain", 178, "Daktylogram trainieren")
					VerInt_AddSubMenuEntry(Vf_Training, "TrainingDactylogramCount", 177, "Zähle Daktylogramme")
					VerInt_AddSubMenuEntry(Vf_Training, "TrainingDactylogramDelete", 176, "Daktylogramme löschen")
					' The system-wide delete is limited to supervisors. This includes users
					' promoted by gl_CurrentUserSubMenuOverrider.
					If IsSupervisor = True Then
						VerInt_AddSubMenuEntry(Vf_Training, "TrainingDactylogramDeleteAll", 179, "Systemweit alle Daktylogramme löschen")
					End If
				End If

				' The F11 family distinguishes reload scopes by modifier. The omitted KeyShift
				' argument falls back to vfKeyShiftNone, and the since-batch entry passes a shift
				' value cast directly from an integer.
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingReloadAll", 101, "Trainierte Felder neu laden", , EKeyCode.vfKeyF11)
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingReloadToday", 102, "Aktuell trainierte Felder neu laden", EKeyShift.vfControl, EKeyCode.vfKeyF11)
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingReloadSinceBatch", 103, "Geändertes Feldtraining neu laden (since Batch)", CType(24, EKeyShift), EKeyCode.vfKeyF11)
				VerInt_AddSubMenuEntry(Vf_Training, "TrainingReloadLastVerify", 104, "Geändertes Feldtraining neu laden (last Verify)", EKeyShift.vfAlt, EKeyCode.vfKeyF11)

			End If

			' ------------------------------------------------------
			' Clearing menu
			'---------------------------------------------------------created 03.04.2006(CreditorSettings)
			If Vf_Clearing.CreateMenu AndAlso gTraining.isEnabled _
			   AndAlso ((IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowCreditorSpecificaOnlyInSupervisor = False))) _
			   AndAlso VerInt_AddMenuEntry(Vf_Clearing, 162, "Bestätigung", 7) Then

				' Alt+F5 and Alt+F6 are also assigned in the Functions menu to F5 and F6 without a
				' modifier. Only the modifier separates those shortcuts from these.
				VerInt_AddSubMenuEntry(Vf_Clearing, "ClearingAdd", 109, "Bestätigungsfeld aktivieren", EKeyShift.vfAlt, EKeyCode.vfKeyF5)
				VerInt_AddSubMenuEntry(Vf_Clearing, "ClearingAddComment", 110, "Bestätigungsfeld mit Kommentar aktivieren", EKeyShift.vfAlt, EKeyCode.vfKeyF6)
				VerInt_AddSubMenuEntry(Vf_Clearing, "ClearingDelete", 111, "Bestätigungsfeldaktivierung löschen", EKeyShift.vfAlt, EKeyCode.vfKeyF7)
				VerInt_AddSubMenuEntry(Vf_Clearing, "ClearingSuppress", 112, "Bestätigungsfeld unterdrücken", EKeyShift.vfAlt, EKeyCode.vfKeyF8)
				' The identifier string contains dots and is stored through SetEntry as written.
				VerInt_AddSubMenuEntry(Vf_Clearing, "ClearingGlobals.SPAP.VisitedRegions", 254, "Besuchte Regionenspeicher löschen")

			End If

			' Runs whenever the outer supervisor/submenu gate passes, regardless of any of the
			' CreateMenu flags. It is called between the Clearing and booster menus.
			CreateSubMenuCustomBoosterFunctions()

			' ------------------------------------------------------
			' Booster main menu
			If Vf_BoosterMain.CreateMenu AndAlso gTraining.isEnabled _
			  AndAlso ((IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowCreditorSpecificaOnlyInSupervisor = False))) _
			  AndAlso VerInt_AddMenuEntry(Vf_BoosterMain, 161, "Nachbearbeitung", 7) Then

				' Execute and delete each come in an all and a local variant. The text IDs run
				' downward (118 to 115) while the items are added top to bottom.
				VerInt_AddSubMenuEntry(Vf_BoosterMain, "BoostMainExecuteAll", 118, "Nachbearbeitung ausführen")
				VerInt_AddSubMenuEntry(Vf_BoosterMain, "BoostMainExecuteLocal", 117, "Nachbearbeitung lokal ausführen")
				VerInt_AddSubMenuEntry(Vf_BoosterMain, "BoostMainDeleteAll", 116, "Nachbearbeitung alles löschen")
				VerInt_AddSubMenuEntry(Vf_BoosterMain, "BoostMainDeleteLocal", 115, "Nachbearbeitung lokal löschen")
			End If

			'------------------------------------------------------
			' Booster Master
			If Vf_BoosterMaster.CreateMenu AndAlso gTraining.isEnabled AndAlso CVerifyGUI.IsNativeVerify(VerifyCore) _
			   AndAlso ((IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowCreditorSpecificaOnlyInSupervisor = False))) _
				AndAlso VerInt_AddMenuEntry(Vf_BoosterMaster, 119, "Nachbearbeitung: Masterfunktionen", 7) Then

				' Master functions also require the native verifier, in addition to training being
				' enabled and the creditor-specific gate.
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterDelete", 120, "Feldinhalt löschen")
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterSearchRE", 121, "SuchRegExp eingeben")
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterSubRE", 122, "SubRegExp eingeben")
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterPipedSubRE", 123, "Piped SubRegExp")
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterExchange", 124, "Austausch Menge Einzelpreis")
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterChooseAlternative", 260, "Wähle aus Alternativeliste aktuellen Wert")
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterCalculate", 125, "Berechnung")

				' Text ID 218 lies outside the 119–125 range used by the other master items, so
				' its text comes from a separate entry in the text lookup.
				VerInt_AddSubMenuEntry(Vf_BoosterMaster, "BoostMasterFrmRE", 218, "Dialog")
			End If

			'------------------------------------------------------
			' Booster Learning
			If Vf_BoosterLearn.CreateMenu AndAlso gTraining.isEnabled AndAlso CVerifyGUI.IsNativeVerify(VerifyCore) _
			   AndAlso ((IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowCreditorSpecificaOnlyInSupervisor = False))) _
			  AndAlso VerInt_AddMenuEntry(Vf_BoosterLearn, 126, "Nachbearbeitung von Gelerntem", 7) Then

				' Same gating as the master menu. These three items cover the learning
				' counterparts of the search, sub and piped regular-expression entries.
				VerInt_AddSubMenuEntry(Vf_BoosterLearn, "BoostLearnSearchRE", 127, "Lerne und SuchRegExp eingeben")
				VerInt_AddSubMenuEntry(Vf_BoosterLearn, "BoostLearnSubRE", 128, "Lerne und SubRegExp eingeben")
				VerInt_AddSubMenuEntry(Vf_BoosterLearn, "BoostLearnPipedSubRE", 129, "Lerne und Piped SubRegExp")
			End If
		End If
	End Sub

	'Verify menu structure on docsep. - oly the core menues ! beacause there the core verify is used - No special function here, ...) - views show here
	Private Sub VerInt_CreateMenuStructur_DocSeparator()
		' The document-separator builder resets and gates exactly like the full builder. It then
		' creates only the Support menu, without the creditor-settings logging item.
		VerInt_ResetAllVerifyMenuPointers()
		Dim IsSupervisor As Boolean = VerInt_IsSupervisor()
		If (AccPayGlobals.Globals.SPAP.Config.gl_CurrentUserSubMenuOverrider = True) Then IsSupervisor = True 'see Remark above

		If (IsSupervisor = True) Or ((IsSupervisor = False) And (AccPayGlobals.Globals.SPAP.Config.gl_ShowSubmenuOnlyInSupervisor = False)) Then
			' The booster support version is set here too, so it is available even though no
			' booster menu is built in this mode.
			gDBooster.Support.VerifyVersion = VerifyCore.Version
			'------------------------------------------------------
			' Support menu
			If Vf_Support.CreateMenu And CVerifyGUI.IsNativeVerify(VerifyCore) Then
				If VerInt_AddMenuEntry(Vf_Support, 168, "Support", 6) Then
					VerInt_AddSubMenuEntry(Vf_Support, "SupportDialog", 169, "Support Dialog")
					VerInt_AddSubMenuEntry(Vf_Support, "SupportLogAccPay", 170, "Logging AccPay")
					VerInt_AddSubMenuEntry(Vf_Support, "SupportLogBooster", 171, "Logging Booster")
					If AccPayGlobals.Globals.SPAP.Config.gl_SPAPDebugMask <> 0 Then
						VerInt_AddSubMenuEntry(Vf_Support, "SupportException", 173, "Erzeuge Exception")
						VerInt_AddSubMenuEntry(Vf_Support, "SupportClearException", 220, "Lösche alle Exceptions")
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Adds one top-level menu to the verifier and stores its position and index in the wrapper.
	''' Returns True on success, which callers chain with AndAlso before adding any items.
	''' </summary>
	Private Function VerInt_AddMenuEntry(ByVal VF_Menu As CVerifyMenuWrapper, ByVal MenuTextID As Integer, ByVal MenuTextComment As String, ByVal MenuIndex As Integer) As Boolean
		' The display text is looked up by MenuTextID, with MenuTextComment passed along; an empty
		' result means no usable text.
		Dim LT As CLanguageTransformer = Utils.Config.GetErrorPattern(MenuTextID, MenuTextComment, "")

		' An empty text stops the menu from being added. The call to ThrowException reports it,
		' and if that returns, False makes the caller skip all of this menu's items.
		If LT.Text = "" Then
			ThrowException("Menu text is empty for item " & MenuTextComment & ", no submenu can be created")
			Return False
		End If

		' The value returned by the verifier core becomes ParentPosition. VerInt_AddSubMenuEntry
		' later rejects values of 1 or less.
		VF_Menu.ParentPosition = VerifyCore.AddMenuEntry(LT.Text, "", MenuIndex, -1, EKeyShift.vfKeyShiftNone, EKeyCode.vfKeyNone, False)
		' The index is kept alongside the position so that each item can pass both back to the
		' core.
		VF_Menu.ParentMenuIndex = MenuIndex

		Return True
	End Function

	''' <summary>
	''' Adds one item under a wrapper's top-level menu and records the core's return value in the
	''' wrapper under MenuIdentifier. Callers ignore the Boolean result, so a failed item leaves the
	''' rest of its menu intact.
	''' </summary>
	Private Function VerInt_AddSubMenuEntry(ByVal VF_Menu As CVerifyMenuWrapper, ByVal MenuIdentifier As String, ByVal MenuTextID As Integer, ByVal MenuTextComment As String, Optional KeyShift As EKeyShift = EKeyShift.vfKeyShiftNone, Optional KeyCode As EKeyCode = EKeyCode.vfKeyNone) As Boolean
		Dim V As Integer

		Dim LT As CLanguageTransformer = Utils.Config.GetErrorPattern(MenuTextID, MenuTextComment, "")

		' An item with no text is not added. Its identifier gets no entry through SetEntry.
		If LT.Text = "" Then
			ThrowException("Submenu text for item " & MenuTextComment & " is empty")
			Return False
		End If

		' Guards against adding an item before its top-level menu exists or when the core returned
		' a position of 1 or less.
		If VF_Menu.ParentPosition <= 1 Then
			ThrowException("No correct parent position")
			Return False
		End If

		' Every item of a wrapper is given the same SplitterFunction name. The identifier recorded
		' below is what links the returned value to a specific item.
		V = VerifyCore.AddSubMenuEntry(LT.Text, VF_Menu.SplitterFunction, VF_Menu.ParentMenuIndex, VF_Menu.ParentPosition, _
									   -1, KeyShift, KeyCode, False)
		VF_Menu.SetEntry(MenuIdentifier, V)

		Return True
	End Function

	''' <summary>
	''' Creates all nine wrappers from scratch, assigns each a fixed handler-function name and
	''' copies its CreateMenu flag from configuration. Both builders call this first, so rebuilding
	''' the menus never reuses old positions or entries.
	''' </summary>
	Private Sub VerInt_ResetAllVerifyMenuPointers()
		Vf_Info = New CVerifyMenuWrapper
		Vf_Info.SplitterFunction = "Verify_Menu_Information"
		Vf_Info.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_Info_CreateMenu

		Vf_BoosterMain = New CVerifyMenuWrapper
		Vf_BoosterMain.SplitterFunction = "Verify_Menu_BoosterMain"
		Vf_BoosterMain.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_BoosterMain_CreateMenu

		Vf_BoosterMaster = New CVerifyMenuWrapper
		Vf_BoosterMaster.SplitterFunction = "Verify_Menu_BoosterMaster"
		Vf_BoosterMaster.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_BoosterMaster_CreateMenu

		Vf_BoosterLearn = New CVerifyMenuWrapper
		Vf_BoosterLearn.SplitterFunction = "Verify_Menu_BoosterLearn"
		Vf_BoosterLearn.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_BoosterLearn_CreateMenu

		Vf_Training = New CVerifyMenuWrapper
		Vf_Training.SplitterFunction = "Verify_Menu_Training"
		Vf_Training.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_Training_CreateMenu

		Vf_Clearing = New CVerifyMenuWrapper
		Vf_Clearing.SplitterFunction = "Verify_Menu_Clearing"
		Vf_Clearing.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_Clearing_CreateMenu

		Vf_Functions = New CVerifyMenuWrapper
		Vf_Functions.SplitterFunction = "Verify_Menu_Functions"
		Vf_Functions.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_Functions_CreateMenu

		Vf_Workflow = New CVerifyMenuWrapper
		Vf_Workflow.SplitterFunction = "Verify_Menu_Workflow"
		Vf_Workflow.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_Workflow_CreateMenu

		Vf_Support = New CVerifyMenuWrapper
		Vf_Support.SplitterFunction = "Verify_Menu_Support"
		Vf_Support.CreateMenu = AccPayGlobals.Globals.SPAP.Config.gl_Support_CreateMenu
	End Sub

#End Region

End Class
End Namespace
