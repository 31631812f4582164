' Decides whether single extracted fields of a recognized document result may be auto-approved,
' and checks whether their values are valid, using the global SPAP configuration and the approval
' memory kept in Globals.SPAP.VisitedRegions. Each OnApprove function first lets disabled or
' already approved fields through. In Verify or Supervisor roles it then asks the verify component
' which control is active before deciding. Most of them hand the final decision to
' gBooster.OnApproveClearingVsActive, directly or through OnApprove_IField, and record a field
' that passes so later calls for it return True at once. The OnValidate functions test one field's
' text against configured rules and attach an error message through gRegionMessages when it fails.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DRID.Config
Imports Zendelor.AddIn.DRID.Training
Imports Zendelor.AddIn.DRID.Document
Imports Zendelor.AddIn.DXBooster
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DContext.SolutionSupport
Imports Zendelor.AddIn.DProcess
Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP
    ''' <summary>
    ''' Keeps no fields of its own; the memory of which fields are approved lives in
    ''' Globals.SPAP.VisitedRegions and is shared by every caller.
    ''' </summary>
    Friend Class RegionHandler
        ''' <summary>
        ''' Reset has an empty body, so building a handler clears nothing, including VisitedRegions.
        ''' </summary>
        Public Sub New()
            Me.Reset()
        End Sub

        Public Sub Reset()

        End Sub

#Region "Region validations"
        ''' <summary>
        ''' Approves the document type field only when the order number, creditor and position table
        ''' regions all exist. How strictly it approves depends on whether an order reference is
        ''' present and on which of the four configured invoice codes the field holds.
        ''' </summary>
        Friend Function OnApprove_DocTyp(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean) As Boolean
            ' A field switched off in EnabledFields never blocks approval.
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Try
                ' A field recorded as approved earlier is not checked again.
                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
                Dim Result_OnApprove_DocTyp As Boolean = False
                ' Runs only when the component role contains Verify or Supervisor and no approval
                ' is recorded under the name ZZZZZZ. Both InStr calls are always evaluated because
                ' Or does not short-circuit.
                If ((InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0)) And Not Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ") Then
                    Try
                        If CVerifyCorePointer.GetComponent Then
                            If CVerifyCorePointer.GetActiveControl Then
                                ' When the user's focus is on this very field, Exit Try skips
                                ' ahead to the full evaluation, so the focused field is always
                                ' judged afresh.
                                If CVerifyCorePointer.ActiveControl.Region.Name = Region.Name Then Exit Try
                                ' Focus is on another field: a recorded approval returns True;
                                ' otherwise Exit Try falls through to the full evaluation below.
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Exit Try
                            Else
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                            End If
                        Else
                            If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                        End If
                    Catch ex As Exception
                        ' Any error while querying the verify component is swallowed, and the
                        ' recorded approval decides instead.
                        If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                    Finally
                        ' Finally runs on Exit Try and on every Return inside the block, so the
                        ' active control and then the component are released on each path.
                        CVerifyCorePointer.ReleaseActiveControl()
                        CVerifyCorePointer.ReleaseComponent()
                    End Try
                End If
                Dim Z_Field As Field = Region
                Dim Str_DocTyp As String = Z_Field.Value.Text
                ' Result_OnApprove_DocTyp is still False here, so a missing order number, creditor
                ' or position table region returns False.
                If Result.Regions.ItemExists(gFieldMapping.OrderNumber) Then
                    Dim Z_Field3 As Field = Result.Regions.Item(gFieldMapping.OrderNumber).ToField
                    Dim Str_OrderNumerColumn As String = Z_Field3.Value.Text
                    If Result.Regions.ItemExists(gFieldMapping.CreditorId) Then
                        Dim Z_Field4 As Field = Result.Regions.Item(gFieldMapping.CreditorId).ToField
                        Dim Str_Creditor As String = Z_Field4.Value.Text
                        If Result.Regions.ItemExists(gFieldMapping.TableOfPositionData) Then
                            Dim Z_Table2 As Zendelor.AddIn.DRID.Table = Result.Regions.Item(gFieldMapping.TableOfPositionData).ToTable
                            Dim OrderNumerInItems As Boolean = False
                            ' A non-empty header order number is enough. The rows are scanned only
                            ' when it is empty, and the first row with a non-empty PosOrderNumber
                            ' stops the scan. For example, an empty header and a second row
                            ' holding an order number set the flag at that row.
                            If Str_OrderNumerColumn <> "" Then
                                OrderNumerInItems = True
                            ElseIf Z_Table2.Rows.Count > 0 Then
                                For Each Z_Row As Row In Z_Table2.Rows
                                    If Z_Row.Regions.ItemExists(gFieldMapping.PosOrderNumber) Then
                                        If Z_Row.Regions.Item(gFieldMapping.PosOrderNumber).ToField.Value.Text <> "" Then
                                            OrderNumerInItems = True
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                            If OrderNumerInItems Then
                                ' With an order reference, all four invoice codes are cleared with
                                ' a default approval of False, so the field is never approved just
                                ' by default.
                                If Str_DocTyp = Globals.SPAP.Config.gl_Invoice_RMB Or Str_DocTyp = Globals.SPAP.Config.gl_Invoice_GMB Then
                                    Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Z_Field, False)
                                    If Result_OnApprove_DocTyp Then
                                        ' Only a successful result is recorded, so a failed field
                                        ' is evaluated again on the next call.
                                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                                    End If
                                    Return Result_OnApprove_DocTyp
                                ElseIf Str_DocTyp = Globals.SPAP.Config.gl_Invoice_ROB Then
                                    Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Z_Field, False)
                                    If Result_OnApprove_DocTyp Then
                                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                                    End If
                                    Return Result_OnApprove_DocTyp
                                ElseIf Str_DocTyp = Globals.SPAP.Config.gl_Invoice_GOB Then
                                    Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Z_Field, False)
                                    If Result_OnApprove_DocTyp Then
                                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                                    End If
                                    Return Result_OnApprove_DocTyp
                                End If
                            Else
                                ' Without an order reference, the default approval comes from
                                ' gl_BatchValueDocTypeClearing: "N" gives False, "Y" gives True,
                                ' and any other value falls back to gl_ApproveDocTypeIfNoOrderRef.
                                Dim Z_ApproveDocTypeIfNoOrderRefAnabled_2 As Boolean
                                If Globals.SPAP.Config.gl_BatchValueDocTypeClearing = "N" Then
                                    Z_ApproveDocTypeIfNoOrderRefAnabled_2 = False
                                ElseIf Globals.SPAP.Config.gl_BatchValueDocTypeClearing = "Y" Then
                                    Z_ApproveDocTypeIfNoOrderRefAnabled_2 = True
                                Else
                                    Z_ApproveDocTypeIfNoOrderRefAnabled_2 = Globals.SPAP.Config.gl_ApproveDocTypeIfNoOrderRef
                                End If
                                If Str_DocTyp = Globals.SPAP.Config.gl_Invoice_RMB Then
                                    Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Z_Field, Not Z_ApproveDocTypeIfNoOrderRefAnabled_2)
                                    If Result_OnApprove_DocTyp Then
                                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                                    End If
                                    Return Result_OnApprove_DocTyp
                                ElseIf Str_DocTyp = Globals.SPAP.Config.gl_Invoice_GMB Then
                                    Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Z_Field, Not Z_ApproveDocTypeIfNoOrderRefAnabled_2)
                                    If Result_OnApprove_DocTyp Then
                                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                                    End If
                                    Return Result_OnApprove_DocTyp
                                ElseIf Str_DocTyp = Globals.SPAP.Config.gl_Invoice_ROB Or Str_DocTyp = Globals.SPAP.Config.gl_Invoice_GOB Then
                                    Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Z_Field, Z_ApproveDocTypeIfNoOrderRefAnabled_2)
                                    If Result_OnApprove_DocTyp Then
                                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                                    End If
                                    Return Result_OnApprove_DocTyp
                                End If
                            End If
                        Else
                            Return Result_OnApprove_DocTyp
                        End If
                    Else
                        Return Result_OnApprove_DocTyp
                    End If
                Else
                    Return Result_OnApprove_DocTyp
                End If
                ' Reached only when all three regions exist but the text matches none of the four
                ' configured invoice codes. An empty value is rejected; anything else is cleared
                ' with the caller's default.
                Str_DocTyp = Z_Field.Value.Text
                If Str_DocTyp = "" Then Return False
                Result_OnApprove_DocTyp = gBooster.OnApproveClearingVsActive(Result, Region, Default_ApproveRegion)
                If Result_OnApprove_DocTyp Then
                    Globals.SPAP.VisitedRegions.Add(Region.Name)
                End If
                Return Result_OnApprove_DocTyp
            Catch ex As System.Exception
                ' Every error is rethrown as ApplicationException with the original as its inner
                ' exception. When that original already had an inner exception, its stack trace is
                ' also appended to the message.
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Approves a payment field by looking at its text and its bounding box, and treats an
        ''' empty field as acceptable only when CanBeEmpty is True.
        ''' </summary>
        Friend Function OnApprove_Payment(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean, ByVal CanBeEmpty As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Try
                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
                If ((InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0)) And Not Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ") Then
                    Try
                        If CVerifyCorePointer.GetComponent Then
                            If CVerifyCorePointer.GetActiveControl Then
                                If CVerifyCorePointer.ActiveControl.Region.Name = Region.Name Then Exit Try
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Exit Try
                            Else
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                            End If
                        Else
                            If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                        End If
                    Catch ex As Exception
                        If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                    Finally
                        CVerifyCorePointer.ReleaseActiveControl()
                        CVerifyCorePointer.ReleaseComponent()
                    End Try
                End If

                Dim Result_OnApprove_Payment As Boolean
                If CanBeEmpty Then
                    If Len(Region.Value.Text) > 0 Then
                        Result_OnApprove_Payment = Not Region.BoundingBox.IsEmpty
                    Else
                        Result_OnApprove_Payment = True
                    End If
                Else
                    Result_OnApprove_Payment = Not Region.BoundingBox.IsEmpty
                End If
                If Not Region.BoundingBox.IsEmpty Then
                    Result_OnApprove_Payment = OnApprove_IField(Result, Region, Default_ApproveRegion, True, False)
                ElseIf Len(Region.Value.Text) > 0 Then
                    ' Text without a location, such as a value typed or looked up rather than read
                    ' from the page, is cleared with default approval True.
                    Result_OnApprove_Payment = gBooster.OnApproveClearingVsActive(Result, Region, True)
                End If
                ' For example, empty text and an empty box with CanBeEmpty False leave False here,
                ' and nothing is recorded.
                If Result_OnApprove_Payment Then
                    Globals.SPAP.VisitedRegions.Add(Region.Name)
                End If
                Return Result_OnApprove_Payment
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Approves the invoice number according to the clearing settings and training, and a
        ''' clearing-field flag from gBooster can override the outcome.
        ''' </summary>
        Friend Function OnApprove_InvoiceNumber(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Try
                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
                If ((InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0)) And Not Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ") Then
                    Try
                        If CVerifyCorePointer.GetComponent Then
                            If CVerifyCorePointer.GetActiveControl Then
                                If CVerifyCorePointer.ActiveControl.Region.Name = Region.Name Then Exit Try
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Exit Try
                            Else
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                            End If
                        Else
                            If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                        End If
                    Catch ex As Exception
                        If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                    Finally
                        CVerifyCorePointer.ReleaseActiveControl()
                        CVerifyCorePointer.ReleaseComponent()
                    End Try
                End If

                ' With invoice number clearing turned off, the start value is True; with it on,
                ' the start value is False.
                Dim Result_OnApprove_InvoiceNumber As Boolean = Not Globals.SPAP.Config.gl_ClearingOfInvoiceNumber
                If Globals.SPAP.Config.gl_ClearingOfInvoiceNumber Then
                    ' The False start value is lifted only when the no-clearing-if-trained option
                    ' is on, training is enabled and a field training exists for the invoice
                    ' number. In that case, whether the region is filled and valid decides.
                    If Globals.SPAP.Config.gl_NoClearingOfInvoiceNumberIfIsTrainedAndFilled Then
                        If gTraining.isEnabled Then
                            If gTraining.ExistsFieldTraining(Result, gFieldMapping.InvoiceNumber) Then
                                If Not gBooster.IsRegionFilledAndValid(Result, gFieldMapping.InvoiceNumber) Then
                                    Result_OnApprove_InvoiceNumber = False
                                Else
                                    Result_OnApprove_InvoiceNumber = True
                                End If
                            End If
                        End If
                    Else
                        Result_OnApprove_InvoiceNumber = False
                    End If
                End If
                ' The clearing-field information overrides everything above: 1 forces False and 0
                ' forces True, while any other value keeps the earlier result. It may be fetched
                ' twice.
                If gBooster.GetClearingFieldInformation(Result, Region) = 1 Then
                    Result_OnApprove_InvoiceNumber = False
                ElseIf gBooster.GetClearingFieldInformation(Result, Region) = 0 Then
                    Result_OnApprove_InvoiceNumber = True
                End If
                If Result_OnApprove_InvoiceNumber Then
                    Globals.SPAP.VisitedRegions.Add(Region.Name)
                End If
                Return Result_OnApprove_InvoiceNumber
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Approves the net days payment condition only when a supplier can be determined from a
        ''' valid training. Without one, an error message asks the user to confirm the payment
        ''' information.
        ''' </summary>
        Friend Function OnApprove_PaymentConditionNetDays(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Try
                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
                If ((InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0)) And Not Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ") Then
                    Try
                        If CVerifyCorePointer.GetComponent Then
                            If CVerifyCorePointer.GetActiveControl Then
                                If CVerifyCorePointer.ActiveControl.Region.Name = Region.Name Then Exit Try
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Exit Try
                            Else
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                            End If
                        Else
                            If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                        End If
                    Catch ex As Exception
                        If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                    Finally
                        CVerifyCorePointer.ReleaseActiveControl()
                        CVerifyCorePointer.ReleaseComponent()
                    End Try
                End If
                Dim Result_OnApprove_PaymentConditionNetDays As Boolean = Not Default_ApproveRegion
                ' With the payment target group switched off, the field is approved outright.
                If Globals.SPAP.Config.EnabledFields.GroupPaymentTarget.IsEnabled Then
                    ' An empty string from GetTrainingIdIfValid means no valid training, and so no
                    ' supplier.
                    Dim supplier As String = gBooster.GetTrainingIdIfValid()
                    If supplier <> "" Then
                        Result_OnApprove_PaymentConditionNetDays = OnApprove_IField(Result, Region, False, True, False)
                    Else
                        Dim factory As CLanguageTransformer = Config.GetErrorPattern(207, "Lieferant wurde nicht bestimmt, bitte Zahlungsinformation bestätigen", "")
                        ' The message is attached to the field, and False keeps it unapproved, so
                        ' the user must confirm it.
                        gRegionMessages.Region_SetErrorMsg(Region, factory)
                        Result_OnApprove_PaymentConditionNetDays = False
                    End If
                Else
                    Result_OnApprove_PaymentConditionNetDays = True
                End If
                If Result_OnApprove_PaymentConditionNetDays Then
                    Globals.SPAP.VisitedRegions.Add(Region.Name)
                End If
                Return Result_OnApprove_PaymentConditionNetDays
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Shared approval core: after the same enabled, visited and verify focus checks as the
        ''' other handlers, it rejects an empty value unless CanBeEmpty is True, and otherwise
        ''' clears with the given default. It records approval only when CheckVisitedRegions is
        ''' True.
        ''' </summary>
        Friend Function OnApprove_IField(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean, ByVal CanBeEmpty As Boolean, ByVal CheckVisitedRegions As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
            If ((InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0)) And Not Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ") Then
                ' This block has no Catch, so an error from the verify component reaches the
                ' caller unwrapped, after Finally has released both pointers.
                Try
                    ' AndAlso means GetActiveControl is called only after GetComponent succeeds.
                    ' Both must succeed for the full evaluation to be reachable here.
                    If CVerifyCorePointer.GetComponent AndAlso CVerifyCorePointer.GetActiveControl Then
                        ' A field that is not focused and already approved returns True. The
                        ' focused field, or an unapproved one, continues to the check below.
                        If (CVerifyCorePointer.ActiveControl.Region.Name <> Region.Name) AndAlso Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
                    Else
                        If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                    End If
                Finally
                    CVerifyCorePointer.ReleaseActiveControl()
                    CVerifyCorePointer.ReleaseComponent()
                End Try
            End If

            Dim funcoutcome As Boolean

            ' And is not short-circuiting, so the text length is read even when CanBeEmpty is
            ' True.
            If Not CanBeEmpty And (Region.ToField.Value.Text.Length = 0) Then
                funcoutcome = False
            Else
                funcoutcome = gBooster.OnApproveClearingVsActive(Result, Region, Default_ApproveRegion)
            End If
            ' Callers in this class mostly pass False and do the recording themselves, so a field
            ' is not added twice.
            If CheckVisitedRegions And funcoutcome Then Globals.SPAP.VisitedRegions.Add(Region.Name)
            Return funcoutcome
        End Function

        ''' <summary>
        ''' Forces default approval True for an empty date. With CanBeEmpty False, an empty date
        ''' still fails in OnApprove_IField, because its length check comes first.
        ''' </summary>
        Friend Function OnApprove_Date(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean, ByVal CanBeEmpty As Boolean, ByVal CheckVisitedRegions As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If Region.ToField.Value.Text.Length = 0 Then
                Default_ApproveRegion = True
            End If

            Return OnApprove_IField(Result, Region, Default_ApproveRegion, CanBeEmpty, CheckVisitedRegions)
        End Function

        ''' <summary>
        ''' Approves a VAT registration number after a format check that depends on the configured
        ''' default country. A value of one character or less goes straight to OnApprove_IField.
        ''' </summary>
        Friend Function OnApprove_VatRegNo(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean, ByVal OwnVatNo As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Try
                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True
                Dim Int_InvoiceCountry As Integer = 0
                Dim Result_OnApprove_VatRegNo As Boolean = False
                If ((InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0)) And Not Globals.SPAP.VisitedRegions.HasApprove("ZZZZZZ") Then
                    Try
                        If CVerifyCorePointer.GetComponent Then
                            If CVerifyCorePointer.GetActiveControl Then
                                If CVerifyCorePointer.ActiveControl.Region.Name = Region.Name Then Exit Try
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Exit Try
                            Else
                                If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                            End If
                        Else
                            If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                        End If
                    Catch ex As Exception
                        If Globals.SPAP.VisitedRegions.HasApprove(Region.Name) Then Return True Else Return False
                    Finally
                        CVerifyCorePointer.ReleaseActiveControl()
                        CVerifyCorePointer.ReleaseComponent()
                    End Try
                End If
                If Len(Region.Value.Text) > 1 Then
                    ' For AU or NZ, in any letter case, an Australian ABN format or a New Zealand
                    ' GST number format counts as recognized; other countries use the VAT id
                    ' finder from the DXBooster object factory.
                    If Globals.SPAP.Config.gl_Default_Country.ToUpper = "AU" OrElse Globals.SPAP.Config.gl_Default_Country.ToUpper = "NZ" Then
                        If CCheckCodes.CheckABNFormat(Region.Value.Text) OrElse CCheckCodes.CheckNZGSTNumberFormat(Region.Value.Text) Then
                            ' ABN AU / GST number NZ
                            Int_InvoiceCountry = 1
                        Else
                            Int_InvoiceCountry = -1
                        End If
                    Else
                        Dim vatIdFinder As Invoices.VATIdFinder = DXBooster.ObjectFactory.CreateVATIdFinder()
                        If vatIdFinder.Check(Region.Value.Text) Then
                            Int_InvoiceCountry = 1
                        Else
                            Int_InvoiceCountry = -1
                        End If
                    End If
                Else
                    Result_OnApprove_VatRegNo = OnApprove_IField(Result, Region, Default_ApproveRegion, True, False)
                    If Result_OnApprove_VatRegNo Then
                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                    End If
                    Return Result_OnApprove_VatRegNo
                End If
                If Int_InvoiceCountry >= 1 Then
                    Result_OnApprove_VatRegNo = OnApprove_IField(Result, Region, Default_ApproveRegion, True, False)
                    If Result_OnApprove_VatRegNo Then
                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                    End If
                    Return Result_OnApprove_VatRegNo
                ElseIf Int_InvoiceCountry = 0 Then
                    If Globals.SPAP.Config.gl_VatID_ApproveNotCheckableVatIDs Then
                        Dim creditorid As String = ""
                        If Result.Regions.ItemExists(gFieldMapping.CreditorId) Then
                            creditorid = Result.Regions(gFieldMapping.CreditorId).ToField.Value.Text
                            If creditorid <> "" Then

                                Dim array As Integer() = Nothing

                                If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                                    array = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, creditorid)
                                Else
                                    array = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, creditorid)
                                End If
                                For Each matchId As Integer In array
                                    Dim salestaxid As String = gBooster.SelectRow(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnSalesTaxId, matchId)
                                    If Trim(UCase(salestaxid)) = Trim(UCase(Region.Value.Text)) Then
                                        Result_OnApprove_VatRegNo = OnApprove_IField(Result, Region, False, True, False)
                                        If Result_OnApprove_VatRegNo Then
                                            Globals.SPAP.VisitedRegions.Add(Region.Name)
                                        End If
                                        Return Result_OnApprove_VatRegNo
                                    End If
                                Next
                            End If
                        End If
                        gRegionMessages.Region_SetConstraintMsg(Region, Config.GetErrorPattern(217, "UStID scheint ok zu sein und wurde unabhängig vom Kreditor gefunden, bitte prüfen!", ""))

                        Result_OnApprove_VatRegNo = OnApprove_IField(Result, Region, True, True, False)
                        If Result_OnApprove_VatRegNo Then
                            Globals.SPAP.VisitedRegions.Add(Region.Name)
                        End If
                        Return Result_OnApprove_VatRegNo
                    Else
                        Result_OnApprove_VatRegNo = OnApprove_IField(Result, Region, Default_ApproveRegion, True, False)
                        If Result_OnApprove_VatRegNo Then
                            Globals.SPAP.VisitedRegions.Add(Region.Name)
                        End If
                        Return Result_OnApprove_VatRegNo
                    End If
                Else ' Int_InvoiceCountry = -1
                    Result_OnApprove_VatRegNo = OnApprove_IField(Result, Region, Default_ApproveRegion, True, False)
                    If Result_OnApprove_VatRegNo Then
                        Globals.SPAP.VisitedRegions.Add(Region.Name)
                    End If
                    Return Result_OnApprove_VatRegNo
                End If
            Catch ex As System.Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Approves the company code generously, with default True, when the region carries the
        ''' attribute BRAROZO.SPAP.CompanyCodeAutoSet set to "1"; otherwise it uses the caller's
        ''' default.
        ''' </summary>
        Friend Function OnApprove_CompanyCode(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean, ByVal CanBeEmpty As Boolean, ByVal VisitedRegions As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If (Region.Attribute("BRAROZO.SPAP.CompanyCodeAutoSet") = "1") Then
                Return OnApprove_IField(Result, Region, True, CanBeEmpty, VisitedRegions) ' großzügig ist auch ok...

            Else
                Return OnApprove_IField(Result, Region, Default_ApproveRegion, CanBeEmpty, VisitedRegions)
            End If
        End Function
        Friend Function OnApprove_Currency1(ByVal Result As RID, ByVal Region As Field, ByVal Default_ApproveRegion As Boolean, ByVal CanBeEmpty As Boolean, ByVal VisitedRegions As Boolean) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            ' A currency with no location on the page gets default approval True; one read from
            ' the page keeps the caller's default.
            If Region.BoundingBox.IsEmpty Then
                Return OnApprove_IField(Result, Region, True, CanBeEmpty, VisitedRegions)
            Else
                Return OnApprove_IField(Result, Region, Default_ApproveRegion, CanBeEmpty, VisitedRegions)
            End If
        End Function

        ''' <summary>
        ''' Requires an addressee only when receiver finding is on and the company code is not found
        ''' via the receiver; in every other case it passes.
        ''' </summary>
        Friend Function OnValidate_Addresse(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If Globals.SPAP.Config.gl_FindReceiver Then
                If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then Return True
                If Len(Region.Value.Text) > 0 Then Return True
                ' Error 66 is attached to the field before it fails, so the verifier sees why.
                gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(66, "Adressat/Rechnungsempfänger konnte nicht bestimmt werden", ""))
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Requires a barcode only when gl_BarcodeMustBeFound is set and the result name does not
        ''' contain the document splitter base page type. Results of that page type pass without a
        ''' barcode.
        ''' </summary>
        Friend Function OnValidate_Barcode(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If (Globals.SPAP.Config.gl_BarcodeMustBeFound) AndAlso (InStr(Result.Name, Globals.SPAP.FingerprintMapping.DocSplitterBasePagetype) = 0) Then
                If Len(Region.Value.Text) = 0 Then
                    gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(67, "Barcode konnte nicht bestimmt werden", ""))
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Valid only when the text exactly matches one of the four configured invoice codes. No
        ''' error message is set on failure.
        ''' </summary>
        Friend Function OnValidate_DocTyp(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If Region.Value.Text = Globals.SPAP.Config.gl_Invoice_RMB Or Region.Value.Text = Globals.SPAP.Config.gl_Invoice_ROB Or Region.Value.Text = Globals.SPAP.Config.gl_Invoice_GMB Or Region.Value.Text = Globals.SPAP.Config.gl_Invoice_GOB Then Return True
            Return False
        End Function

        Friend Function OnValidate_CompanyCode(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            ' Demands a company code only when it is meant to be found via the receiver; otherwise
            ' an empty value is accepted.
            If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                If Len(Region.Value.Text) = 0 Then
                    gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(69, "Bukrs/Adressat konnte nicht bestimmt werden", ""))
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Accepts a position price unit that parses as a decimal under the invariant culture and
        ''' that Document.IsValidPricingUnit accepts. Both failure paths attach error 70.
        ''' </summary>
        Friend Function OnValidate_PosPriceUnit(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Dim result_OnValidate_PosPriceUnit As Boolean = False
            Dim textValue As String = Region.ToField.Value.Text
            Dim Z_Decimal As Decimal
            ' The invariant culture fixes the decimal separator as a point, so "1.5" parses to 1.5
            ' whatever the machine's culture is, and "abc" fails.
            If Decimal.TryParse(textValue, Globalization.NumberStyles.Number, Globalization.NumberFormatInfo.InvariantInfo, Z_Decimal) Then
                If Document.IsValidPricingUnit(Z_Decimal) Then
                    result_OnValidate_PosPriceUnit = True
                Else
                    gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(70, "Invalid pricing unit", ""))
                End If
            Else
                gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(70, "Invalid pricing unit", ""))
            End If
            Return result_OnValidate_PosPriceUnit
        End Function

        Friend Function OnValidate_InvoiceDate(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            ' Converts the field text to a date with the core utilities, then measures it against
            ' the current time in days.
            Dim Z_Date As Date = CoreApplication.Utilities.VariantFromDate(Region.Value.Text)
            ' DateDiff from Now to the invoice date gives a negative number for past dates and a
            ' positive one for future dates.
            Dim LDiff As Long = DateDiff("d", Now, Z_Date)
            If LDiff < 0 Then
                ' A configured allowed deviation of -1 or less turns off the past-date limit. For
                ' example, with a limit of 30, a date 45 days ago gives LDiff -45, which exceeds
                ' 30 and fails with error 71, showing 45 days.
                If Globals.SPAP.Config.gl_ErlaubteRechnungsdatumAbweichung > -1 Then
                    If Math.Abs(LDiff) > Globals.SPAP.Config.gl_ErlaubteRechnungsdatumAbweichung Then
                        gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(71, "Datum liegt zu weit in der Vergangenheit (|1~S| Tage)", CStr(Math.Abs(LDiff))))
                        Return False
                    End If
                End If
            ElseIf LDiff > 0 Then
                ' Any date that lies in the future fails, whatever the limit; the number of days
                ' is passed into error pattern 72.
                gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(72, "Datum liegt in der Zukunft (|1~S| Tage)", CStr(Math.Abs(LDiff))))
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' An empty value passes. A filled one must lie strictly between 0 and 100, so 0 and 100
        ''' themselves fail with error 74, while 99.5 passes.
        ''' </summary>
        Friend Function OnValidate_Percentage(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If Region.Value.Text <> "" Then
                Dim number As Decimal = CDec(CoreApplication.Utilities.VariantFromDecimal(Region.Value.Text))
                If (Convert.ToDouble(number) > 0) And (Convert.ToDouble(number) < 100) Then
                    Return True
                Else
                    gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(74, "Wert ist ungültig. Prozentzahl darf aus (0.0,100.0) sein!", ""))
                    Return False
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Only the exact texts "0" and "1" are valid service date indicators. An empty value or
        ''' anything else fails with error 402.
        ''' </summary>
        Friend Function OnValidate_ServiceDateIndicator(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            Dim text As String = Region.Value.Text
            If (text = "") Or ((text <> "0") And (text <> "1")) Then
                gRegionMessages.Region_SetErrorMsg(Region, gBooster.GetErrorPattern(402, "Bitte Leistungsdatum überprüfen", ""))
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' An empty IBAN passes. A filled one must pass the IBAN finder's validation, and its
        ''' second output is discarded. No error message is set on failure.
        ''' </summary>
        Friend Function OnValidate_IBAN(ByVal Result As RID, ByVal Region As Field) As Boolean
            If Not Globals.SPAP.Config.EnabledFields.IsEnabled(Region.Name) Then Return True
            If Not String.IsNullOrEmpty(Region.Value.Text) Then
                Dim z_validator As Invoices.IBANFinder = DXBooster.ObjectFactory.CreateIBANFinder()
                Dim dummy As String = String.Empty
                If Not z_validator.ValidateIBAN(Region.Value.Text, dummy) Then
                    Return False
                End If
            End If
            Return True
        End Function

#End Region

    End Class
End Namespace
