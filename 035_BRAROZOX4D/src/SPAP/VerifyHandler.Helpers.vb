' Helpers for the verification handler: dialogs shown through CVerifyGUI with a localized "Ok"
' button and caption, reformatting of field values before the core formatter runs, a custom
' booster menu, property setters for edit-view controls, and reloading of trained fields.
' CreateSubMenuCustomBoosterFunctions stores menu IDs on the vf_XBooster_custom_menu entries, and
' CustomSubMenuXBooster later matches the clicked ID against them. CheckIfNewTrainingExists
' decides whether to call VerInt_ReloadTrainedFields. Both share the per-document flag
' TrainingExists_Asked, which stops the reload prompt from appearing again. Most state is reached
' through AccPayGlobals and CVerifyCorePointer rather than held here.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Security.Cryptography
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.Verify
Imports Zendelor.Scripting.Interop
Imports BRAROZO.X4D.SPAP.OCR
Imports BRAROZO.X4D.SPAP.Utils
Imports BRAROZO.X4D.SPAP.Exports
Imports BRAROZO.X4D.SPAP.LicenseInfo
Imports BRAROZO.X4D.SPCore
Imports Zendelor.AddIn.Training
Imports BRAROZO.X4D.SPAP
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.Utility
Imports Zendelor.AddIn
Imports BRAROZO.SPAP
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates


Namespace SPAP
	Partial Friend Class VerifyHandler

		Private Function ShowMessageBoxInformation(ByVal Nachricht As CLanguageTransformer, Optional ByVal Header As CLanguageTransformer = Nothing) As MsgBoxResult
			' A missing caption falls back to the pattern text with default "Hinweis", so callers
			' can pass only the message.
			If Header Is Nothing Then
				Header = Utils.Config.GetErrorPattern(186, "Hinweis", "")
			End If
			Return ShowMessageBox(Nachricht, MsgBoxStyle.Information, Header)
		End Function

		Private Function ShowMessageBoxInformation(ByVal Message As String, Optional ByVal Header As String = "") As MsgBoxResult
			If Header = "" Then
				Header = Utils.Config.GetErrorPattern(186, "Hinweis", "").Text
			End If
			Return ShowMessageBox(Message, MsgBoxStyle.Information, Header)
		End Function

		''' <summary>
		''' Error dialogs always use the Critical style and the "Warnung" pattern as caption, with
		''' no way to override it.
		''' </summary>
		Private Function ShowMessageBoxError(ByVal Nachricht As CLanguageTransformer) As MsgBoxResult
			Return ShowMessageBox(Nachricht, MsgBoxStyle.Critical, Utils.Config.GetErrorPattern(181, "Warnung", ""))
		End Function

		Private Function ShowMessageBox(ByVal Message As CLanguageTransformer, ByVal Typ As MsgBoxStyle, ByVal Header As CLanguageTransformer) As MsgBoxResult
			' Only an "Ok" button is offered, so the result is Ok only when the returned label
			' matches that text. Any other answer, such as a dismissed dialog, stays Cancel.
			Dim result As MsgBoxResult = MsgBoxResult.Cancel
			Dim options As CVerifyGUI.EVerifyMessageBoxOptions = CVerifyGUI.EVerifyMessageBoxOptions.None
			' Styles other than Critical, Information and Question leave the options at None.
			Select Case Typ
				Case MsgBoxStyle.Critical
					options = CVerifyGUI.EVerifyMessageBoxOptions.Error
				Case MsgBoxStyle.Information
					options = CVerifyGUI.EVerifyMessageBoxOptions.Information
				Case MsgBoxStyle.Question
					options = CVerifyGUI.EVerifyMessageBoxOptions.Question
			End Select
			Dim answer As String = CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, Message.Text, Header.Text, New String() {Utils.Config.GetErrorPattern(243, "Ok", "").Text}, options)
			' The image view is redrawn after the modal dialog closes. Any failure there is
			' ignored so that it cannot mask the dialog's answer.
			Try
				CVerifyCorePointer.ImageView.Update()
			Catch ex As Exception
			End Try
			If answer = Utils.Config.GetErrorPattern(243, "Ok", "").Text Then
				result = MsgBoxResult.Ok
			End If
			Return result
		End Function

		''' <summary>
		''' String overload with the same logic as the CLanguageTransformer version. The caller
		''' supplies the texts directly instead of through a transformer.
		''' </summary>
		Private Function ShowMessageBox(ByVal Message As String, ByVal Type As MsgBoxStyle, ByVal Header As String) As MsgBoxResult
			Dim result As MsgBoxResult = MsgBoxResult.Cancel
			Dim options As CVerifyGUI.EVerifyMessageBoxOptions = CVerifyGUI.EVerifyMessageBoxOptions.None
			Select Case Type
				Case MsgBoxStyle.Critical
					options = CVerifyGUI.EVerifyMessageBoxOptions.Error
				Case MsgBoxStyle.Information
					options = CVerifyGUI.EVerifyMessageBoxOptions.Information
				Case MsgBoxStyle.Question
					options = CVerifyGUI.EVerifyMessageBoxOptions.Question
			End Select
			Dim answer As String = CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, Message, Header, New String() {Utils.Config.GetErrorPattern(243, "Ok", "").Text}, options)
			Try
				CVerifyCorePointer.ImageView.Update()
			Catch ex As Exception
			End Try
			If answer = Utils.Config.GetErrorPattern(243, "Ok", "").Text Then
				result = MsgBoxResult.Ok
			End If
			Return result
		End Function

		''' <summary>
		''' Returns whatever the input box returns. UpdateImageView lets callers skip the redraw,
		''' for example when another dialog follows immediately.
		''' </summary>
		Private Function ShowMessageInputBox(ByVal Message As CLanguageTransformer, ByVal Header As CLanguageTransformer, Optional ByVal UpdateImageView As Boolean = True) As String
			Dim answer As String = CVerifyGUI.InputBox(CVerifyCorePointer.VerifyCore, Message.Text, Header.Text, "")
			If UpdateImageView Then
				Try
					CVerifyCorePointer.ImageView.Update()
				Catch ex As Exception
				End Try
			End If
			Return answer
		End Function

		''' <summary>
		''' A RowIndex of -1 skips the work, so only fields inside a table row are handled. For a
		''' row that has no bounding box, each cell that also lacks one takes the sheet index and
		''' side of oField. Cells that already have a position keep their own sheet.
		''' </summary>
		Private Sub UpdateRowSheetReferences(ByVal oField As DRID.Field)
			Dim row As DRID.Row
			If oField.RowIndex > -1 Then
				row = oField.Parent.ToTable().Rows(oField.RowIndex)
				If row.BoundingBox.IsEmpty Then
					For Each region As DRID.Region In row.Regions
						Dim cellField As DRID.Field = region.ToField()
						If cellField.BoundingBox.IsEmpty Then
							cellField.SheetIndex = oField.SheetIndex
							cellField.SheetSide = oField.SheetSide
						End If
					Next
				End If
			End If
		End Sub

		Private Sub ReFormatRegion(ByVal oRegion As DRID.Field, ByVal ERegionType As DCID.ERegionType)
			' A True return from the event handler means the event has taken over, and all default
			' formatting below is skipped.
			If AccPayGlobals.Globals.SPAP.FireVerify_ReFormatRegionEvent(oRegion, ERegionType) Then
				Return
			End If
			Select Case oRegion.Name
				Case AccPayGlobals.gFieldMapping.PosQuantity
					oRegion.Value.Text = FormatMenge(oRegion.Value.Text)
				' Identifier-like fields have every space removed. For example, "DE 123 456"
				' becomes "DE123456".
				Case AccPayGlobals.gFieldMapping.InvoiceNumber, AccPayGlobals.gFieldMapping.OrderNumber, AccPayGlobals.gFieldMapping.CreditorSalesTaxId, AccPayGlobals.gFieldMapping.CreditorTaxId, AccPayGlobals.gFieldMapping.PosOrderNumber, AccPayGlobals.gFieldMapping.OwnSalesTaxId
					oRegion.Value.Text = oRegion.Value.Text.Replace(" ", "")
			End Select
			' Amount values lose every character listed in removeChars, including spaces and "-".
			' A lone trailing dot then gets "00", so "12." becomes "12.00". "1.2." is left alone
			' because its first dot is not its last character.
			If ERegionType = DCID.ERegionType.Amount Then
				Dim removeChars As String = "& /'°|-+;:*#()[]""<>"
				Dim text As String = oRegion.Value.Text
				For i As Integer = 1 To Len(removeChars)
					text = text.Replace(Mid(removeChars, i, 1), "")
				Next
				If Right(text, 1) = "." And InStr(text, ",") = 0 And InStr(text, ".") = Len(text) Then
					text &= "00"
				End If
				oRegion.Value.Text = text
			End If
			' Fields whose upper-cased name contains BETRAG, KOSTEN or WERT lose spaces and one
			' trailing "-". They also lose a single leading non-numeric character when the rest
			' passes MyIsNumeric, so "x100" becomes "100". The Len > 0 guard comes before
			' Right(..., Len - 1), which would fail on an empty string.
			If InStr(UCase(oRegion.Name), "BETRAG") > 0 Or InStr(UCase(oRegion.Name), "KOSTEN") > 0 Or InStr(UCase(oRegion.Name), "WERT") > 0 Then
				oRegion.Value.Text = oRegion.Value.Text.Replace(" ", "")
				If Right(oRegion.Value.Text, 1) = "-" Then
					oRegion.Value.Text = Left(oRegion.Value.Text, Len(oRegion.Value.Text) - 1)
				End If
				If Len(oRegion.Value.Text) > 0 AndAlso (Not modBooster.MyIsNumeric(Left(oRegion.Value.Text, 1)) And modBooster.MyIsNumeric(Right(oRegion.Value.Text, Len(oRegion.Value.Text) - 1))) Then
					oRegion.Value.Text = Right(oRegion.Value.Text, Len(oRegion.Value.Text) - 1)
				End If
			End If
			' This test uses the name of the verify core's current region, not oRegion. When it
			' matches a payment-target day field, the text is cut at its first dot, so "30.5"
			' becomes "30". InStr > 1 leaves a leading dot such as ".5" untouched.
			If (CVerifyCorePointer.VerifyCore.CurrentRegion.Name = AccPayGlobals.gFieldMapping.PaymentTarget1Days Or CVerifyCorePointer.VerifyCore.CurrentRegion.Name = AccPayGlobals.gFieldMapping.PaymentTarget2Days Or CVerifyCorePointer.VerifyCore.CurrentRegion.Name = AccPayGlobals.gFieldMapping.PaymentTargetNetDays) AndAlso InStr(oRegion.Value.Text, ".") > 1 Then
				oRegion.Value.Text = Left(oRegion.Value.Text, InStr(oRegion.Value.Text, ".") - 1)
			End If
			' Every path ends in the core FormatField for the region type, so the steps above only
			' pre-clean the input.
			oRegion.Value.Text = AccPayGlobals.CoreApplication.Utilities.FormatField(ERegionType, oRegion.Value.Text, DCore.EFormatFieldFlag.None, Nothing)
		End Sub

		''' <summary>
		''' Normalizes a quantity to comma-decimal form with no trailing zeros. Traces: "1.234,50"
		''' drops the dot, then a zero, giving "1234,5". "1.500" has one dot followed by exactly
		''' three digits, so the dot is taken as a thousands separator, giving "1500". "2.5" gives
		''' "2,5". "3,00" gives "3".
		''' </summary>
		Private Function FormatMenge(ByVal value As String) As String
			Dim text As String = value
			If InStr(text, ".") > 0 And InStr(text, ",") > 0 Then
				text = text.Replace(".", "")
			End If
			' This count of dots is only exactly 1 when a single dot is present. Text with two or
			' more dots and no comma passes these steps unchanged.
			If Len(text) - Len(text.Replace(".", "")) = 1 Then
				If Left(Right(text, 4), 1) = "." Then
					text = text.Replace(".", "")
				Else
					text = text.Replace(".", ",")
				End If
			End If
			' Trailing zeros are trimmed only when a comma exists, so integers such as "100" keep
			' their zeros.
			If InStr(text, ",") > 0 Then
				Do While Right(text, 1) = "0"
					text = Left(text, Len(text) - 1)
				Loop
				If Right(text, 1) = "," Then
					text = Left(text, Len(text) - 1)
				End If
			End If
			Return text
		End Function

		Private Sub CreateSubMenuCustomBoosterFunctions()
			' The parent menu is added whenever the dictionary is non-empty, even if none of its
			' keys falls in 0 to 9.
			If vf_XBooster_custom_menu.Count > 0 Then
				Dim menuId As Integer = CVerifyCorePointer.VerifyCore.AddMenuEntry(AccPayGlobals.gBooster.GetErrorPattern(134, "Nachbearbeitung nach Maß", "").Text, "", 7, -1, EKeyShift.None, EKeyCode.None, False)
				' Only keys 0 to 9 can get a submenu. Each gets the shortcut Control plus key code
				' 48 + i, giving ten consecutive codes. Entries with empty text get no entry and
				' keep their previous ID.
				For i As Integer = 0 To 9
					If vf_XBooster_custom_menu.ContainsKey(i) Then
						Dim menu As CustomBoosterMenu = vf_XBooster_custom_menu(i)
						If menu.MenuText <> "" Then
							menu.ID = CVerifyCorePointer.VerifyCore.AddSubMenuEntry(vf_XBooster_custom_menu(i).MenuText, "Verify_Menu_Extension1", 7, menuId, -1, EKeyShift.Control, CType(48 + i, EKeyCode), False)
						End If
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Runs the entry whose stored ID equals the clicked menu id, then returns after the first
		''' match. Nothing happens without a loaded document component or a current region.
		''' </summary>
		Private Sub CustomSubMenuXBooster(ByVal id As Integer)
			Dim document As DCore.Document = Nothing
			Dim result As DRID.RID = Nothing
			Dim superDoc As DCore.SuperDoc = Nothing
			Dim message As String
			If CVerifyCorePointer.GetComponent(document, superDoc, result) Then
				message = ""
				For Each key As Integer In vf_XBooster_custom_menu.Keys
					Dim menu As CustomBoosterMenu = vf_XBooster_custom_menu(key)
					If menu.ID = id Then
						If CVerifyCorePointer.VerifyCore.CurrentRegion Is Nothing Then
							Return
						End If
						Dim sourceTable As String
						Dim targetTable As String
						Dim sourceRegion As String
						Dim targetRegion As String
						' An entry with all four source and target names empty acts on the current
						' region itself. That region is both source and target, and its parent
						' table name is used when it sits in a table, otherwise an empty table
						' name.
						If menu.SourceTable = "" And menu.SourceRegion = "" And menu.TargetTable = "" And menu.TargetRegion = "" Then
							If CVerifyCorePointer.VerifyCore.CurrentRegion.Parent.RegionType = DRID.ERegionType.Table Then
								sourceTable = CVerifyCorePointer.VerifyCore.CurrentRegion.Parent.Name
							Else
								sourceTable = ""
							End If
							targetTable = sourceTable
							sourceRegion = CVerifyCorePointer.VerifyCore.CurrentRegion.Name
							targetRegion = CVerifyCorePointer.VerifyCore.CurrentRegion.Name
						Else
							sourceTable = menu.SourceTable
							sourceRegion = menu.SourceRegion
							targetTable = menu.TargetTable
							targetRegion = menu.TargetRegion
						End If
						' The message variable is passed to the booster call and then shown
						' unchanged in a message box with an empty caption.
						AccPayGlobals.gBooster.SetXBoosterFieldCurrentTrainingId(CStr(menu.Mode), CStr(menu.Prio), menu.Instruction, menu.Instruction2, menu.Comment, sourceTable, sourceRegion, targetTable, targetRegion, message)
						CVerifyGUI.MsgBox(CVerifyCorePointer.VerifyCore, message, "")
						Return
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' This setter and the three that follow silently do nothing when the edit view has no
		''' control for RegionName.
		''' </summary>
		Private Sub SetScriptCompletionsEnabled(ByVal RegionName As String, ByVal Value As Boolean)
			If CVerifyCorePointer.EditView.ItemExists(RegionName) Then
				Dim control As Zendelor.AddIn.Verify.Control = CVerifyCorePointer.EditView(RegionName)
				control.ScriptCompletionsEnabled = Value
			End If
		End Sub

		Private Sub SetCustomDBEnabled(ByVal RegionName As String, ByVal Value As Boolean)
			If CVerifyCorePointer.EditView.ItemExists(RegionName) Then
				Dim control As Zendelor.AddIn.Verify.Control = CVerifyCorePointer.EditView(RegionName)
				control.CustomDBEnabled = Value
			End If
		End Sub

		Private Sub SetReadOnly(ByVal RegionName As String, ByVal Value As Boolean)
			If CVerifyCorePointer.EditView.ItemExists(RegionName) Then
				Dim control As Zendelor.AddIn.Verify.Control = CVerifyCorePointer.EditView(RegionName)
				control.ReadOnly = Value
			End If
		End Sub

		Private Sub SetCaption(ByVal RegionName As String, ByVal Value As String)
			If CVerifyCorePointer.EditView.ItemExists(RegionName) Then
				Dim control As Zendelor.AddIn.Verify.Control = CVerifyCorePointer.EditView(RegionName)
				control.Caption = Value
			End If
		End Sub

		''' <summary>
		''' VFParam is expected as "MODE|number", for example "ASK|2", with exactly two parts and a
		''' numeric second part that becomes the reload mode. Any other shape, or bTrainingIdFound
		''' being False, does nothing.
		''' </summary>
		Private Sub CheckIfNewTrainingExists(ByVal VFParam As String, ByVal bTrainingIdFound As Boolean)
			If Not bTrainingIdFound Then
				Return
			End If
			Dim document As DCore.Document = Nothing
			Dim superDoc As DCore.SuperDoc = Nothing
			Dim result As DRID.RID = Nothing
			If CVerifyCorePointer.GetComponent(document, superDoc, result) Then
				If document Is Nothing Then
					Return
				End If
				If VFParam <> "" AndAlso InStr(VFParam, "|") > 0 Then
					Dim parts() As String = Split(VFParam, "|")
					If UBound(parts, 1) = 1 AndAlso modBooster.MyIsNumeric(parts(1)) Then
						Dim reloadMode As DContext.Context.ETrainingReloadMode = CType(CInt(parts(1)), DContext.Context.ETrainingReloadMode)
						' MODE is compared case-insensitively. NOTHING takes no action. AUTOMATIC
						' reloads without asking. ASK prompts at most once per document.
						Select Case UCase(parts(0))
							Case "NOTHING"
							Case "ASK"
								If Not AccPayGlobals.Globals.SPAP.CurrentDocState.TrainingExists_Asked Then
									If AccPayGlobals.gTraining.CheckIfReloadFieldsAvailable(superDoc, result, reloadMode) Then
										If MsgBoxResult.Yes = ShowMessageBoxYesNo(AccPayGlobals.gBooster.GetErrorPattern(76, "Neues Training existiert, anwenden?", ""), AccPayGlobals.gBooster.GetErrorPattern(77, "Training", "")) Then
											VerInt_ReloadTrainedFields(reloadMode)
										Else
											CVerifyCorePointer.EditView.Update()
										End If
									End If
									' The flag is set even when no reload fields were available or
									' the user declined, so the question is not repeated for this
									' document.
									AccPayGlobals.Globals.SPAP.CurrentDocState.TrainingExists_Asked = True
								End If
							Case "AUTOMATIC"
								VerInt_ReloadTrainedFields(reloadMode)
						End Select
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Reload sequence: an optional table search, then the training reload, then a booster run,
		''' then revalidation of the reloaded regions, then a rebuild of the visited-region list. A
		''' failure before the booster run shows an error and stops, so the booster and the later
		''' steps never run.
		''' </summary>
		Private Sub VerInt_ReloadTrainedFields(ByVal Mode As DContext.Context.ETrainingReloadMode)
			Dim superDoc As DCore.SuperDoc = Nothing
			Dim result As DRID.RID = Nothing
			Dim document As DCore.Document = Nothing
			If CVerifyCorePointer.GetComponent(document, superDoc, result) AndAlso document IsNot Nothing AndAlso result IsNot Nothing Then
				Dim reloadedFields As String = ""
				Dim tableSearched As Boolean = False
				Try
					' A table search is considered only when a table finder exists, the reference
					' field has text, and the CustomSearch user table is installed. A row for this
					' client and training id with MODE -1 must also exist. Rows whose MODE does
					' not parse are logged and skipped.
					If AccPayGlobals.Globals.SPAP.TableFinder IsNot Nothing AndAlso result.Regions.ItemExists(AccPayGlobals.gTraining.referenceField) AndAlso Not String.IsNullOrEmpty(result.Regions(AccPayGlobals.gTraining.referenceField).ToField().Value.Text) AndAlso modUserTables.IsUserTableInstalled("CustomSearch") Then
						Dim trainingId As String = AccPayGlobals.gTraining.GetTrainingId(result)
						If trainingId <> "" Then
							Dim filter As New DCore.FilterList()
							filter.AddNewItem("CLIENT_ID", DCore.EFilterOperator.Equal, modBooster.App.Config.ClientId)
							filter.AddNewItem("CRED_ID", DCore.EFilterOperator.Equal, trainingId)
							Dim rowIds() As Integer = modBooster.App.Config.GetUserParameterRowList("CustomSearch", filter, Nothing, -1)
							If rowIds IsNot Nothing AndAlso rowIds.Length > 0 Then
								For Each rowId As Integer In rowIds
									Dim searchMode As Integer = 0
									If Not Integer.TryParse(modBooster.App.Config.GetUserParameter("CustomSearch", rowId, "MODE").ToString(), searchMode) Then
										modDebug.log_error("VerInt_ReloadTrainedFields", "Check for trained table fields: Mode could not be converted (rowId=" & rowId.ToString() & ").")
									ElseIf searchMode = -1 Then
										' The validator is detached from the result while the
										' table search runs and reattached afterwards, in that
										' order. The position table is then marked Valid, and only
										' the first MODE -1 row is used.
										AccPayGlobals.CoreApplication.Validator.SetResult(Nothing)
										AccPayGlobals.gSPAP.ExecuteTableSearch(AccPayGlobals.Globals.SPAP.TableFinder, result)
										AccPayGlobals.CoreApplication.Validator.SetResult(result)
										Dim table As DRID.Region = Nothing
										If AccPayGlobals.gSPCore.Result_GetRegion(result, AccPayGlobals.gFieldMapping.TableOfPositionData, table) Then
											table.ToTable().State = DRID.EState.Valid
										End If
										tableSearched = True
										Exit For
									End If
								Next
							End If
						End If
					End If
					' ReloadTrainings returns the reloaded field names separated by ";". The
					' document type check below is a substring test on that list.
					reloadedFields = AccPayGlobals.gTraining.ReloadTrainings(superDoc, result, AccPayGlobals.gTraining.referenceField, Mode)
					If AccPayGlobals.Globals.SPAP.Config.EnabledFields.DocumentType.isEnabled AndAlso reloadedFields.Contains(AccPayGlobals.gFieldMapping.DocumentType) Then
						Dim docTypeField As DRID.Field = modBooster.Result_GetIField(result, AccPayGlobals.gFieldMapping.DocumentType, False)
						If docTypeField IsNot Nothing Then
							Verify_Reformat_CheckDocType(docTypeField)
						End If
					End If
				Catch ex As Exception
					ShowMessageBoxError(AccPayGlobals.gBooster.GetErrorPattern(75, "Fehler beim Neuladen des Feld-Trainings", ""))
					Return
				End Try
				AccPayGlobals.Globals.SPAP.VisitedRegions.Reset()
				' The visited list is cleared and seeded with "ZZZZZZ" only for the booster run,
				' and is rebuilt from region states afterwards.
				AccPayGlobals.Globals.SPAP.VisitedRegions.Add("ZZZZZZ")
				AccPayGlobals.gBooster.int_ExecuteBooster(superDoc, result, AccPayGlobals.gTraining.referenceField, True, True, True)
				Try
					' The position table is revalidated on its own only after a table search, and
					' it is excluded from the list built below. Errors during revalidation and
					' state translation are ignored.
					If tableSearched Then
						Dim table As DRID.Region = Nothing
						If AccPayGlobals.gSPCore.Result_GetRegion(result, AccPayGlobals.gFieldMapping.TableOfPositionData, table) Then
							AccPayGlobals.CoreApplication.Validator.RevalidateRegion(table)
						End If
					End If
					Dim revalidateList As DCore.RevalidateRegionList = DXBooster.ObjectFactory.CreateRevalidateRegionList()
					For Each fieldName As String In reloadedFields.Split(";"c)
						If fieldName <> AccPayGlobals.gFieldMapping.TableOfPositionData Then
							Dim reloadedRegion As DRID.Region = Nothing
							If AccPayGlobals.gSPCore.Result_GetRegion(result, fieldName, reloadedRegion) Then
								revalidateList.Add(reloadedRegion)
							End If
						End If
					Next
					If revalidateList.Count > 0 Then
						AccPayGlobals.CoreApplication.Validator.RevalidateRegions(revalidateList)
					End If
					AccPayGlobals.CoreApplication.DocHandler.TranslateResultState(result, superDoc)
					AccPayGlobals.CoreApplication.Validator.EvaluateAscendingTree(superDoc)
				Catch ex As Exception
				End Try
				AccPayGlobals.Globals.SPAP.VisitedRegions.Reset()
				Dim visited As String = ""
				' Regions whose state is Verified or higher count as visited. They are stored as a
				' ";"-terminated string such as "A;B;" in the document model property.
				For Each region As DRID.Region In result.Regions
					If region.State >= DRID.EState.Verified Then
						AccPayGlobals.Globals.SPAP.VisitedRegions.Add(region.Name)
						visited = visited & region.Name & ";"
					End If
				Next
				AccPayGlobals.gSPCore.SaveDocModelSPAPProperty(superDoc, "VisitedRegions", visited, True)
				CVerifyCorePointer.EditView.Update()
				' Setting the flag after a reload also prevents a later ASK prompt for this
				' document.
				AccPayGlobals.Globals.SPAP.CurrentDocState.TrainingExists_Asked = True
			End If
		End Sub

		''' <summary>
		''' Moves on to a group after the caller's navigation. Forward modes go to the next group,
		''' while PreviousGroup and PreviousInvalidField go back one group. PreviousField jumps to
		''' the Addressee field when it exists, otherwise to the previous group. Other modes do
		''' nothing.
		''' </summary>
		Private Sub VerInt_NavigateAgain2Group(ByVal Document As DCore.Document, ByVal superDocument As DCore.SuperDoc, ByVal result As DRID.RID, ByVal mode As ENavigationMode)
			Select Case mode
				Case ENavigationMode.NextField, ENavigationMode.NextGroup, ENavigationMode.NextInvalidField
					CVerifyCorePointer.Navigator.NextGroup()
				Case ENavigationMode.PreviousGroup, ENavigationMode.PreviousInvalidField
					CVerifyCorePointer.Navigator.PreviousGroup()
				Case ENavigationMode.PreviousField
					If result.Regions.ItemExists(AccPayGlobals.gFieldMapping.Addressee) Then
						CVerifyCorePointer.Navigator.SetActiveField(result.Regions(AccPayGlobals.gFieldMapping.Addressee))
					Else
						CVerifyCorePointer.Navigator.PreviousGroup()
					End If
			End Select
		End Sub

		''' <summary>
		''' A null field counts as having no alternatives.
		''' </summary>
		Private Function AlternativesExists(ByVal oField As DRID.Field) As Boolean
			If IsNothing(oField) Then
				Return False
			End If
			Return Not (oField.Alternatives.Count = 0)
		End Function

		''' <summary>
		''' Relies on the class field bTrainingIdFound. The reference field itself is never reported
		''' as trained. Any exception from the training lookup is treated as untrained, and only a
		''' non-empty answer counts as trained.
		''' </summary>
		Private Function IsFieldTrained(ByVal oField As DRID.Field) As Boolean
			Dim isTrained As Boolean = False
			If oField IsNot Nothing Then
				If bTrainingIdFound AndAlso oField.Name <> AccPayGlobals.gTraining.referenceField Then
					Dim trainedInfo As String
					Try
						trainedInfo = AccPayGlobals.gTraining.IsFieldTrained(oField, False, Nothing)
					Catch ex As Exception
						trainedInfo = ""
					End Try
					If Not IsNothing(trainedInfo) And Not (trainedInfo = "") Then
						isTrained = True
					End If
				End If
			End If
			Return isTrained
		End Function
    End Class
End Namespace
