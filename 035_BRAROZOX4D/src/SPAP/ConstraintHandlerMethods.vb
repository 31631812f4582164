' Validates a creditor's tax id and VAT id regions, numbers table position rows, and copies the
' header order number into position order-number cells, all as field-constraint routines of the
' ConstraintHandler partial class. Each routine reads its regions from the RegionsDictionary
' through Region_GetRegionAndValue or Regions_GetArrayRegion and is gated by flags in
' Globals.SPAP.Config. Problems are reported by setting region states through gRegionMessages, not
' through the return value: every explicit Return yields CheckResult.Pass. The VAT routine matches
' the creditor against master data through gBooster and gCatDB, then compares entered ids with
' stored ones under German, EU, weak and strict rule sets. A missing required region either throws
' ApplicationException or passes, depending on RaiseErrorOnMissingRegionInFieldConstrain.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DContext.SolutionSupport.Invoices
Imports Zendelor.AddIn.DRID


Namespace SPAP
Partial Class ConstraintHandler

#Region "FieldConstrain back end methods"

    ''' <summary>
    ''' Failures found here end either as EState.Failed, set directly on a region, or as
    ''' EState.SuspiciousCheck, collected through VatNrOk and UpdLang and applied to both tax
    ''' regions at the end.
    ''' </summary>
    Friend Function FieldConstrain_CheckVatNr _
    (ByVal Result As Zendelor.AddIn.DRID.RID, _
     ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue

        ' as the field "CreditorVatId" and "CreditorSalesTaxId" is a virtual one, the whole check is only done if
        ' the fields are LIVE in the script
        If Globals.SPAP.Config.EnabledFields.CreditorSalesTaxId.isEnabled = False AndAlso _
           Globals.SPAP.Config.EnabledFields.CreditorTaxId.isEnabled = False Then
            ' With both virtual tax fields disabled there is nothing to check, so no region state
            ' is touched.
            Return CheckResult.Pass
        Else
            ' LZ is passed unchanged as the last argument to every FullMatch call in this method.
            Const LZ = 10
            log_debug("FieldConstrain_CheckVatNr", "Start")

            ' VatNrOk is the overall verdict, which starts true and is cleared by any branch that
            ' wants both regions flagged. UpdLang carries the message of the last branch that
            ' built one.
            Dim VatNrOk As Boolean
            Dim VatIdOk As Boolean
            Dim IsCompanyCode As Boolean
            Dim UpdLang As CLanguageTransformer

            UpdLang = Nothing
            IsCompanyCode = False
            VatNrOk = True
            Dim ErrMsg As String = ""

            Dim AbortQuery As Boolean = False
            Dim AbortFunc As Boolean
            Dim TaxIdRgn As Field = Nothing
            Dim TaxIdValue As String = ""
            Dim SalesTaxIdRgn As Field = Nothing
            Dim SalesTaxIdValue As String = ""
            Dim CreditorIdRgn As Field = Nothing
            Dim CreditorIdValue As String = ""
            Dim CompanyCodeRgn As Field = Nothing
            Dim CompanyCodeValue As String = ""

            ' VB's And does not short-circuit, so both lookups always run and both out-values are
            ' filled. The method aborts only when neither tax region exists, and ErrMsg keeps the
            ' text of the last failed lookup.
            AbortFunc = Not Region_GetRegionAndValue("FieldConstrain_CheckVatNr", Regions, gFieldMapping.CreditorTaxId, _
                                                     TaxIdRgn, TaxIdValue, ErrMsg) And _
                        Not Region_GetRegionAndValue("FieldConstrain_CheckVatNr", Regions, gFieldMapping.CreditorSalesTaxId, _
                                                     SalesTaxIdRgn, SalesTaxIdValue, ErrMsg)
            ' we need at least one of the regions for the check,
            ' the other one can be automatically found if the CustomerId is present
            AbortQuery = AbortFunc

            ' The success of this lookup is not used as a gate; the database branch later re-reads
            ' the creditor value from the region's own text.
            Region_GetRegionAndValue("FieldConstrain_CheckVatNr", Regions, gFieldMapping.CreditorId, _
                                     CreditorIdRgn, CreditorIdValue, ErrMsg)

            ' CompanyCode is optional, and IsCompanyCode records whether it was found.
            ' Company-code filtering below also requires gl_FilterOnCompanyCode and a non-empty
            ' value.
            AbortFunc = Not (Region_GetRegionAndValue("FieldConstrain_CheckVatNr", Regions, gFieldMapping.CompanyCode, _
                                                           CompanyCodeRgn, CompanyCodeValue, ErrMsg))
            IsCompanyCode = Not AbortFunc

            If AbortQuery = True Then
                log_debug("FieldConstrain_CheckVatNr", "Aborting function: " & ErrMsg)

                ' Neither tax region exists, so the configuration decides between throwing and
                ' silently passing.
                If Me.RaiseErrorOnMissingRegionInFieldConstrain Then
                    Throw New ApplicationException("Aborting function FieldConstrain_CheckVatNr because " & ErrMsg)
                Else
                    Return CheckResult.Pass
                End If
            End If

            If Not IsCompanyCode Then
                LogMessage("FieldConstrain_CheckVatNr", "Field CompanyCode not available in field constraint! All checks are done without regard to the CompanyCode.", True, ELogMsgCategory.CoreConfiguration)
            End If

            ' if checking rules is disabled, than we don't have to check here anything
            ' just reset the region states
            If Globals.SPAP.Config.gl_TaxRules = False Then
                ' Set the State of Region back to Successful
                gRegionMessages.Region_State_Set(TaxIdRgn, EState.OK, EError.None, Nothing)
                gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.OK, EError.None, Nothing)
                Return CheckResult.Pass
            End If


            ' VatIdOk holds the format verdict for the entered VAT id. It starts true so that a
            ' skipped format check counts as valid.
            VatIdOk = True

            ' And binds tighter than Or, so the guard skips the format check only when the entered
            ' VAT id has at most one character and either weak rules or AllowAnyUstId is on.
            ' Example: "" under weak rules is not checked, while "D" under strict rules with
            ' AllowAnyUstId off is checked.
            If Globals.SPAP.Config.gl_VatId_CheckIDFormat AndAlso
               Not (Len(SalesTaxIdValue) <= 1 And Globals.SPAP.Config.gl_WeakTaxRules _
                    Or Len(SalesTaxIdValue) <= 1 And Not Globals.SPAP.Config.gl_WeakTaxRules _
                    And Globals.SPAP.Config.gl_AllowAnyUstId) Then

                ' Check if an australian ABN is entered
                If Globals.SPAP.Config.gl_Default_Country.ToUpper = "AU" OrElse _
                   Globals.SPAP.Config.gl_Default_Country.ToUpper = "NZ" Then
                    ' language of check functions is english by default
                    If Not CCheckCodes.CheckABNFormat(SalesTaxIdValue) Then
                        ' For an AU or NZ default country the id passes if it fits either the ABN
                        ' format or the NZ GST format. Only failing both clears VatIdOk.
                        If Not CCheckCodes.CheckNZGSTNumberFormat(SalesTaxIdValue) Then
                            VatIdOk = False
                        End If
                    End If
                Else
                    ' language of check functions is english by default
                    Dim IdFinder As VATIdFinder = DXBooster.ObjectFactory.CreateVATIdFinder

                    ' Comparison binds tighter than Not, so this reads Not (Check(...) = True);
                    ' any failed check clears VatIdOk.
                    If Not IdFinder.Check(SalesTaxIdValue) = True Then
                        VatIdOk = False
                    End If
                End If


            End If

            ' The master-data branch runs only when a database is configured, the creditor field
            ' is enabled and the creditor region has reached at least EState.Check. Otherwise the
            ' ElseIf branches at the bottom apply.
            If Not Globals.SPAP.Config.gl_Databaseless AndAlso _
               Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled AndAlso _
               CreditorIdRgn.State >= EState.Check Then
                ' The trimmed text of the creditor region replaces whatever value the earlier
                ' lookup returned.
                CreditorIdValue = Trim(CreditorIdRgn.Value.Text)

                Dim indexes() As Integer
                If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                    ' The leading-zero setting selects the matching function used to find the
                    ' creditor rows.
                    indexes = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorIdValue)
                Else
                    indexes = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorIdValue)
                End If

                ' UBound of an empty index array is -1, so >= 0 means at least one row matched.
                ' The stored id from the first row replaces the entered one, so the later
                ' combination matches use the master-data form.
                If UBound(indexes) >= 0 Then
                    CreditorIdValue = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, indexes(0))
                Else
                    ' For an unknown creditor, both tax regions are marked Failed with the
                    ' creditor message, and the method returns before any further check.
                    UpdLang = gBooster.GetErrorPattern(12, "Unbekannte |1~R|!", _
                                 gBooster.RegionNames(gFieldMapping.CreditorId, gFieldMapping.CreditorId))
                    ' 02.05.2006 AW: also mark the SalesTaxId bad, because the CreditorId is bad.
                    gRegionMessages.Region_State_Set(TaxIdRgn, EState.Failed, EError.WrongValue, UpdLang)
                    gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.Failed, EError.WrongValue, UpdLang)
                    Return CheckResult.Pass
                End If

                ' First shortcut: an entered VAT id that matches exactly one master row together
                ' with the creditor (and with the company code, when filtering applies) accepts
                ' the combination.
                If SalesTaxIdValue <> "" Then
                    If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso IsCompanyCode AndAlso CompanyCodeValue.Length > 0 Then
                        indexes = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode, gDatabaseMapping.CreditorData.ColumnSalesTaxId, CreditorIdValue, CompanyCodeValue, SalesTaxIdValue, 1, 1, 3, LZ)
                    Else
                        indexes = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnSalesTaxId, CreditorIdValue, SalesTaxIdValue, 1, 3, LZ)

                    End If

                    ' UBound = 0 means exactly one row matched; zero or several rows fall through
                    ' to the detailed checks. Even with a unique match, a failed format check
                    ' still marks SalesTaxId Failed.
                    If UBound(indexes) = 0 Then
                        ' correct entered combination
                        ' reset the region
                        If Not VatIdOk Then
                            UpdLang = gBooster.GetErrorPattern(213, "Die eingegebene und die im Stamm enthaltene |1~R| sind nicht korrekt", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId))
                            gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.Failed, EError.WrongValue, UpdLang)
                        End If
                        Return CheckResult.Pass
                    End If

                End If

                ' The same shortcut is tried for the tax id, and skipped under gl_OnlyVatIdCheck.
                ' A unique match returns without changing any region state.
                If TaxIdValue <> "" And Not Globals.SPAP.Config.gl_OnlyVatIdCheck Then
                    If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso IsCompanyCode AndAlso CompanyCodeValue.Length > 0 Then
                        indexes = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode, gDatabaseMapping.CreditorData.ColumnTaxId, CreditorIdValue, CompanyCodeValue, TaxIdValue, 1, 1, 3, LZ)
                    Else
                        indexes = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnTaxId, CreditorIdValue, TaxIdValue, 1, 3, LZ)
                    End If

                    If UBound(indexes) = 0 Then
                        'also correct entered combination
                        Return CheckResult.Pass
                    End If

                End If

                ' When neither shortcut matched, the creditor is looked up alone, so its stored
                ' country code, VAT id and tax id can be read from the first matching row.
                If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso IsCompanyCode AndAlso CompanyCodeValue.Length > 0 Then
                    indexes = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode, CreditorIdValue, CompanyCodeValue, 1, 1, LZ)
                Else
                    indexes = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorIdValue, 1, LZ)
                End If

                If UBound(indexes) >= 0 Then
                    'search for the same LZ
                    Dim EuCountryCode = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, indexes(0))
                    Dim VatIdValueDb = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnSalesTaxId, indexes(0))
                    Dim TaxIdValueDb = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnTaxId, indexes(0))


                    ' An empty stored country code leads to pattern 22. A non-empty code counts as
                    ' EU only when it matches exactly one TaxEUData row; any other count leaves
                    ' VatNrOk true and changes nothing.
                    If Len(EuCountryCode) > 0 Then
                        indexes = gBooster.FullMatch(gDatabaseMapping.TaxEUData.Name, gDatabaseMapping.TaxEUData.ColumnCountryCode, EuCountryCode, 1, LZ)

                        If UBound(indexes) = 0 Then   'we have an EU land
                            ' Germany is detected by comparing the upper-cased stored code with
                            ' gl_LFA1_Germany. Under gl_OnlyVatIdCheck, German creditors take the
                            ' non-German branch instead.
                            If UCase(EuCountryCode) = Globals.SPAP.Config.gl_LFA1_Germany And _
                               Not Globals.SPAP.Config.gl_OnlyVatIdCheck Then 'its Germany

                                ' Under weak rules, an entry is demanded only when both entered
                                ' ids are empty: pattern 14 if master data has neither id, or
                                ' pattern 13 showing the stored ids. Entered data is only
                                ' format-checked.
                                If Globals.SPAP.Config.gl_WeakTaxRules Then
                                    If Len(TaxIdValue) = 0 And Len(SalesTaxIdValue) = 0 Then
                                        If Len(VatIdValueDb) = 0 And Len(TaxIdValueDb) = 0 Then
                                            UpdLang = gBooster.GetErrorPattern(14, "Bitte |1~R| oder |2~R| eintragen. In den Stammdaten liegen keine vor!", gBooster.RegionNames(gFieldMapping.CreditorTaxId, gFieldMapping.CreditorTaxId) & "|" & gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId))
                                            VatNrOk = False

                                        Else
                                            UpdLang = gBooster.GetErrorPattern(13, "Ist |1~R| (|2~S|) oder |3~R| (|4~S|) vorhanden?", gBooster.RegionNames(gFieldMapping.CreditorTaxId, gFieldMapping.CreditorTaxId) & "|" & TaxIdValueDb & "|" & gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)

                                            VatNrOk = False
                                        End If
                                    Else 'daten eingegeben

                                        If Not VatIdOk Then
                                            ' A format failure marks only SalesTaxId as Failed,
                                            ' directly and not through VatNrOk, so the tax id
                                            ' region stays as it was.
                                            UpdLang = gBooster.GetErrorPattern(211, "UStID |1~S| ist ungültig", SalesTaxIdValue)
                                            gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.Failed, EError.WrongValue, UpdLang)
                                        End If
                                    End If
                                Else 'not WeakTaxRules
                                    If Len(TaxIdValue) = 0 And Len(SalesTaxIdValue) = 0 Then
                                        If Len(VatIdValueDb) = 0 And Len(TaxIdValueDb) = 0 Then
                                            UpdLang = gBooster.GetErrorPattern(14, "Bitte |1~R| oder |2~R| eintragen. In den Stammdaten liegen keine vor!", gBooster.RegionNames(gFieldMapping.CreditorTaxId, gFieldMapping.CreditorTaxId) & "|" & gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId))
                                            VatNrOk = False
                                        Else
                                            ' VatIdOk and AbortFunc are reused here as flags,
                                            ' where AbortFunc means the master data has a tax id
                                            ' and VatIdOk means it has a VAT id. Example: a stored
                                            ' tax id with no stored VAT id gives pattern 15 naming
                                            ' the tax id, and both stored give pattern 13. At
                                            ' least one is non-empty here, because the enclosing
                                            ' If excluded both being empty.
                                            VatIdOk = False
                                            AbortFunc = False
                                            If Len(TaxIdValueDb) > 0 Then
                                                AbortFunc = True
                                            End If
                                            If Len(VatIdValueDb) > 0 Then
                                                VatIdOk = True
                                            End If
                                            If AbortFunc And Not VatIdOk Then
                                                UpdLang = gBooster.GetErrorPattern(15, "Ist |1~R| (|2~S|) vorhanden?", gBooster.RegionNames(gFieldMapping.CreditorTaxId, gFieldMapping.CreditorTaxId) & "|" & TaxIdValueDb)
                                            End If
                                            If Not AbortFunc And VatIdOk Then
                                                UpdLang = gBooster.GetErrorPattern(15, "Ist |1~R| (|2~S|) vorhanden?", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)
                                            End If

                                            If AbortFunc And VatIdOk Then
                                                UpdLang = gBooster.GetErrorPattern(13, "Ist |1~R| (|2~S|) oder |3~R| (|4~S|) vorhanden?", gBooster.RegionNames(gFieldMapping.CreditorTaxId, gFieldMapping.CreditorTaxId) & "|" & TaxIdValueDb & "|" & gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)
                                            End If
                                            VatNrOk = False
                                        End If
                                    Else 'daten eingegeben

                                        ' Without AllowAnyUstId, entered ids are compared
                                        ' case-insensitively with master data. AbortFunc becomes
                                        ' "VAT id agrees" and VatIdOk becomes "tax id agrees". A
                                        ' pair only disagrees when both sides are non-empty:
                                        ' entered "de1" against stored "DE1" agrees, and an
                                        ' entered tax id with no stored tax id also agrees. The
                                        ' earlier format verdict is overwritten and plays no role
                                        ' on this path.
                                        If Not Globals.SPAP.Config.gl_AllowAnyUstId Then 'vergleich mit db
                                            AbortFunc = True
                                            VatIdOk = True
                                            If Len(VatIdValueDb) > 0 And Len(SalesTaxIdValue) > 0 Then
                                                If UCase(VatIdValueDb) <> UCase(SalesTaxIdValue) Then
                                                    AbortFunc = False
                                                End If
                                            End If
                                            If Len(TaxIdValueDb) > 0 And Len(TaxIdValue) > 0 Then
                                                If UCase(TaxIdValue) <> UCase(TaxIdValueDb) Then
                                                    VatIdOk = False
                                                End If
                                            End If
                                            ' A disagreement on either id builds pattern 17 with
                                            ' the stored values and flags both regions at the end.
                                            If Not VatIdOk Or Not AbortFunc Then
                                                UpdLang = gBooster.GetErrorPattern(17, "1~R| (|2~S|) oder |3~R| (|4~S|) stimmen mit Stammdaten nicht überein", gBooster.RegionNames(gFieldMapping.CreditorTaxId, gFieldMapping.CreditorTaxId) & "|" & TaxIdValueDb & "|" & gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)
                                                VatNrOk = False
                                            End If
                                        Else
                                            ' With AllowAnyUstId only the format counts. A failure
                                            ' marks SalesTaxId Failed and returns at once, so the
                                            ' final SuspiciousCheck block is not reached.
                                            If Not VatIdOk Then
                                                UpdLang = gBooster.GetErrorPattern(16, "1~R| |1~S| ist ungültig", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & SalesTaxIdValue)
                                                gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.Failed, EError.WrongValue, UpdLang)
                                                Return CheckResult.Pass
                                            End If
                                        End If
                                    End If
                                End If
                            Else 'not germany

                                ' Non-German creditors under weak rules need at least one entered
                                ' id. Pattern 15 shows the stored VAT id if there is one;
                                ' otherwise pattern 18 is used.
                                If Globals.SPAP.Config.gl_WeakTaxRules Then
                                    If Len(SalesTaxIdValue) = 0 And Len(TaxIdValue) = 0 Then
                                        If Len(VatIdValueDb) > 0 Then
                                            UpdLang = gBooster.GetErrorPattern(15, "Ist |1~R| (|2~S|) vorhanden?", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)
                                        Else
                                            UpdLang = gBooster.GetErrorPattern(18, "Bitte etwas eintragen. In den Stammdaten ist nichts vorhanden!", "")
                                        End If
                                        VatNrOk = False
                                    Else
                                        ' As in the German weak-rules case, a bad format marks
                                        ' only SalesTaxId Failed and leaves VatNrOk untouched.
                                        If Not VatIdOk Then
                                            UpdLang = gBooster.GetErrorPattern(211, "UStID |1~S| ist ungültig", SalesTaxIdValue)
                                            gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.Failed, EError.WrongValue, UpdLang)

                                        End If
                                    End If
                                Else 'not WeakTaxRules

                                    ' Under strict rules for non-German creditors only the VAT id
                                    ' is examined; the entered tax id is not considered.
                                    If Len(SalesTaxIdValue) = 0 Then
                                        If Len(VatIdValueDb) <> 0 Then 'db is present
                                            UpdLang = gBooster.GetErrorPattern(19, "Bitte |1~R| eintragen. Stammdaten: |2~S|", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)
                                        Else
                                            UpdLang = gBooster.GetErrorPattern(20, "Bitte |1~R| eintragen. Keine vorhanden in den Stammdaten", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId))
                                        End If
                                        VatNrOk = False
                                    Else 'data entered
                                        ' A case-insensitive mismatch with the stored VAT id
                                        ' builds pattern 21. Under AllowAnyUstId the mismatch
                                        ' alone leaves VatNrOk true, so that message is built but
                                        ' not applied. A failed format check replaces it with
                                        ' pattern 16 and flags the regions.
                                        If UCase(VatIdValueDb) <> UCase(SalesTaxIdValue) Then
                                            UpdLang = gBooster.GetErrorPattern(21, "1~R| weicht ab von |2~S", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & VatIdValueDb)
                                            If Not Globals.SPAP.Config.gl_AllowAnyUstId Then
                                                VatNrOk = False
                                            Else
                                                If Not VatIdOk Then
                                                    UpdLang = gBooster.GetErrorPattern(16, "1~R| |1~S| ist ungültig", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & SalesTaxIdValue)
                                                    VatNrOk = False
                                                End If
                                            End If
                                        Else
                                            ' The entered VAT id equals the stored one but fails
                                            ' the format check, so both are reported as incorrect
                                            ' through pattern 213.
                                            If Not VatIdOk Then
                                                UpdLang = gBooster.GetErrorPattern(213, "Die eingegebene und die im Stamm enthaltene |1~R| sind nicht korrekt", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId))
                                                VatNrOk = False
                                            End If
                                        End If
                                    End If

                                End If

                            End If
                        End If
                    Else
                        ' The stored creditor row has no country code, so the EU and Germany rules
                        ' cannot be chosen.
                        UpdLang = gBooster.GetErrorPattern(22, "Landeskennung des Lieferanten ist nicht in den Stammdaten enthalten!", "")
                        VatNrOk = False
                    End If

                Else
                    ' The creditor lookup returned no row. Example: the creditor was found without
                    ' a company-code filter, but with filtering active it has no row for the read
                    ' company code.
                    UpdLang = gBooster.GetErrorPattern(23, "1~R| ist nicht eindeutig!", gBooster.RegionNames(gFieldMapping.CreditorId, gFieldMapping.CreditorId))
                    VatNrOk = False
                End If

            ElseIf Not Globals.SPAP.Config.gl_Databaseless AndAlso _
                   Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then
                ' A database is configured and the creditor field is enabled, but the creditor
                ' region is below EState.Check. The user is asked to determine the supplier first,
                ' and both regions are flagged at the end.
                UpdLang = gBooster.GetErrorPattern(24, "Bitte zuerst Lieferant bestimmen!", "")

                VatNrOk = False
            ElseIf Not VatIdOk Then
                ' db less -> only check Verify. if there is no creditorID at all!
                ' 22.05.2007: Try to to (force) the check. The CreditorID is maybe filled later.
                UpdLang = gBooster.GetErrorPattern(16, "1~R| |1~S| ist ungültig", gBooster.RegionNames(gFieldMapping.CreditorSalesTaxId, gFieldMapping.CreditorSalesTaxId) & "|" & SalesTaxIdValue)
                ' Without master data, or with the creditor field disabled, only the format
                ' verdict is available. It is reported as SuspiciousCheck rather than Failed.
                gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.SuspiciousCheck, EError.WrongValue, UpdLang)
            End If


            ' The collected verdict is applied to both tax regions with the last built message.
            ' The tax id region is left alone under gl_OnlyVatIdCheck.
            If Not VatNrOk Then
                If Not Globals.SPAP.Config.gl_OnlyVatIdCheck Then
                    gRegionMessages.Region_State_Set(TaxIdRgn, EState.SuspiciousCheck, EError.WrongValue, UpdLang)
                End If
                gRegionMessages.Region_State_Set(SalesTaxIdRgn, EState.SuspiciousCheck, EError.WrongValue, UpdLang)
            End If

            ' The outcome is carried only by the region states set above, never by the return
            ' value.
            Return CheckResult.Pass
        End If


    End Function

    ''' <summary>
    ''' Numbers every position-number cell of the table from its row index and aligns its sheet
    ''' placement with its row.
    ''' </summary>
    Friend Function FieldConstrain_SetPosNumber(ByVal Result As Zendelor.AddIn.DRID.RID, _
                                  ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue

        If Not Globals.SPAP.Config.EnabledFields.PosNumber.isEnabled Then
            Return CheckResult.Pass
        End If

        ' Runs only when the PosNumber field is enabled.
        log2Log("FieldConstrain_SetPosNumber", "Start", SupportLogEventType.NoiseEvent)

        Dim TablesDoLockRgn As Field = Nothing
        Dim TablesDoLockValue As String = ""
        Dim TablesDoLockErrMsg As String = ""
        Region_GetRegionAndValue("FieldConstrain_SetPosNumber", Regions, gFieldMapping.LockIndicator, _
                                 TablesDoLockRgn, TablesDoLockValue, TablesDoLockErrMsg)

        ' get all posnr
        Dim PosNumberRgn() As Field = Nothing
        ' All PosNumber regions are fetched as an array. Nothing means the column is absent, and
        ' the method passes.
        PosNumberRgn = Regions_GetArrayRegion(Regions, gFieldMapping.PosNumber)

        If IsNothing(PosNumberRgn) Then
            Return CheckResult.Pass
        End If


        ' for all found POSNR
        For i As Integer = 0 To UBound(PosNumberRgn)
            ' Set the default value
            gRegionMessages.Region_Set_Always(PosNumberRgn(i), PosNumberRgn(i).RowIndex + 1, EState.Check, EError.None, Nothing)

            ' Set also the Coordinates
            Dim rowIndex As Integer = PosNumberRgn(i).RowIndex
            ' The row is looked up in the parent table by the region's RowIndex. The value set
            ' just above is RowIndex + 1, so row index 0 gets position 1 and row index 4 gets
            ' position 5, each with state EState.Check.
            Dim Row As Row = PosNumberRgn(i).Parent.ToTable.Rows(rowIndex)

            If Not Row.BoundingBox.IsEmpty Then
                ' The bounding box is zeroed in both branches; only the sheet index and sheet side
                ' are taken from the row.
                PosNumberRgn(i).BoundingBox.SetCoordinates(0, 0, 0, 0)
                PosNumberRgn(i).SheetIndex = Row.SheetIndex
                PosNumberRgn(i).SheetSide = Row.SheetSide
            Else
                PosNumberRgn(i).BoundingBox.SetCoordinates(0, 0, 0, 0)
                ' Suche die erste Zeile, die ihre BoundingBox nicht leer hat
                Dim rowSheetIndex As Integer = -1
                ' BB leer? --> nimm die von einem gueltigen Feld der gleichen Zeile
                Dim rowSheetSide As Integer = -1

                ' When the row has no box, the first field in the row with a non-empty box
                ' supplies the sheet index and side. The -1 sentinel means none was found, which
                ' leaves the region's sheet values unchanged.
                For Each Fields As Region In Row.Regions
                    Dim FieldRgn As Field = Fields.ToField
                    If Not FieldRgn.BoundingBox.IsEmpty Then
                        rowSheetIndex = FieldRgn.SheetIndex
                        rowSheetSide = FieldRgn.SheetSide
                        Exit For
                    End If
                Next

                ' liegt eine sinnvolle BoundingBox in der aktuellen Zeile vor?
                If rowSheetIndex > -1 Then
                    PosNumberRgn(i).SheetIndex = rowSheetIndex
                    PosNumberRgn(i).SheetSide = rowSheetSide
                End If
            End If
        Next

        Return CheckResult.Pass

    End Function

    ''' <summary>
    ''' Fills empty position order-number cells with the header order number when table search mode
    ''' is TS_On.
    ''' </summary>
    Friend Function FieldConstrain_SetPosOrdernumber(ByVal Result As Zendelor.AddIn.DRID.RID, _
                                  ByVal Regions As RegionsDictionary) As EGeneratingConstraintReturnValue

        ' Both OrderNumber and PosOrderNumber must be enabled; either one disabled returns Pass.
        If Not Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled Or
           Not Globals.SPAP.Config.EnabledFields.PosOrderNumber.isEnabled Then
            Return CheckResult.Pass
        End If

        log2Log("FieldConstrain_SetPosOrdernumber", "Start", SupportLogEventType.NoiseEvent)
        '   try to find PosOrdernr if posNr is present

        Dim OrdNumberRgn As Field = Nothing
        Dim PosOrdNumberRgn As Field = Nothing
        Dim OrdNumberRgnValue As String = ""
        Dim ErrMsg As String = ""

        ' Work happens only in TS_On table search mode, and a databaseless configuration returns
        ' immediately.
        If Globals.SPAP.Config.TableSearchMode.GetMode = SPAPTableSarchMode.Mode.TS_On Then
            If Globals.SPAP.Config.gl_Databaseless Then
                Return CheckResult.Pass
            End If

            Dim AbortFunc As Boolean = False

            ' The header order number region is required. If it is missing,
            ' RaiseErrorOnMissingRegionInFieldConstrain decides between throwing and passing.
            If Not _
                Region_GetRegionAndValue("FieldConstrain_SetPosOrdernumber", Regions, gFieldMapping.OrderNumber, _
                                         OrdNumberRgn, OrdNumberRgnValue, ErrMsg) Then
                AbortFunc = True
            End If

            ' if OrdNumberRgnValue is nothing or empty OrdNumberRgn has to be filled before.


            If AbortFunc = True Then
                log_debug("FieldConstrain_SetPosOrdernumber", "Aborting function: " & ErrMsg)

                If Me.RaiseErrorOnMissingRegionInFieldConstrain Then
                    Throw New ApplicationException("Aborting function FieldConstrain_SetPosOrdernumber because " & ErrMsg)
                Else
                    Return CheckResult.Pass
                End If
            End If

            Dim PosOrdNumberRgns() As Field = Nothing
            ' Without a PosOrderNumber column there is nothing to fill.
            PosOrdNumberRgns = Regions_GetArrayRegion(Regions, gFieldMapping.PosOrderNumber)

            If IsNothing(PosOrdNumberRgns) Then
                Return CheckResult.Pass
            End If

            With Globals.SPAP.Config
                ' Copying proceeds only when gl_OrderNumberSearchMode is non-zero, the order
                ' number is non-empty (VB treats "" as equal to vbNullString), its region state is
                ' at least EState.SuspiciousCheck, and its length is not 1. Example: "7" returns
                ' here, while "4500" in a qualifying state goes on.
                If (.gl_OrderNumberSearchMode = 0) OrElse
                   (OrdNumberRgnValue = vbNullString) OrElse
                   Not (OrdNumberRgn.State >= EState.SuspiciousCheck AndAlso OrdNumberRgnValue.Length <> 1) Then
                    Return CheckResult.Pass
                End If
            End With

            '' check for the shape of the Region 
            If Not Utils.Verify.GetCurrentRegionName(False) = gFieldMapping.PosOrderNumber Then
                ' Setting coordinates of the PosOrderNumber to the coordinates of the OrderNumber (ggf. noch das sheet spiegeln).
                For i As Integer = LBound(PosOrdNumberRgns) To UBound(PosOrdNumberRgns)
                    PosOrdNumberRgn = PosOrdNumberRgns(i)
                    ' only transfer the ordernumber to the PosOrdNumber, if is empty.
                    If Len(PosOrdNumberRgn.Value.Text) = 0 Then
                        ' Only empty cells receive the header value, so position numbers that were
                        ' already read are kept. Region_State_Transfer is then applied from the
                        ' order number region to the filled position region.
                        PosOrdNumberRgn.Value.AssignEx(OrdNumberRgn.Value)
                        ' and copy the Coordinates from the Ranking Field.
                        gRegionMessages.Region_State_Transfer(OrdNumberRgn, PosOrdNumberRgn)
                    End If
                Next

            End If
            ' Pass is returned whether or not any cell was filled.
            Return CheckResult.Pass

        End If
    End Function



#End Region

End Class

End Namespace
