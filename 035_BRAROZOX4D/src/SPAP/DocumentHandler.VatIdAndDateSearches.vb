' Fills the VAT-related, scan-date and document-date fields of a recognition result, and adds
' creditor candidates found through VAT numbers. VAT numbers found on the document are checked
' against the own-company sales tax table. Matches become alternatives of the own VAT field and
' are removed from the shared list. What remains feeds the creditor VAT field, which gets a value
' only when the creditor ID already chosen confirms it in creditor master data. When the regex
' search is off, and always for the creditor tax number, values come from master-data searches
' through the "SPAPintSPAP" region template and ApplyBestResultToField.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DContext
Imports RID_Result = Zendelor.AddIn.DRID.RID
Imports RID_Field = Zendelor.AddIn.DRID.Field
Imports RID_Value = Zendelor.AddIn.DRID.Value
Imports BRAROZO.X4D.SPAP.Configuration

Namespace SPAP
Partial Friend Class DocumentHandler

#Region "Other Functions"

#Region "Functions"
    ''' <summary>
    ''' For each VAT match, first checks the own sales tax table, filtered by company code when
    ''' CompanyCodeFilterValue is given; only VAT IDs with no own match are looked up in the
    ''' creditor table by sales tax ID. Each creditor row found adds one alternative to the
    ''' CreditorId region, whose text is that row's creditor ID and whose position is that of the
    ''' VAT match, so a VAT ID shared by two creditor rows yields two alternatives.
    ''' </summary>
    Private Sub CreditorSearchByVatId(Result As RID_Result,
                                      ByVal VatIdList As List(Of SimpleMatch), Optional ByVal CompanyCodeFilterValue As String = "")


        '##MODELID 505150 
        For Each oMatch As SimpleMatch In VatIdList

            '## MODELID 505156
            Dim matchTaxId() As Integer
            ' find the company if from the OwnSalesTaxIdData

            If CompanyCodeFilterValue <> "" Then
                matchTaxId = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode, oMatch.Value, CompanyCodeFilterValue, 3, 3, 1)
            Else
                matchTaxId = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, oMatch.Value, 3, 1)
            End If
            ' Any hit in the own table skips the creditor lookup for this match entirely, so an
            ' own-company VAT ID never produces a creditor candidate.
            If matchTaxId.Length = 0 Then
                '## MODELID 505160
                Dim matchCreditorId() As Integer = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnSalesTaxId, oMatch.Value, 3, 0)
                If matchCreditorId.Length > 0 Then
                    '## MODELID 505162
                    For Each creditorIndex As Integer In matchCreditorId
                        Dim tmpCorrect As Boolean = True
                        '## MODELID 505164
                        ' filter on the company code, if enabled
                        If CompanyCodeFilterValue <> "" Then
                            Dim tmpCompanyCode As String

                            ' FullMatch returns row indexes, which address the creditor table
                            ' directly when reading that row's company code.
                            tmpCompanyCode = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, creditorIndex)
                            ' A row is rejected only when both codes are non-empty and differ; for
                            ' example, filter "1000" keeps rows with "1000" or an empty code and
                            ' drops "2000".
                            If CompanyCodeFilterValue <> tmpCompanyCode And CompanyCodeFilterValue <> "" And tmpCompanyCode <> "" Then
                                tmpCorrect = False
                            End If
                        End If
                        If tmpCorrect Then

                            ' Empty VAT text adds nothing, even when a creditor row matched.
                            If oMatch.Value <> "" Then
                                modDebug.log_debug("CreditorSearchByVatId", "found CreditorId " & oMatch.Value)
                                With Result.Regions(gFieldMapping.CreditorId).ToField.Alternatives.Create()

                                    ' The alternative is anchored at the VAT number's location on
                                    ' the page, because its text comes from master data rather
                                    ' than from the page.
                                    .BoundingBox.SetCoordinates(oMatch.BoundingBox.Left, oMatch.BoundingBox.Top, oMatch.BoundingBox.Right, oMatch.BoundingBox.Bottom)
                                    .SetSheetRef(oMatch.SheetIndex, Zendelor.AddIn.DRID.ESheetSide.eSheetSideFront)
                                    .Text = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, creditorIndex)
                                End With

                            End If
                        End If

                    Next
                End If
            End If

        Next





    End Sub

    ''' <summary>
    ''' Fills the own VAT ID, creditor VAT ID and creditor tax number fields. Each is touched only
    ''' when its region exists, its search flag is on, IsRegionDesigned returns False for it and it
    ''' has neither a value nor alternatives. With gl_VatID_RE_Search on, VAT IDs come from
    ''' VatIdList or GetVatIdListBasedOnDefaultCountry; with it off, the VAT fields are looked up in
    ''' master data instead.
    ''' </summary>
    Friend Sub Search4VatTaxTaxIdAndOwnTaxId(SuperDoc As SuperDoc, Result As RID_Result, VatIdList As List(Of SimpleMatch))
        ' The text-enhance mode is saved here and put back in the Finally block, because the regex
        ' VAT search switches it off.
        Dim oldMode As Zendelor.AddIn.DContext.Context.ETextEnhanceMode = gContextEngine.TextEnhanceMode
        Dim owntaxreg As Boolean
        Dim taxreg As Boolean
        Dim rid_Field_Object As RID_Field

        '## MODELID 502088
        '## MODELID 502098

        If Globals.SPAP.Config.gl_VatID_RE_Search Then
            owntaxreg = Result.Regions.ItemExists(gFieldMapping.OwnSalesTaxId)
            taxreg = Result.Regions.ItemExists(gFieldMapping.CreditorSalesTaxId)
            ' Leaving here happens before the Try, so the engine mode is never changed; the
            ' creditor tax number search at the end is skipped as well.
            If Not owntaxreg And Not taxreg Then
                Exit Sub
            End If
            Try
                ' Switched off inside the Try so that the Finally restores it on every exit path,
                ' including exceptions.
                gContextEngine.TextEnhanceMode = Zendelor.AddIn.DContext.Context.ETextEnhanceMode.eTextEnhanceModeOff
                ' --------------------------------------------------------------
                ' There might be a VatList already caluclated thru the additional
                ' search for IBAN anmd BIC
                ' --------------------------------------------------------------
                If VatIdList Is Nothing Then
                    modDebug.log_debug("Search4VatTaxTaxIdAndOwnTaxId", "Try to find any VAT numbers ")
                    ' A list passed in by the caller is used as is and may be shortened below,
                    ' because matched own VAT IDs are removed from that same list object.
                    VatIdList = GetVatIdListBasedOnDefaultCountry(SuperDoc)
                End If
                If Not VatIdList Is Nothing AndAlso VatIdList.Count > 0 Then
                    'Set Value to Region "Own Tax Id"
                    If owntaxreg Then


                        If Globals.SPAP.Config.gl_Tax_OwnVatRegNo_Search AndAlso Not gSPCore.IsRegionDesigned(gFieldMapping.OwnSalesTaxId, Result) Then
                            rid_Field_Object = Result.Regions(gFieldMapping.OwnSalesTaxId).ToField

                            If rid_Field_Object.Value.Text = "" And rid_Field_Object.Alternatives.Count = 0 Then

                                '## MODELID 502100 
                                '## MODELID 502106
                                Dim matchTaxId() As Integer
                                ' remove invalid vats
                                For vatIdIndex As Int32 = VatIdList.Count - 1 To 0 Step -1
                                    ' Walking from the end lets RemoveAt drop the current item
                                    ' without shifting indexes still to be visited; for example,
                                    ' with three items, removing index 2 leaves indexes 1 and 0 in
                                    ' place.
                                    Dim vatId As SimpleMatch = VatIdList.Item(vatIdIndex)
                                    '## MODELID 502108
                                    If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled _
                                       AndAlso Globals.SPAP.Config.gl_FilterOnCompanyCode _
                                       AndAlso Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                                        ' When company codes are found via the receiver, the
                                        ' own-table row must also carry the company code already
                                        ' extracted, so an own VAT ID of a different company code
                                        ' does not count as own.
                                        Dim tmpCompanyCode As String = Result.Regions(gFieldMapping.CompanyCode).ToField.Value.Text
                                        matchTaxId = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode, vatId.Value, tmpCompanyCode, 3, 3, 1)
                                    Else
                                        matchTaxId = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, vatId.Value, 3, 1)
                                    End If
                                    If matchTaxId.Length > 0 Then
                                        Dim vatAlternative As RID_Value = rid_Field_Object.Alternatives.Create()
                                        vatAlternative.Text = vatId.Value
                                        vatAlternative.SetSheetRef(vatId.SheetIndex, Zendelor.AddIn.DRID.ESheetSide.eSheetSideFront)
                                        vatAlternative.BoundingBox.SetCoordinates(vatId.BoundingBox.Left, vatId.BoundingBox.Top, vatId.BoundingBox.Right, vatId.BoundingBox.Bottom)
                                        ' Removed own VAT IDs no longer reach the creditor VAT
                                        ' pass below, which reads the same list.
                                        VatIdList.RemoveAt(vatIdIndex)
                                    End If

                                Next

                                ' Make Alternatives Unqiue
                                Dim CRegAlts As New CRegionAlternatives
                                CRegAlts.SetResult(Result, SuperDoc)
                                CRegAlts.MakeAlternativesUnique(gFieldMapping.OwnSalesTaxId, True, False)
                                CRegAlts.FreeResult()
                                If rid_Field_Object.Value.Text = "" _
                                    AndAlso rid_Field_Object.Alternatives.Count > 0 Then
                                    ' The first alternative remaining after the
                                    ' CRegionAlternatives pass becomes the value, unless a value
                                    ' is already set.
                                    rid_Field_Object.Value.AssignEx(rid_Field_Object.Alternatives(0))
                                End If
                            End If
                        End If
                    End If
                    'Set Value to Region "Creditor Tax Id"
                    If taxreg And Globals.SPAP.Config.gl_Tax_VatRegNo_Search AndAlso Not gSPCore.IsRegionDesigned(gFieldMapping.CreditorSalesTaxId, Result) Then

                        rid_Field_Object = Result.Regions(gFieldMapping.CreditorSalesTaxId).ToField
                        If rid_Field_Object.Value.Text = "" And rid_Field_Object.Alternatives.Count = 0 Then
                            ' workaround remove Vat ID belonging to our own company

                            '## MODELID 502120
                            Dim matchTaxId() As Integer

                            ' Here the test is inverted: a VAT ID with no own-table match becomes
                            ' a creditor candidate. The check is repeated so that candidates are
                            ' also screened when the own pass above did not run.
                            For vatIdIndex As Int32 = VatIdList.Count - 1 To 0 Step -1
                                Dim vatId As SimpleMatch = VatIdList.Item(vatIdIndex)

                                '## MODELID 502128
                                If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled _
                                 AndAlso Globals.SPAP.Config.gl_FilterOnCompanyCode _
                                 AndAlso Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                                    Dim tmpCompanyCode As String = Result.Regions(gFieldMapping.CompanyCode).ToField.Value.Text
                                    matchTaxId = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode, vatId.Value, tmpCompanyCode, 3, 3, 1)
                                Else
                                    matchTaxId = gBooster.FullMatch(gDatabaseMapping.OwnSalesTaxIdData.Name, gDatabaseMapping.OwnSalesTaxIdData.ColumnSalesTaxId, vatId.Value, 3, 1)
                                End If
                                If matchTaxId.Length = 0 Then
                                    Dim vatAlternative As RID_Value = rid_Field_Object.Alternatives.Create()
                                    vatAlternative.Text = vatId.Value
                                    vatAlternative.SetSheetRef(vatId.SheetIndex, Zendelor.AddIn.DRID.ESheetSide.eSheetSideFront)
                                    vatAlternative.BoundingBox.SetCoordinates(vatId.BoundingBox.Left, vatId.BoundingBox.Top, vatId.BoundingBox.Right, vatId.BoundingBox.Bottom)
                                End If
                            Next

                            ' Make Alternatives Unqiue
                            Dim CRegAlts As New CRegionAlternatives
                            CRegAlts.SetResult(Result, SuperDoc)
                            CRegAlts.MakeAlternativesUnique(gFieldMapping.CreditorSalesTaxId, True, False)
                            CRegAlts.FreeResult()

                            ' A creditor VAT value is chosen only when a creditor ID is already
                            ' known; otherwise the field keeps just the candidates as
                            ' alternatives.
                            Dim ActValue As String = BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)

                            If ActValue <> "" _
                                AndAlso rid_Field_Object.Value.Text = "" _
                                AndAlso rid_Field_Object.Alternatives.Count > 0 Then
                                ' Takes the first alternative for which a creditor row carries
                                ' both the known creditor ID and this VAT ID (plus the extracted
                                ' company code when receiver filtering is on), copies its text,
                                ' box and sheet into the value, and stops.
                                For Each alt As RID_Value In rid_Field_Object.Alternatives
                                    '## MODELID 502936
                                    Dim matchCreditorId() As Integer
                                    If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled _
                                      AndAlso Globals.SPAP.Config.gl_FilterOnCompanyCode _
                                      AndAlso Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver Then
                                        Dim tmpCompanyCode As String = Result.Regions(gFieldMapping.CompanyCode).ToField.Value.Text
                                        matchCreditorId = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnSalesTaxId, gDatabaseMapping.CreditorData.ColumnCompanyCode, ActValue, alt.Text, tmpCompanyCode, 3, 3, 3, 1)
                                    Else
                                        matchCreditorId = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnSalesTaxId, ActValue, alt.Text, 3, 3, 1)
                                    End If
                                    If matchCreditorId.Length > 0 Then
                                        rid_Field_Object.Value.Text = alt.Text
                                        rid_Field_Object.BoundingBox.Assign(alt.BoundingBox)
                                        rid_Field_Object.SheetIndex = alt.SheetIndex
                                        Exit For
                                    End If
                                Next

                            End If


                        End If
                    End If
                End If
            Catch ex As Exception
                ' The exception propagates unchanged to the caller after the Finally has restored
                ' the mode.
                Throw
            Finally
                Try
                    ' A failure while restoring is swallowed, so it cannot replace an exception
                    ' that is already propagating.
                    gContextEngine.TextEnhanceMode = oldMode
                Catch ex As Exception

                End Try
            End Try
        Else

            'check if the taxIdRE of the creditor needs to filtered on the companyCode
            ' find the right own Vat regno if research is not enabled
            If Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled Then
                If Result.Regions.ItemExists(gFieldMapping.OwnSalesTaxId) Then
                    If Globals.SPAP.Config.gl_Tax_OwnVatRegNo_Search AndAlso Not gSPCore.IsRegionDesigned(gFieldMapping.OwnSalesTaxId, Result) Then
                        rid_Field_Object = Result.Regions(gFieldMapping.OwnSalesTaxId).ToField
                        If rid_Field_Object.Value.Text = "" And rid_Field_Object.Alternatives.Count = 0 Then
                            '## MODELID 502088
                            '## MODELID 502092
                            '## MODELID 502190
                            modDebug.log_debug("Search4VatTaxTaxIdAndOwnTaxId", "Try to find own Vat number by master data search ")
                            ' Master-data searches need the SPAPintSPAP region template; the
                            ' search name is the template, "@" and a resource name, and the
                            ' extracted company code is the input value.
                            If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                                Dim searchResult As Zendelor.AddIn.DCore.SearchResult = App.Utilities.ExecuteSearchWithInputValues(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintOwnVAT, gDatabaseMapping.OwnSalesTaxIdData.ColumnCompanyCode, Result.Regions(gFieldMapping.CompanyCode).ToField.Value.Text)
                                If searchResult IsNot Nothing AndAlso searchResult.IsEmpty = False Then
                                    ' Only a non-empty result is written, through
                                    ' ApplyBestResultToField; otherwise the field stays empty.
                                    ApplyBestResultToField(searchResult, Result, gFieldMapping.OwnSalesTaxId)
                                End If
                            Else
                                modDebug.log_error("Search4VatTaxTaxIdAndOwnTaxId", "Field SPAPintSPAP is missing! Search cannot be done.")
                            End If
                        End If
                    End If
                End If
            End If
            If Result.Regions.ItemExists(gFieldMapping.CreditorSalesTaxId) And Globals.SPAP.Config.gl_Tax_VatRegNo_Search AndAlso Not gSPCore.IsRegionDesigned(gFieldMapping.CreditorSalesTaxId, Result) Then
                rid_Field_Object = Result.Regions(gFieldMapping.CreditorSalesTaxId).ToField
                Dim CreditorID As String = BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)
                ' Without a creditor ID there is no key for the creditor master-data search, so
                ' the field is left as it is.
                If CreditorID <> "" Then
                    If rid_Field_Object.Value.Text = "" AndAlso rid_Field_Object.Alternatives.Count = 0 Then
                        modDebug.log_debug("Search4VatTaxTaxIdAndOwnTaxId", "Try to find creditor Vat number by master data search")
                        If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                            ' Searches by the creditor ID column, with the resource-named search
                            ' for the creditor's sales tax ID.
                            Dim searchResult As Zendelor.AddIn.DCore.SearchResult = App.Utilities.ExecuteSearchWithInputValues(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintSalesTaxId, gDatabaseMapping.CreditorData.ColumnId, CreditorID)
                            If searchResult IsNot Nothing AndAlso searchResult.IsEmpty = False Then
                                ApplyBestResultToField(searchResult, Result, gFieldMapping.CreditorSalesTaxId)
                            End If
                        Else
                            modDebug.log_error("Search4VatTaxTaxIdAndOwnTaxId", "Field SPAPintSPAP is missing! Search cannot be done.")
                        End If
                    End If
                End If
            End If
        End If
        ' find the creditor Tax id regno 
        If Result.Regions.ItemExists(gFieldMapping.CreditorTaxId) _
            And Globals.SPAP.Config.gl_Tax_TaxNumber_Search AndAlso Not gSPCore.IsRegionDesigned(gFieldMapping.CreditorTaxId, Result) Then
            ' The creditor tax number is always taken from master data by creditor ID, whichever
            ' VAT mode ran above, unless the method already returned early.
            rid_Field_Object = Result.Regions(gFieldMapping.CreditorTaxId).ToField
            Dim CreditorID As String = BRAROZO.X4D.SPAP.Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)
            If CreditorID <> "" Then
                If rid_Field_Object.Value.Text = "" AndAlso rid_Field_Object.Alternatives.Count = 0 Then
                    modDebug.log_debug("Search4VatTaxTaxIdAndOwnTaxId", "Try to find creditor tax number by master data search")
                    If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                        Dim searchResult As Zendelor.AddIn.DCore.SearchResult = App.Utilities.ExecuteSearchWithInputValues(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintTaxNumber, gDatabaseMapping.CreditorData.ColumnId, CreditorID)
                        If searchResult IsNot Nothing AndAlso searchResult.IsEmpty = False Then
                            ApplyBestResultToField(searchResult, Result, gFieldMapping.CreditorTaxId)
                        End If
                    Else
                        modDebug.log_error("Search4VatTaxTaxIdAndOwnTaxId", "Field SPAPintSPAP is missing! Search cannot be done.")
                    End If
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes a master-data search result into the named field. A result with no alternatives but a
    ''' non-empty bounding box is handed to gSPCore.ApplySearchResultToField with False. Otherwise
    ''' the alternative with the lowest Deviation supplies the field's box, sheet and value, and,
    ''' when copyAlts is True (the default), ApplySearchResultToField is then called with True.
    ''' </summary>
    Private Sub ApplyBestResultToField(searchResult As SearchResult, docResult As RID_Result, fieldName As String, Optional copyAlts As Boolean = True)
        If searchResult.Alternatives.Count = 0 And Not searchResult.BoundingBox.IsEmpty Then
            gSPCore.ApplySearchResultToField(searchResult, docResult, fieldName, False)

        Else
            'get alternative with smallest deviation
            Dim minDev As Double = Double.MaxValue
            Dim bestMatch As SimpleMatch = Nothing
            For Each simpleMatch As SimpleMatch In searchResult.Alternatives
                ' Strict less-than keeps the earliest of equal deviations; for example, deviations
                ' 0.4, 0.1, 0.1 select the second alternative.
                If simpleMatch.Deviation < minDev Then
                    minDev = simpleMatch.Deviation
                    bestMatch = simpleMatch
                End If
            Next
            ' With no alternatives and an empty bounding box nothing is selected here, yet the
            ' copyAlts call below still runs.
            If bestMatch IsNot Nothing Then
                Dim createdField As RID_Field = docResult.Regions(fieldName).ToField
                createdField.BoundingBox.SetCoordinates(bestMatch.BoundingBox.Left, bestMatch.BoundingBox.Top, bestMatch.BoundingBox.Right, bestMatch.BoundingBox.Bottom)
                createdField.SetSheetRef(bestMatch.SheetIndex, Zendelor.AddIn.DRID.ESheetSide.eSheetSideFront)
                createdField.Value.Text = bestMatch.Value

            End If
            If copyAlts Then
                gSPCore.ApplySearchResultToField(searchResult, docResult, fieldName, True)
            End If


        End If

    End Sub
    ''' <summary>
    ''' Runs gSPCore.MatchDactylogram for the Dactylogram and DactylogramSafeguard fields. After
    ''' that match step, it calls gBooster.MakeAlternativesUnique on the training reference field
    ''' and then on both of those fields, in that order.
    ''' </summary>
    Friend Sub ExecuteDactylogramSearch(SuperDoc As SuperDoc, Result As RID_Result)

        '## MODELID 502342
        '## MODELID 502344
        gSPCore.MatchDactylogram(SuperDoc, Result, gFieldMapping.Dactylogram, gFieldMapping.DactylogramSafeguard)
        '## MODELID 502346
        gBooster.MakeAlternativesUnique(SuperDoc, Result, gTraining.referenceField, True, False)
        '## MODELID 502348
        gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.Dactylogram, True, False)
        '## MODELID 502350
        gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.DactylogramSafeguard, True, False)
    End Sub

    ''' <summary>
    '''  sets the scan date which is the birth date of the superdoc
    ''' </summary>
    Friend Sub SetScanDate(SuperDoc As SuperDoc, Result As RID_Result)


        '## MODELID 502128
        If gSPCore.IsRegionDesigned(gFieldMapping.ScanDate, Result) Then Exit Sub

        ' Only the first child sheet is used. The batch property ScanDate takes precedence, and
        ' this sheet's BirthDate user property is the fallback.
        Dim sheet As SuperDoc = SuperDoc.Children(0)
        Dim strScanDate As String = ""
        Dim ScanDateField As RID_Field = Nothing
        If sheet IsNot Nothing Then
            If gSPCore.Result_GetRegion(Result, gFieldMapping.ScanDate, ScanDateField) Then
                Dim tmpScandate As String = gSPCore.LoadDocModelBatchProperty("ScanDate", "")

                If tmpScandate <> "" Then
                    ' Keeps the first ten characters, so a date followed by a time part parses as
                    ' the date alone; an unparsable value leaves strScanDate empty and falls
                    ' through to BirthDate.
                    tmpScandate = Left(tmpScandate, 10)
                    Dim ScanDate As Date
                    If Date.TryParse(tmpScandate, ScanDate) Then
                        strScanDate = CoreApplication.Utilities.DateFromVariant(ScanDate)
                    End If
                End If

                If strScanDate = "" Then

                    ' A missing BirthDate is set to the current time and stored on the sheet, so
                    ' repeated calls on the same sheet give the same scan date.
                    If IsNothing(sheet.UserProperty("BirthDate")) Then
                        sheet.UserProperty("BirthDate") = CoreApplication.Utilities.DateFromVariant(Now)
                    End If
                    strScanDate = CoreApplication.Utilities.DateFromVariant(CDate(sheet.UserProperty("BirthDate")))

                End If
                gSPCore.Result_Region_Update(ScanDateField, strScanDate)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Extracts all date candidates and copies them into a new dateValues region of dateResult,
    ''' returned through the ByRef parameter. Then, only if the DocumentDate field is empty, picks
    ''' one of them as its value. If extraction returns Nothing, dateValues is not assigned and no
    ''' date is set.
    ''' </summary>
    Friend Sub SearchDocumentDate(SuperDoc As SuperDoc, Result As RID_Result, dateResult As RID_Result, ByRef dateValues As RID_Field)


        '## MODELID 502266
        '## MODELID 502268
        Dim extractedDates As RID_Field = gContextEngine.ExtractDateFields(SuperDoc, Result, 0)
        If Not extractedDates Is Nothing Then
            ' dateValues is filled before the IsRegionDesigned exit, so callers get the candidate
            ' list even when the document date itself is not searched.
            dateValues = dateResult.Regions.Create("dateValues", ERegionType.eRegionTypeWordsSimpleMulti).ToField
            dateValues.AssignEx(extractedDates)
            If gSPCore.IsRegionDesigned(gFieldMapping.DocumentDate, Result) Then Exit Sub

            Dim dateField As RID_Field = Nothing
            If gSPCore.Result_GetRegion(Result, gFieldMapping.DocumentDate, dateField) Then
                If dateField.Value.Text = "" And dateField.Alternatives.Count = 0 Then
                    Dim scanDateField As RID_Field = Nothing
                    ' Today's date is the upper bound unless the ScanDate field value can be
                    ' converted; any exception while reading it keeps today.
                    Dim scandate As Date = Now
                    Dim date_scandate As Date = scandate.Date 'take only the date part of the scanatte
                    Try
                        If gSPCore.Result_GetRegion(Result, gFieldMapping.ScanDate, scanDateField) Then
                            Dim tmpScandate As String = scanDateField.Value.Text
                            date_scandate = App.Utilities.VariantFromDate(tmpScandate)
                        End If
                    Catch
                    End Try

                    '## MODELID 502410
                    '## MODELID 502298
                    '## MODELID 502302
                    '## MODELID 502412
                    '## MODELID 502310
                    Dim minDaysBack As Integer = 0
                    ' A deleted or missing first sheet leaves minDaysBack at zero, and then no
                    ' document date is chosen.
                    If SuperDoc.Children.Count > 0 AndAlso SuperDoc.Children.Item(0).ClassData.ToSheet.State <> EDocState.eDocStateDeleted Then
                        ' minDaysBack receives the front image height of the first result sheet
                        ' and is used below as a vertical limit, not as a count of days.
                        minDaysBack = Result.Sheets(0).Front.ImageHeight
                    End If

                    If minDaysBack > 0 Then
                        Dim bestDate As Date = Nothing
                        Dim bestMatch As RID_Value = Nothing
                        For Each alt As RID_Value In extractedDates.Alternatives
                            ' Only candidates on the first sheet whose top lies in the upper half
                            ' of the image qualify; for example, with a height of 3300 the top
                            ' must be at most 1650.
                            If alt.SheetIndex = 0 And alt.BoundingBox.Top <= minDaysBack / 2 Then
                                Try
                                    Dim tmpDate As Date = App.Utilities.VariantFromDate(alt.Text)
                                    ' Dates after the scan date are discarded and the latest
                                    ' remaining one wins; bestDate starts at the default Date
                                    ' value, so any later parsed date beats it. Text that fails to
                                    ' parse is skipped by the empty Catch.
                                    If tmpDate <= date_scandate Then
                                        If tmpDate > bestDate Then
                                            bestDate = tmpDate
                                            bestMatch = alt
                                        End If
                                    End If
                                Catch
                                End Try


                            End If
                        Next
                        ' If no candidate qualified, the document date field stays empty.
                        If bestMatch IsNot Nothing Then
                            dateField.Value.AssignEx(bestMatch)
                        End If

                    End If
                End If

            End If


        End If
        '## MODELID 502258


    End Sub
#End Region

#End Region

End Class
End Namespace
