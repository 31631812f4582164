' Fills and validates the supplier (creditor) fields of a document against the catalog's creditor
' table. FieldConstrain_SetCreditorInformation looks up the creditor id. It then either copies
' name, city, zip, country and bank data from a matching row into their regions, or marks all of
' them failed with one shared error message. FieldConstrain_SetCreditorCompanycode checks or fills
' the company code region from the addressee table, the creditor rows, or the batch and document
' configuration. Both read their switches from Globals.SPAP.Config and write results only through
' gRegionMessages, and the flag that Reset sets decides whether a missing region in the company
' code routine throws.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCAT

Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP

    Partial Class ConstraintHandler

        ''' <summary>
        ''' Set to True by Reset. Only FieldConstrain_SetCreditorCompanycode reads it, to choose
        ''' between throwing an ApplicationException and exiting quietly when a required region
        ''' cannot be fetched.
        ''' </summary>
        Private RaiseErrorOnMissingRegionInFieldConstrain As Boolean

        Public Sub New()
            ' Initialisation goes through Reset, so a new handler and a reset handler start with
            ' the same flag value.
            Reset()
        End Sub

        Public Sub Reset()
            RaiseErrorOnMissingRegionInFieldConstrain = True
        End Sub

        ' ************************************************************************** 

        '                       Function Vendor_Constraints

        ' ************************************************************************** 
#Region "Function Vendor_Constraints"


        ' ************************************************************************** 
        ' Name:         FieldConstrain_SetCreditorInformation
        ' In:           Result, Regions: As usual
        '
        ' Function:     Sets the Creditor related fields.
        ' ************************************************************************** 
        Friend Function FieldConstrain_SetCreditorInformation(ByVal Result As RID, ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue
            ' When the creditor id field is disabled there is nothing to check, so OK is returned
            ' without touching any region.
            If Not Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then _
                Return EGeneratingConstraintReturnValue.exitConstraintsOK

            log_debug("FieldConstrain_SetCreditorInformation", "Start")

            ' Without a catalog database no lookup is possible. Only the CreditorId and
            ' CompanyCode regions are handled: if empty, they are set to empty text with an ok
            ' state. This path returns exitConstraintsNoUpdate, while every other return in this
            ' function uses exitConstraintsOK.
            If Globals.SPAP.Config.gl_Databaseless Then
                Dim RegionToSet As Field = Nothing
                ' RegionToSet is reused for both lookups and refilled by Result_GetRegion each
                ' time. A region that already has text keeps it.
                If gSPCore.Result_GetRegion(Result, gFieldMapping.CreditorId, RegionToSet) Then
                    If String.IsNullOrEmpty(RegionToSet.Value.Text) Then gRegionMessages.Region_Set_Always(RegionToSet, String.Empty, EState.Region_ok, EError.core_ok, Nothing)
                End If
                If gSPCore.Result_GetRegion(Result, gFieldMapping.CompanyCode, RegionToSet) Then
                    If String.IsNullOrEmpty(RegionToSet.Value.Text) Then gRegionMessages.Region_Set_Always(RegionToSet, String.Empty, EState.Region_ok, EError.core_ok, Nothing)
                End If
                Return EGeneratingConstraintReturnValue.exitConstraintsNoUpdate
            End If

            Dim i As Integer = 0
            Dim Region_CompanyCode As Field = Nothing
            Dim Region_CreditorId As Field = Nothing
            Dim Region_CreditorName As Field = Nothing
            Dim Region_CreditorCity As Field = Nothing
            Dim Region_CreditorZip As Field = Nothing
            Dim Region_BankNumber As Field = Nothing
            Dim Region_AccountNumber As Field = Nothing
            Dim Region_IBAN As Field = Nothing
            Dim Value_CompanyCode As [String] = ""
            Dim Value_CreditorId As [String] = ""
            Dim Value_CreditorName As [String] = ""
            Dim Value_CreditorCity As [String] = ""
            Dim Value_CreditorZip As [String] = ""
            Dim Value_BankNumber As [String] = ""
            Dim Value_AccountNumber As [String] = ""
            Dim Value_IBAN As [String] = ""

            Dim Region_CreditorCountry As Field = Nothing : Dim Value_CreditorCountry As [String] = ""

            Dim ErrorMessageAddIn As String = ""

            ' Return values are ignored here, unlike in FieldConstrain_SetCreditorCompanycode, so
            ' a missing region does not abort this function. ErrorMessageAddIn is filled but not
            ' read again in this function.
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorId, Region_CreditorId, Value_CreditorId, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorName, Region_CreditorName, Value_CreditorName, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorCity, Region_CreditorCity, Value_CreditorCity, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorZip, Region_CreditorZip, Value_CreditorZip, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorBankNumber, Region_BankNumber, Value_BankNumber, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorAccountNumber, Region_AccountNumber, Value_AccountNumber, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorIBAN, Region_IBAN, Value_IBAN, ErrorMessageAddIn)
            Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CompanyCode, Region_CompanyCode, Value_CompanyCode, ErrorMessageAddIn)

            ' The country region is only fetched when the country field is enabled.
            If Globals.SPAP.Config.EnabledFields.CreditorCountry.isEnabled Then
                Region_GetRegionAndValue("FieldConstrain_SetCreditorInformation", Regions, gFieldMapping.CreditorCountry, Region_CreditorCountry, Value_CreditorCountry, ErrorMessageAddIn)
            End If

            ' Only the id is trimmed, so " 4711 " is looked up as "4711". The other values are
            ' compared exactly as read.
            Value_CreditorId = Trim(Value_CreditorId)

            ' The region Verify reports as current. The bank and IBAN steps below use it to avoid
            ' overwriting a bank number, account number or IBAN whose own region is the current
            ' one.
            Dim LastChangedRegion As String = Verify.GetCurrentRegionName(False)
            Dim iCreditors As Integer()
            ' With gl_Creditor_Accept_Leading_Zeros off, the id column is searched with the
            ' IgnoreLeadingZeros variant, otherwise with the WithLeadingZeros variant. Either way
            ' iCreditors holds the matching row indexes and may hold several.
            If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                iCreditors = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, Value_CreditorId)
            Else
                iCreditors = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, Value_CreditorId)
            End If
            Dim errorMessageOnErrorState As CLanguageTransformer
            ' An empty id or no matching row is a failure. The error is pattern 1 for an empty id,
            ' or pattern 2 with the id passed as its placeholder argument. Every dependent region
            ' is cleared and flagged with that same message.
            If Len(Value_CreditorId) = 0 Or UBound(iCreditors) < 0 Then
                If Value_CreditorId = "" Then
                    errorMessageOnErrorState = gBooster.GetErrorPattern(1, "Bitte Lieferant auswählen", "")
                Else
                    errorMessageOnErrorState = gBooster.GetErrorPattern(2, "Kein Lieferant mit der Nummer |1~S| gefunden", Value_CreditorId)
                End If

                ' The id region only gets its state changed, so the id as read stays visible. The
                ' dependent regions are also blanked.
                gRegionMessages.Region_State_Set(Region_CreditorId, EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                gRegionMessages.Region_Set_Always(Region_CreditorName, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                gRegionMessages.Region_Set_Always(Region_CreditorCity, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                gRegionMessages.Region_Set_Always(Region_CreditorZip, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                gRegionMessages.Region_Set_Always(Region_CreditorCountry, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                ' Bank number, account number and IBAN are only touched when the configuration
                ' does not limit this routine to name, zip, city and country. The same switch
                ' guards every bank write below.
                If Not Globals.SPAP.Config.gl_SetCreditorInformationOnlyNameZipCityCountry Then
                    gRegionMessages.Region_Set_Always(Region_BankNumber, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                    gRegionMessages.Region_Set_Always(Region_AccountNumber, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                    gRegionMessages.Region_Set_Always(Region_IBAN, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                End If

                log_debug("FieldConstrain_SetCreditorInformation", errorMessageOnErrorState.Text)
            Else
                log_debug("FieldConstrain_SetCreditorInformation", "Set creditor data on the base of the id")

                Dim Value As [String]
                Dim SetData As Boolean
                ' With company-code filtering on, data is copied only if all matching rows agree
                ' on one company code that fits the document. Example: codes 1000 and 1000 with
                ' document code 1000 or empty give SetData True. Codes 1000 and 2000 give False. A
                ' first row with an empty code starts SetData as True, but any later row with a
                ' non-empty code turns it False.
                If Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, iCreditors(0))
                    If Value <> "" Then
                        If Value = Value_CompanyCode Or Value_CompanyCode = "" Then
                            SetData = True
                        Else
                            SetData = False
                        End If
                    Else
                        SetData = True
                    End If
                    If SetData Then
                        ' The loop starts at 1 because row 0 already supplied Value. A single
                        ' match skips the loop entirely.
                        For i = 1 To iCreditors.Length - 1
                            If Value <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, iCreditors(i)) Then
                                SetData = False
                            End If
                        Next
                    End If
                Else
                    SetData = True
                End If

                ' Every field is copied from the first matching row, iCreditors(0), and marked ok,
                ' replacing whatever was read from the document.
                If SetData Then
                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnName, iCreditors(0))
                    gRegionMessages.Region_Set_Always(Region_CreditorName, Value, EState.Region_ok, EError.core_ok, Nothing)

                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCity, iCreditors(0))
                    gRegionMessages.Region_Set_Always(Region_CreditorCity, Value, EState.Region_ok, EError.core_ok, Nothing)

                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnZip, iCreditors(0))
                    gRegionMessages.Region_Set_Always(Region_CreditorZip, Value, EState.Region_ok, EError.core_ok, Nothing)

                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditors(0))
                    gRegionMessages.Region_Set_Always(Region_CreditorCountry, Value, EState.Region_ok, EError.core_ok, Nothing)

                    If Not Globals.SPAP.Config.gl_SetCreditorInformationOnlyNameZipCityCountry Then
                        ' VB's And binds tighter than Or. So this reads: (the current region is
                        ' neither bank number nor account number, and both are empty) or the
                        ' current region is the creditor id or company code. Example: after a new
                        ' creditor id, both fields are refreshed even if already filled. After the
                        ' account number is edited, both stay as typed.
                        If LastChangedRegion <> gFieldMapping.CreditorBankNumber And LastChangedRegion <> gFieldMapping.CreditorAccountNumber And Value_BankNumber = "" And Value_AccountNumber = "" Or LastChangedRegion = gFieldMapping.CreditorId Or LastChangedRegion = gFieldMapping.CompanyCode Then
                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnBankNumber, iCreditors(0))
                            gRegionMessages.Region_Set_Always(Region_BankNumber, Value, EState.Region_ok, EError.core_ok, Nothing)

                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnAccountNumber, iCreditors(0))
                            gRegionMessages.Region_Set_Always(Region_AccountNumber, Value, EState.Region_ok, EError.core_ok, Nothing)
                        End If

                        ' The IBAN follows the same rule. It is refreshed when it is empty and not
                        ' the current region, or when the id or company code is the current
                        ' region.
                        If LastChangedRegion <> gFieldMapping.CreditorIBAN And Value_IBAN = "" Or LastChangedRegion = gFieldMapping.CreditorId Or LastChangedRegion = gFieldMapping.CompanyCode Then
                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnIBAN, iCreditors(0))
                            gRegionMessages.Region_Set_Always(Region_IBAN, Value, EState.Region_ok, EError.core_ok, Nothing)
                        End If
                    End If
                Else
                    ' SetData can only be False when filtering is on. In that case this branch
                    ' looks for the single row whose company code equals the document's, rather
                    ' than giving up.
                    If Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                        Dim iCompanyCreditor As Integer = -1
                        ' Len returns an Integer, and any non-zero length converts to True, so the
                        ' search runs only for a non-empty company code. The first row with an
                        ' equal code wins.
                        If Len(Value_CompanyCode) Then
                            For Each CreditorIndex In iCreditors
                                If gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, CreditorIndex) = Value_CompanyCode Then
                                    iCompanyCreditor = CreditorIndex
                                    Exit For
                                End If
                            Next
                        End If

                        ' Here Not applies to the whole comparison, so this requires a non-empty
                        ' company code and a found row. The copy below mirrors the SetData branch
                        ' but reads from iCompanyCreditor.
                        If Not Len(Value_CompanyCode) = 0 And iCompanyCreditor >= 0 Then
                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnName, iCompanyCreditor)
                            gRegionMessages.Region_Set_Always(Region_CreditorName, Value, EState.Region_ok, EError.core_ok, Nothing)

                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCity, iCompanyCreditor)
                            gRegionMessages.Region_Set_Always(Region_CreditorCity, Value, EState.Region_ok, EError.core_ok, Nothing)

                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnZip, iCompanyCreditor)
                            gRegionMessages.Region_Set_Always(Region_CreditorZip, Value, EState.Region_ok, EError.core_ok, Nothing)

                            Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCompanyCreditor)
                            gRegionMessages.Region_Set_Always(Region_CreditorCountry, Value, EState.Region_ok, EError.core_ok, Nothing)

                            If Not Globals.SPAP.Config.gl_SetCreditorInformationOnlyNameZipCityCountry Then
                                If LastChangedRegion <> gFieldMapping.CreditorBankNumber And LastChangedRegion <> gFieldMapping.CreditorAccountNumber And Value_BankNumber = "" And Value_AccountNumber = "" Or LastChangedRegion = gFieldMapping.CreditorId Or LastChangedRegion = gFieldMapping.CompanyCode Then
                                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnBankNumber, iCompanyCreditor)
                                    gRegionMessages.Region_Set_Always(Region_BankNumber, Value, EState.Region_ok, EError.core_ok, Nothing)

                                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnAccountNumber, iCompanyCreditor)
                                    gRegionMessages.Region_Set_Always(Region_AccountNumber, Value, EState.Region_ok, EError.core_ok, Nothing)
                                End If

                                If LastChangedRegion <> gFieldMapping.CreditorIBAN And Value_IBAN = "" Or LastChangedRegion = gFieldMapping.CreditorId Or LastChangedRegion = gFieldMapping.CompanyCode Then
                                    Value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnIBAN, iCompanyCreditor)
                                    gRegionMessages.Region_Set_Always(Region_IBAN, Value, EState.Region_ok, EError.core_ok, Nothing)
                                End If
                            End If
                        Else
                            ' No row fits the document's company code. An empty id gives pattern
                            ' 1. Remaining matches give pattern 3 when the company code field is
                            ' enabled; otherwise the function returns OK and leaves the creditor
                            ' fields unchanged. No matches gives pattern 2.
                            If Value_CreditorId = "" Then
                                errorMessageOnErrorState = gBooster.GetErrorPattern(1, "Bitte Lieferant auswählen", "")
                            ElseIf iCreditors.Length > 0 Then
                                If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled Then
                                    errorMessageOnErrorState = gBooster.GetErrorPattern(3, "Unbekannter Buchungskreis", "")
                                Else
                                    Return EGeneratingConstraintReturnValue.exitConstraintsOK
                                End If
                            Else
                                errorMessageOnErrorState = gBooster.GetErrorPattern(2, "Kein Lieferant mit der Nummer |1~S| gefunden", Value_CreditorId)
                            End If

                            ' Failure handling matches the no-match case above: the id region is
                            ' only flagged, and the dependent regions are blanked and flagged with
                            ' the same message.
                            gRegionMessages.Region_State_Set(Region_CreditorId, EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                            gRegionMessages.Region_Set_Always(Region_CreditorName, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                            gRegionMessages.Region_Set_Always(Region_CreditorCity, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                            gRegionMessages.Region_Set_Always(Region_CreditorZip, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                            gRegionMessages.Region_Set_Always(Region_CreditorCountry, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                            If Not Globals.SPAP.Config.gl_SetCreditorInformationOnlyNameZipCityCountry Then
                                gRegionMessages.Region_Set_Always(Region_BankNumber, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                                gRegionMessages.Region_Set_Always(Region_AccountNumber, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                                gRegionMessages.Region_Set_Always(Region_IBAN, "", EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                            End If

                            log_debug("FieldConstrain_SetCreditorInformation", errorMessageOnErrorState.Text)
                        End If
                    End If
                End If
            End If
            ' Every path reaching here reports OK. Failures are expressed through region states,
            ' not through the return value.
            Return EGeneratingConstraintReturnValue.exitConstraintsOK
        End Function

        ''' <summary>
        ''' Runs only when both the creditor id and company code fields are enabled and company-code
        ''' filtering is on.
        ''' </summary>
        Friend Function FieldConstrain_SetCreditorCompanycode(ByVal Result As RID, ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue
            If Not Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Or Not Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled Then _
                Return EGeneratingConstraintReturnValue.exitConstraintsOK

            If Not Globals.SPAP.Config.gl_FilterOnCompanyCode Then _
                Return EGeneratingConstraintReturnValue.exitConstraintsOK

            ' Without a database there is no table to derive or check the company code from, so
            ' the region is left untouched.
            If Globals.SPAP.Config.gl_Databaseless Then
                Return EGeneratingConstraintReturnValue.exitConstraintsOK
            End If

            log_debug("FieldConstrain_SetCreditorCompanycode", "Start")


            Dim Region_CompanyCode As Field = Nothing
            Dim Region_CreditorId As Field = Nothing
            Dim Value_CompanyCode As [String] = ""
            Dim Value_CreditorId As [String] = ""

            Dim AbortFuction As Boolean = False
            Dim ErrorMessageAddIn As String = ""

            ' Both regions are required here. The text gathered in ErrorMessageAddIn by these
            ' calls is used in the log entry and exception below.
            If Not Region_GetRegionAndValue("FieldConstrain_SetCreditorCompanycode", Regions, gFieldMapping.CompanyCode, Region_CompanyCode, Value_CompanyCode, ErrorMessageAddIn) Then
                AbortFuction = True
            End If

            If Not Region_GetRegionAndValue("FieldConstrain_SetCreditorCompanycode", Regions, gFieldMapping.CreditorId, Region_CreditorId, Value_CreditorId, ErrorMessageAddIn) Then
                AbortFuction = True
            End If

            ' Trimmed before any lookup, so surrounding spaces do not cause a "not found" result.
            Value_CreditorId = Trim(Value_CreditorId)

            ' Both fetches run before aborting, so ErrorMessageAddIn covers each missing region.
            ' With the flag True an ApplicationException is thrown; otherwise Exit Function
            ' returns the default value of the return enum.
            If AbortFuction Then
                log_debug("FieldConstrain_SetCreditorCompanycode", "Aborting function: " & ErrorMessageAddIn)
                If RaiseErrorOnMissingRegionInFieldConstrain Then
                    Throw New ApplicationException("Aborting function FieldConstrain_SetCreditorCompanycode because " & ErrorMessageAddIn)
                End If

                Exit Function
            End If

            Dim InternalBooster As Integer()

            Dim errorMessageOnErrorState As CLanguageTransformer
            Dim iCreditors As Integer()
            ' Two strategies. Via the receiver, the company code is validated against the
            ' addressee table, or derived from the creditor rows when empty. Otherwise it is set
            ' from configuration or from the first creditor row.
            If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                If Value_CompanyCode <> "" Then

                    ' Exact search of the addressee table's company code column for the document's
                    ' code. An empty result means no addressee carries this code, and pattern 3 is
                    ' raised on the company code region.
                    InternalBooster = ConvertToIntArray(gCatDB.FullMatch(gDatabaseMapping.TableAddressee.Name, New String() {gDatabaseMapping.TableAddressee.ColumnCompanyCode}, New String() {Value_CompanyCode}, New EDBSearchMode() {EDBSearchMode.DBSearchEXACT_ABS}, EFullmatchNotesSpeedup.Notes_AllFields))
                    If UBound(InternalBooster) < 0 Then
                        errorMessageOnErrorState = gBooster.GetErrorPattern(3, "Unbekannter Buchungskreis", "")
                        gRegionMessages.Region_State_Set(Region_CompanyCode, EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                    Else
                        ' The code is known, so IsPairOfRegionsMatchedViaTableMatch checks the
                        ' creditor id and company code regions of Result against the creditor
                        ' table's id and company code columns. On False, pattern 4 is raised. The
                        ' two region display names, joined by "|", fill placeholders 1 and 2.
                        If Not gBooster.IsPairOfRegionsMatchedViaTableMatch(Result, gFieldMapping.CreditorId, gFieldMapping.CompanyCode, gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode) Then
                            errorMessageOnErrorState = gBooster.GetErrorPattern(4, "1~R| ist mit |2~R| nicht vereinbar", gBooster.RegionNames(gFieldMapping.CreditorId, gFieldMapping.CreditorId) & "|" & gBooster.RegionNames(gFieldMapping.CompanyCode, gFieldMapping.CompanyCode))
                            gRegionMessages.Region_State_Set(Region_CompanyCode, EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                        Else
                            ' The region is set ok, so the code as read is accepted.
                            gRegionMessages.Region_State_Set(Region_CompanyCode, EState.Region_ok, EError.core_ok, Nothing)
                        End If
                    End If
                Else
                    ' With an empty company code, it is derived from the creditor rows, but only
                    ' when they all carry the same non-empty code.
                    Dim UniqueCompanyCodeEnabled As Boolean
                    Dim UniqueCompanyCode As String = ""

                    log_debug("FieldConstrain_SetCreditorCompanycode", "Check for unique CompanyCode on Creditor")

                    'The Creditor must be filled
                    If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                        InternalBooster = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, Value_CreditorId)
                    Else
                        InternalBooster = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, Value_CreditorId)
                    End If

                    ' A missing or unknown creditor is only logged here. No region state changes,
                    ' so the company code stays empty without an error.
                    If Len(Value_CreditorId) = 0 Or UBound(InternalBooster) < 0 Then
                        If Value_CreditorId = "" Then
                            errorMessageOnErrorState = gBooster.GetErrorPattern(1, "Bitte Lieferant auswählen", "")
                        Else
                            errorMessageOnErrorState = gBooster.GetErrorPattern(2, "Kein Lieferant mit der Nummer |1~S| gefunden", Value_CreditorId)
                        End If

                        log_debug("FieldConstrain_SetCreditorCompanycode", errorMessageOnErrorState.Text)
                    Else
                        'Check if Creditor has unique CompanyCode
                        UniqueCompanyCode = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, InternalBooster(0))
                        UniqueCompanyCodeEnabled = True
                        ' Example: rows with codes 1000, 1000 and 1000 keep
                        ' UniqueCompanyCodeEnabled True. A row with 2000 turns it False, and
                        ' pattern 3 is set on the company code region.
                        For iCreditor = 1 To InternalBooster.Length - 1
                            If UniqueCompanyCode <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, InternalBooster(iCreditor)) Then
                                UniqueCompanyCodeEnabled = False
                            End If
                        Next

                        UniqueCompanyCode = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, InternalBooster(0))
                        If UniqueCompanyCodeEnabled And UniqueCompanyCode <> "" Then
                            log_debug("FieldConstrain_SetCreditorCompanycode", "Set unique CompanyCode from creditor id")
                            ' Left keeps at most 20 characters, so a 25-character code keeps its
                            ' first 20. The CompanyCodeAutoSet attribute set to "1" records that
                            ' this routine filled the value.
                            gRegionMessages.Region_Set_Always(Region_CompanyCode, Left(UniqueCompanyCode, 20), EState.Region_ok, EError.core_ok, Nothing)
                            Region_CompanyCode.Attribute("BRAROZO.SPAP.CompanyCodeAutoSet") = "1"
                        Else
                            errorMessageOnErrorState = gBooster.GetErrorPattern(3, "Unbekannter Buchungskreis", "")
                            gRegionMessages.Region_State_Set(Region_CompanyCode, EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                        End If
                    End If
                End If
            Else
                ' Without the receiver lookup, a matched creditor is required before anything is
                ' set. Failures flag the company code region, not the id region.
                If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                    iCreditors = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, Value_CreditorId)
                Else
                    iCreditors = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, Value_CreditorId)
                End If

                If UBound(iCreditors) < 0 Or Value_CreditorId = "" Then
                    If Value_CreditorId = "" Then
                        errorMessageOnErrorState = gBooster.GetErrorPattern(1, "Bitte Lieferant auswählen", "")
                    Else
                        errorMessageOnErrorState = gBooster.GetErrorPattern(2, "Kein Lieferant mit der Nummer |1~S| gefunden", Value_CreditorId)
                    End If

                    gRegionMessages.Region_State_Set(Region_CompanyCode, EState.Region_Failed, EError.constraint_failed, errorMessageOnErrorState)
                Else
                    Dim iBatchCompanycode As String
                    Dim iDocCompanycode As String

                    ' Priority is the document-level configured code first, then the batch-level
                    ' one. Only when both are empty is the first matching creditor row's code
                    ' used, truncated to 20 characters. Example: empty doc code and set batch code
                    ' gives the batch code; both set gives the doc code. Configured codes are
                    ' written untruncated.
                    iBatchCompanycode = Globals.SPAP.Config.gl_batch_Companycode
                    iDocCompanycode = Globals.SPAP.Config.gl_doc_Companycode
                    If iBatchCompanycode = "" AndAlso iDocCompanycode = "" Then
                        Dim value As String
                        value = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, iCreditors(0))

                        gRegionMessages.Region_Set_Always(Region_CompanyCode, Left(value, 20), EState.Region_ok, EError.core_ok, Nothing)
                    ElseIf iDocCompanycode <> "" Then
                        gRegionMessages.Region_Set_Always(Region_CompanyCode, iDocCompanycode, EState.Region_ok, EError.core_ok, Nothing)
                    Else
                        gRegionMessages.Region_Set_Always(Region_CompanyCode, iBatchCompanycode, EState.Region_ok, EError.core_ok, Nothing)
                    End If
                End If
            End If
            ' Returns OK on every path that does not abort; outcomes are carried by the region
            ' states.
            Return EGeneratingConstraintReturnValue.exitConstraintsOK
        End Function


#End Region

    End Class

End Namespace
