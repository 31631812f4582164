' Fills the service date, country-specific code and due date fields of a recognition result, and
' collects VAT-id and creditor-id candidates for the default creditor search. Each field search
' does nothing if the field is designed or already has a value or alternatives. Search hits come
' either from configured region templates or from the built-in "SPAPintSPAP" template with a
' resource key. Single hits go into the field's main value and several hits become alternatives.
' The creditor path runs in order: the VAT-id candidate list is built, the VAT-id and default
' creditor searches add alternatives to the creditor-id field, duplicates are merged, then
' FoundCreditor decides the outcome.
Imports BRAROZO.X4D.CAT
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DContext
Imports Zendelor.AddIn.DCAT
Imports BRAROZO.X4D.SPAP.Utils
Imports Filename = BRAROZO.X4D.SPAP.Utils.Document.Filename
Imports Field = Zendelor.AddIn.DRID.Field

Namespace SPAP
Partial Friend Class DocumentHandler

#Region "main methods"


#Region "search methods"
    ''' <summary>
    '''   Search the service date.
    ''' </summary>
    ''' <param name="SuperDoc">SuperDoc object.</param>
    ''' <param name="Result">RID result object.</param>
    Friend Sub ExecuteServiceDateSearch(ByVal SuperDoc As SuperDoc, Result As RID, dateValues As Field)

        ' Declared outside the loop below; each pass of the For Each reassigns it to the next
        ' alternative.
        Dim match As SimpleMatch
        ' Candidate dates for the nearest-region lookup; without them the search cannot run, so
        ' the method returns at once.
        If dateValues Is Nothing Then Exit Sub
        ' A designed region means the value was placed by hand or by layout, so the search must
        ' not overwrite it.
        If gSPCore.IsRegionDesigned(gFieldMapping.ServiceDate, Result) Then Exit Sub
        Dim FldServiceDate As Field = GetOutputRegion(Result, gFieldMapping.ServiceDate)
        If FldServiceDate Is Nothing Then Exit Sub

        'Search only if field has not already been filled
        If FldServiceDate.Value.Text = "" And FldServiceDate.Alternatives.Count = 0 Then
            Dim FldScanDate As Field = Nothing
            Dim FldDocumentDate As Field = Nothing

            'Specify initial date value in case none of the cases below is true.
            Dim ReferenceDate As Date = Now.Date
            ' Reference date fallback chain: document date, then scan date, then today. A missing
            ' document-date region throws on purpose so that the Catch moves on to the scan date.
            ' An unparsable document date ends up there too.
            Try
                If gSPCore.Result_GetRegion(Result, gFieldMapping.DocumentDate, FldDocumentDate) Then
                    Dim DocumentDateString As String = FldDocumentDate.Value.Text
                    ReferenceDate = App.Utilities.VariantFromDate(DocumentDateString)
                Else
                    Throw New ApplicationException
                End If
            Catch
                ' If the scan-date region is missing, ReferenceDate keeps its earlier value
                ' (today, since a failed parse never assigned it).
                Try
                    If gSPCore.Result_GetRegion(Result, gFieldMapping.ScanDate, FldScanDate) Then
                        Dim ScanDateString As String = FldScanDate.Value.Text
                        ReferenceDate = App.Utilities.VariantFromDate(ScanDateString)
                    End If
                Catch
                    ReferenceDate = Now.Date
                End Try
            End Try

            ' A configured service-date template takes priority; the built-in template is the
            ' fallback and sets useFormerBooster, which switches to nearest-region matching
            ' against dateValues.
            Dim SearchResult As SearchResult = Nothing
            Dim useFormerBooster As Boolean = False
            If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_ServiceDate) Then
                SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_ServiceDate)
            ElseIf App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintServiceDateKey)
                useFormerBooster = True
            Else
                log_error("ExecuteServiceDateSearch", "Field " & Globals.SPAP.Config.gl_SF2Conf_ServiceDate & " is missing! Search cannot be done.")
            End If

            Dim DSFld As DSValue = Nothing

            'Create DSValue and search for nearest region if using old booster
            If SearchResult IsNot Nothing AndAlso Not SearchResult.IsEmpty Then
                ' Zero or one alternative with a real bounding box is treated as a single hit for
                ' the main value; otherwise each alternative is handled below. With no
                ' alternatives and an empty box, the loop below runs zero times and nothing is
                ' written.
                If (SearchResult.Alternatives.Count = 0 Or SearchResult.Alternatives.Count = 1) And SearchResult.BoundingBox.IsEmpty = False Then
                    Dim RegionBestMatch As Value
                    If useFormerBooster Then
                        ' With the built-in template, the hit is usually a keyword, so the date
                        ' region in dateValues closest to it is taken as the value.
                        RegionBestMatch = Utils.Document.GetNearestRegion(SearchResult, dateValues)
                        If RegionBestMatch IsNot Nothing Then DSFld = New DSValue(RegionBestMatch)
                    Else
                        DSFld = New DSValue(SearchResult)
                    End If

                    If DSFld IsNot Nothing Then
                        ' A DateTime left at its default value marks "no usable date", so a failed
                        ' parse resets dt to Nothing and the check below skips it.
                        Dim dt As DateTime = Nothing
                        Try
                            dt = App.Utilities.VariantFromDate(DSFld.Text)
                        Catch
                            dt = Nothing
                        End Try
                        If dt <> Nothing Then

                            ' Plausibility window: the date is accepted only if it lies less than
                            ' 366 days from the reference date in either direction. For example,
                            ' 365 days after it is kept and 366 days is rejected and logged.
                            If Math.Abs(DateDiff(DateInterval.Day, ReferenceDate, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) < 366 Then
                                'isValid
                                DSFld.CopyTo(FldServiceDate.Value)
                            Else
                                log_debug("ExecuteServiceDateSearch", "Date " + dt.ToString() + " near keyword " + SearchResult.Value + " not used, because it's too far away from " + ReferenceDate.ToString() + ".")
                            End If
                        End If
                    End If
                Else
                    ' Several hits: each one that passes the same parse and 366-day check is
                    ' appended as a new alternative instead of setting the main value.
                    For Each match In SearchResult.Alternatives
                        If useFormerBooster Then
                            Dim RegionBestMatch As Value
                            RegionBestMatch = Utils.Document.GetNearestRegion(match, dateValues)
                            If RegionBestMatch IsNot Nothing Then DSFld = New DSValue(RegionBestMatch)
                        Else
                            DSFld = New DSValue(match)
                        End If
                        If DSFld IsNot Nothing Then
                            Dim dt As DateTime = Nothing
                            Try
                                dt = App.Utilities.VariantFromDate(DSFld.Text)
                            Catch
                                dt = Nothing
                            End Try
                            If dt <> Nothing Then
                                If Math.Abs(DateDiff(DateInterval.Day, ReferenceDate, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) < 366 Then
                                    'isValid
                                    Dim TmpRegion As Value = FldServiceDate.Alternatives.Create(-1)
                                    DSFld.CopyTo(TmpRegion)
                                Else
                                    log_debug("ExecuteServiceDateSearch", "Date " + dt.ToString() + " near keyword " + match.Value + " not used, because it's too far away from " + ReferenceDate.ToString() + ".")
                                End If
                            End If
                        End If

                    Next
                    If FldServiceDate.Alternatives.Count > 0 Then
                        ' Different keywords can resolve to the same date region, so duplicate
                        ' alternatives are merged once the loop ends.
                        gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.ServiceDate, True, False)
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    '''   Search the country specific code field.
    ''' </summary>
    ''' <param name="SuperDoc">SuperDoc object.</param>
    ''' <param name="Result">RID result object.</param>
    Friend Sub ExecuteCountrySpecificCodeSearch(ByVal SuperDoc As SuperDoc, ByVal Result As RID)

        ' Designed regions keep their value; the code search runs only for fields not set by the
        ' layout.
        If gSPCore.IsRegionDesigned(gFieldMapping.CountrySpecificCode, Result) Then Exit Sub

        Dim FldCountrySpecCode As Zendelor.AddIn.DRID.Field = Result.Regions.Item(gFieldMapping.CountrySpecificCode).ToField

        'Search only if field has not already been filled
        If FldCountrySpecCode.Value.Text = "" And FldCountrySpecCode.Alternatives.Count = 0 Then

            ' The creditor's country chooses the code format to look for. It stays empty when the
            ' creditor is unknown or ambiguous, and then a broader combined search runs instead.
            Dim sCountryForFormatCheck As String = String.Empty
            'Search CountryID
            Dim SearchResult As SearchResult = Nothing

            Dim CreditorID As String = Result.GetFieldValue(gFieldMapping.CreditorId)
            Dim CompanyCode As String = Result.GetFieldValue(gFieldMapping.CompanyCode)

            ' The creditor id is matched against the creditor table; the returned integers are row
            ' references that are later passed to gCatDB.Select.
            If Not String.IsNullOrEmpty(CreditorID) Then
                Dim countries() As Integer
                ' The config flag chooses between matching the creditor id with leading zeros
                ' ignored or matching it exactly with its zeros.
                If Not Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                    countries = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorID)
                Else
                    countries = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, CreditorID)
                End If
                If countries IsNot Nothing AndAlso countries.Length > 0 Then
                    Dim formerCompanyCode As String
                    Dim ok As Boolean
                    ' With company-code filtering, several matching rows still count as one
                    ' creditor if all share the first row's company code. That code must also be
                    ' empty, equal the result's company code, or the result's company code must be
                    ' empty.
                    If Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                        'if there are more than 1 creditors, check if they all have the same company code => ok
                        formerCompanyCode = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, countries(0))
                        If formerCompanyCode <> "" AndAlso formerCompanyCode <> CompanyCode AndAlso CompanyCode <> "" Then
                            ok = False
                        Else
                            ok = True
                        End If
                        If ok Then
                            ' Any row whose company code differs from the first row makes the
                            ' match ambiguous.
                            For i As Integer = 1 To countries.Length - 1
                                If formerCompanyCode <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCompanyCode, countries(i)) Then
                                    ok = False
                                End If
                            Next
                        End If
                    Else
                        ' Without company-code filtering, only a single matching row identifies
                        ' the creditor.
                        If countries.Length = 1 Then
                            ok = True
                        Else
                            ok = False
                        End If
                    End If

                    If ok Then
                        sCountryForFormatCheck = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, countries(0))
                    Else
                        ' Ambiguous match: search again on creditor id and company code together,
                        ' and take the country of the first row found.
                        If Globals.SPAP.Config.gl_FilterOnCompanyCode Then
                            If Not String.IsNullOrEmpty(CompanyCode) Then
                                countries = ConvertToIntArray(gCatDB.FullMatch(gDatabaseMapping.CreditorData.Name, {gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode}, {CreditorID, CompanyCode}, {EDBSearchMode.emSME_FullMatch, EDBSearchMode.emSME_FullMatch}, 100))
                                If countries IsNot Nothing AndAlso countries.Length > 0 Then
                                    sCountryForFormatCheck = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, countries(0))
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If Not String.IsNullOrEmpty(sCountryForFormatCheck) Then
                ' Each supported country has its own digit pattern: FR needs 14 digits, CH 16 or
                ' 27, NO 2 to 24 followed optionally by one digit or hyphen. Any other country
                ' leaves SearchResult as Nothing, so nothing is written.
                Select Case sCountryForFormatCheck
                    Case "FR"
                        SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintSIRET, "[0-9]{14}")
                    Case "CH"
                        SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintESR, "([0-9]{16})|([0-9]{27})")
                    Case "NO"
                        SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintKID, "[0-9]{2,24}([0-9\-])?")
                End Select
            Else
                ' Unknown country: search for the 14-digit and 16/27-digit patterns together, then
                ' add the NO-style hits as extra alternatives.
                SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintCountrySpecificCode, "([0-9]{14})|(([0-9]{16})|([0-9]{27}))")
                Dim KID_SearchResult As SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintKID, "[0-9]{2,24}([0-9\-])?")
                If KID_SearchResult IsNot Nothing Then
                    If SearchResult Is Nothing Then
                        SearchResult = KID_SearchResult
                    Else
                        SearchResult.Alternatives.AddRange(KID_SearchResult.Alternatives)
                    End If
                End If
            End If


            If SearchResult IsNot Nothing Then
                ' Hits are written into the field first, then checked against the country's format
                ' rules, since the regex only checks length and characters.
                App.Utilities.SearchResultToRID(SearchResult, Result, gFieldMapping.CountrySpecificCode)

                If FldCountrySpecCode.Alternatives.Count = 0 Then
                    If Not String.IsNullOrEmpty(FldCountrySpecCode.Value.Text) Then
                        If Not CCheckCodes.CheckCountrySpecificCode(FldCountrySpecCode.Value.Text, sCountryForFormatCheck) Then
                            FldCountrySpecCode.Value.Clear()
                        End If
                    End If
                Else
                    If FldCountrySpecCode.Alternatives.Count > 0 Then
                        ' Invalid alternatives are removed from the end backwards, so each removal
                        ' leaves the indexes still to visit unchanged.
                        For Num As Integer = FldCountrySpecCode.Alternatives.Count - 1 To 0 Step -1
                            If Not CCheckCodes.CheckCountrySpecificCode(FldCountrySpecCode.Alternatives.Item(Num).Text, sCountryForFormatCheck) Then
                                FldCountrySpecCode.Alternatives.Remove(Num)
                            End If
                        Next
                    End If
                End If

                'take the only left alternative and put it in the main, if there's only one
                If FldCountrySpecCode.Alternatives.Count = 1 Then
                    ' A single valid alternative is promoted to the main value.
                    FldCountrySpecCode.Value.AssignEx(FldCountrySpecCode.Alternatives.Item(0))
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Fills the due date field from the configured due-date template, unless the field is designed
    ''' or already holds a value or alternatives; a missing template is only logged.
    ''' </summary>
    Friend Sub ExecuteDueDateSearch(ByVal SuperDoc As SuperDoc, ByVal Result As RID)

        'In case if duedate is already indexed, do not search anything
        If gSPCore.IsRegionDesigned(gFieldMapping.DueDate, Result) Then Exit Sub

        Dim FldDueDate As Zendelor.AddIn.DRID.Field = Result.Regions.Item(gFieldMapping.DueDate).ToField

        'Search only if field has not already been filled
        If FldDueDate.Value.Text = "" And FldDueDate.Alternatives.Count = 0 Then
            If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_DueDate) Then
                Dim SearchResult As SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_DueDate)
                If SearchResult IsNot Nothing Then
                    App.Utilities.SearchResultToRID(SearchResult, Result, gFieldMapping.DueDate)
                End If
            Else
                log_error("ExecuteDueDateSearch", "Field " & Globals.SPAP.Config.gl_SF2Conf_DueDate & " is missing! Search cannot be done.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns VAT-id candidates as SimpleMatch alternatives. AU and NZ use digit searches with
    ''' format checks, and all other default countries use the VATIdFinder. It returns Nothing only
    ''' when the finder returns no list, and an empty list when the AU/NZ searches find nothing
    ''' valid.
    ''' </summary>
    Private Function GetVatIdListBasedOnDefaultCountry(ByVal SuperDoc As SuperDoc) As List(Of SimpleMatch)
        If Globals.SPAP.Config.gl_Default_Country.ToUpper() = "AU" OrElse Globals.SPAP.Config.gl_Default_Country.ToUpper() = "NZ" Then ' alternative ABN search
            Dim oSearchResult As New SearchResult()
            Dim oLocalSearchResult As SearchResult = Nothing

            ' An empty country list enables every search; otherwise Contains does a substring test
            ' on the configured string.
            If Globals.SPAP.Config.gl_VatID_SearchCountries = "" OrElse Globals.SPAP.Config.gl_VatID_SearchCountries.Contains("AU") Then
                oLocalSearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintABN, "[0-9]{11}")
                If oLocalSearchResult IsNot Nothing AndAlso oLocalSearchResult.Alternatives.Count > 0 Then
                    ' Hits failing the format check are removed from the end backwards, so each
                    ' removal leaves the indexes still to visit unchanged; the rest are collected
                    ' into one result.
                    For index As Integer = oLocalSearchResult.Alternatives.Count - 1 To 0 Step -1
                        If CCheckCodes.CheckABNFormat(oLocalSearchResult.Alternatives(index).Value) = False Then
                            oLocalSearchResult.Alternatives.RemoveAt(index)
                        End If
                    Next

                    For Each Alternative As SimpleMatch In oLocalSearchResult.Alternatives
                        oSearchResult.Alternatives.Add(Alternative)
                    Next
                End If
            End If

            If Globals.SPAP.Config.gl_VatID_SearchCountries = "" OrElse Globals.SPAP.Config.gl_VatID_SearchCountries.Contains("NZ") Then
                ' NZ numbers are searched as 8 or 9 digits and checked in the same way as the
                ' 11-digit AU numbers above.
                oLocalSearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintNZGSTNumber, "[0-9]{8,9}")
                If oLocalSearchResult IsNot Nothing AndAlso oLocalSearchResult.Alternatives.Count > 0 Then
                    For index As Integer = oLocalSearchResult.Alternatives.Count - 1 To 0 Step -1
                        If CCheckCodes.CheckNZGSTNumberFormat(oLocalSearchResult.Alternatives(index).Value) = False Then
                            oLocalSearchResult.Alternatives.RemoveAt(index)
                        End If
                    Next

                    For Each Alternative As SimpleMatch In oLocalSearchResult.Alternatives
                        oSearchResult.Alternatives.Add(Alternative)
                    Next
                End If
            End If

            Return oSearchResult.Alternatives
        Else
            Dim oVatIdFinder As Zendelor.AddIn.DContext.SolutionSupport.Invoices.VATIdFinder = DXBooster.ObjectFactory.CreateVATIdFinder()
            ' in case of the config variable is only containing some countries all else is disabled
            If Globals.SPAP.Config.gl_VatID_SearchCountries <> "" Then
                Dim countries() As String = Split(Globals.SPAP.Config.gl_VatID_SearchCountries, " ")
                Dim allCountries() As String = {"AT", "BE", "BG", "CH", "CY", "CZ", "DE", "DK", "EE", "EL", "ES", "FI", "FR", "GB", "HU", "IE", "IT", "LT", "LU", "LV", "MT", "NL", "NO", "PL", "PT", "RO", "SE", "SI", "SK"}
                For Each Country In allCountries
                    If Not countries.Contains(Country) Then
                        oVatIdFinder.VATCountries(Country) = False
                    End If
                Next
            End If

            ' Country codes the finder may accept as missing from a VAT id come from a
            ' space-separated setting; the finder's existing list is cleared first, so only
            ' configured codes apply.
            Dim optionalCountryCodesList As New List(Of String)(Globals.SPAP.Config.gl_VatID_CountryCodeOptional.Split(" "c))
            oVatIdFinder.OptionalCountryCodes.Clear()

            For Each countryCode In optionalCountryCodesList
                oVatIdFinder.OptionalCountryCodes.Add(countryCode)
            Next
            Dim result As List(Of IRecoItem) = oVatIdFinder.DoSearch(SuperDoc)
            If result IsNot Nothing Then
                Dim oSearchResult As New SearchResult()
                ' Finder results are converted into SimpleMatch objects so callers get the same
                ' type as from the AU/NZ path.
                For Each recoItem In result
                    Dim match As New SimpleMatch()
                    gSPCore.CopyIRecoItemToSimpleMatch(recoItem, match)
                    oSearchResult.Alternatives.Add(match)

                Next
                Return oSearchResult.Alternatives
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the default creditor search and reports whether FoundCreditor accepts a creditor.
    ''' VatIdListOut hands the VAT-id candidates back to the caller even when no creditor is found.
    ''' </summary>
    Private Function DefaultCreditorSearch(ByVal SuperDoc As SuperDoc, Result As RID, ByRef VatIdListOut As List(Of SimpleMatch)) As Boolean
        log_debug("DefaultCreditorSearch", "Start default creditor search")
        Dim filterColumn As String = "", filterValue As String = "", companyCode As String = ""
        ' A company-code filter applies only if both settings are on, a company-code field is
        ' mapped, present and filled. Otherwise all three strings stay empty and nothing is
        ' filtered.
        If Globals.SPAP.Config.gl_Find_CompanyCodeViaReceiver AndAlso Globals.SPAP.Config.gl_FilterOnCompanyCode _
                AndAlso gFieldMapping.CompanyCode <> String.Empty _
                AndAlso Result.Regions.ItemExists(gFieldMapping.CompanyCode) _
                AndAlso Result.Regions.Item(gFieldMapping.CompanyCode).ToField().Value.Text <> "" Then
            filterColumn = gFieldMapping.CompanyCode
            filterValue = gDatabaseMapping.CreditorData.ColumnCompanyCode
            companyCode = Result.Regions.Item(gFieldMapping.CompanyCode).ToField().Value.Text
        End If


        ' The VAT-id search runs first and adds its creditor alternatives; the default search
        ' below adds more to the same field.
        VatIdListOut = GetVatIdListBasedOnDefaultCountry(SuperDoc)
        If VatIdListOut IsNot Nothing Then
            CreditorSearchByVatId(Result, VatIdListOut, companyCode)
        End If
        ' Argument order matters: companyCode becomes FilterValue and the database company-code
        ' column held in filterValue becomes FilterColumn.
        CreditorSearchAndFilter(SuperDoc, Result, "DEFAULT", companyCode, filterValue)
        ' The VAT-id and default searches can find the same creditor, so duplicate creditor-id
        ' alternatives are merged before the decision.
        gBooster.MakeAlternativesUnique(SuperDoc, Result, gFieldMapping.CreditorId, True, False)
        If FoundCreditor(SuperDoc, Result, "DEFAULT") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Runs the creditor search for the given mode and appends each acceptable hit as a creditor-id
    ''' alternative. Existing alternatives are kept, and an unknown mode searches nothing.
    ''' </summary>
    Private Sub CreditorSearchAndFilter(ByVal SuperDoc As SuperDoc, Result As RID, ByVal SearchMode As String, Optional ByVal FilterValue As String = "", Optional ByVal FilterColumn As String = "")
        Dim SearchResult As SearchResult = Nothing

        Select Case SearchMode
            Case "XPRO"
                If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_CreditorXPRO) Then
                    SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_CreditorXPRO)
                Else
                    log_error("CreditorSearchAndFilter", "Search configuration " & Globals.SPAP.Config.gl_SF2Conf_CreditorXPRO & " is missing!")
                End If
            Case "EPRO"
                If App.Config.CID.RegionTemplates.ItemExists(Globals.SPAP.Config.gl_SF2Conf_CreditorEPRO) Then
                    SearchResult = App.Utilities.ExecuteSearch(SuperDoc, Globals.SPAP.Config.gl_SF2Conf_CreditorEPRO)
                Else
                    log_error("CreditorSearchAndFilter", "Search configuration " & Globals.SPAP.Config.gl_SF2Conf_CreditorEPRO & " is missing!")
                End If
            Case "DEFAULT"
                If App.Config.CID.RegionTemplates.ItemExists("SPAPintSPAP") Then
                    SearchResult = App.Utilities.ExecuteSearch(SuperDoc, "SPAPintSPAP@" & My.Resources.SPAPintCreditorDefault)
                Else
                    log_error("CreditorSearchAndFilter", "Field SPAPintSPAP is missing! Search cannot be done.")
                End If
        End Select

        If SearchResult IsNot Nothing Then

            ' With no alternatives but a real bounding box, the search result itself is the single
            ' hit.
            If (SearchResult.Alternatives.Count = 0) And (SearchResult.BoundingBox.IsEmpty = False) Then
                'searchresult itself is as good as creditor id
                Dim SearchResultAcceptable As Boolean = True

                If FilterColumn <> "" Then
                    ' The hit's database row is read at RowId + 1 to get the filter column's value
                    ' for that creditor.
                    Dim actualFilterValue As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, FilterColumn, SearchResult.RowId + 1)
                    ' The hit is rejected only when the expected and actual filter values are both
                    ' non-empty and differ. Missing data on either side lets it through.
                    If FilterValue <> actualFilterValue And FilterValue <> "" And actualFilterValue <> "" Then
                        'multiple matches do not fit
                        SearchResultAcceptable = False
                    End If
                End If

                If SearchResultAcceptable Then
                    If SearchResult.Value <> "" Then
                        log_debug("CreditorSearchAndFilter", "Found creditor id " & SearchResult.Value)
                        Dim FldCreditorID As Field = Result.Regions.Item(gFieldMapping.CreditorId).ToField
                        ' Each hit becomes a new alternative carrying its box, sheet and text, so
                        ' the hit's position on the page is kept.
                        Dim creditor As Value = FldCreditorID.Alternatives.Create(-1)
                        creditor.BoundingBox.SetCoordinates(SearchResult.BoundingBox.Left, SearchResult.BoundingBox.Top, SearchResult.BoundingBox.Right, SearchResult.BoundingBox.Bottom)
                        creditor.SetSheetRef(SearchResult.SheetIndex, 0)
                        creditor.Text = SearchResult.Value
                    End If
                End If
            End If

            'take alternatives
            For Each kreditor As SimpleMatch In SearchResult.Alternatives
                ' Each alternative gets the same filter check and row offset as the single hit
                ' above.
                Dim SearchResultAcceptable As Boolean = True

                If FilterColumn <> "" Then
                    Dim actualFilterValue As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, FilterColumn, kreditor.RowId + 1)
                    If FilterValue <> actualFilterValue And FilterValue <> "" And actualFilterValue <> "" Then
                        'multiple matches do not fit
                        SearchResultAcceptable = False
                    End If
                End If

                If SearchResultAcceptable Then
                    ' Hits with empty text are skipped, since an empty creditor id cannot be
                    ' looked up.
                    If kreditor.Value <> "" Then
                        log_debug("CreditorSearchAndFilter", "found creditorid " & kreditor.Value)
                        Dim FldCreditorID As Field = Result.Regions.Item(gFieldMapping.CreditorId).ToField
                        Dim creditor As Value = FldCreditorID.Alternatives.Create(-1)
                        creditor.BoundingBox.SetCoordinates(kreditor.BoundingBox.Left, kreditor.BoundingBox.Top, kreditor.BoundingBox.Right, kreditor.BoundingBox.Bottom)
                        creditor.SetSheetRef(kreditor.SheetIndex, 0)
                        creditor.Text = kreditor.Value
                    End If
                End If
            Next
        End If
    End Sub

#End Region


#End Region


End Class
End Namespace
