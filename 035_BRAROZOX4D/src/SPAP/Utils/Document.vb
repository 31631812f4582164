' Helpers that turn an extraction result into values the verification steps need: normalised
' document-type text, the candidate value closest to a keyword match, and the list of allowed tax
' rates. Tax rates flow from DeterminTaxRates through GetTaxRates. GetTaxRates reads the creditor
' id, company code and sales tax id fields from the result. It then takes the creditor path or the
' debtor path, depending on the configured default country. Both paths look up countries and rates
' through the shared gBooster matcher and gCatDB store. They read either a one-rate-per-row tax
' table or an older table with ten tax columns per country, whichever the master-data layout
' defines.
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.Scripting.Interop
Imports BRAROZO.X4D.CAT
Imports BRAROZO.X4D.SPAP
Imports System.Drawing

Namespace SPAP.Utils
    Friend Class Document


        ''' <summary>
        ''' Finds the document-type region and, if it is present, normalises its text in place. The
        ''' Boolean returned by the Function overload is discarded here, so an unknown value is left
        ''' unchanged and nothing signals it.
        ''' </summary>
        Public Shared Sub ChangeDocTypeAfterOnComplete(ByVal Result As Zendelor.AddIn.DRID.RID)
            If Result.Regions.ItemExists(gFieldMapping.DocumentType) Then
                Dim DocTyp As Zendelor.AddIn.DRID.Field = Result.Regions(gFieldMapping.DocumentType).ToField
                Utils.Document.ChangeDocTypeAfterOnComplete(DocTyp)
            End If
        End Sub


        ''' <summary>
        ''' Maps the four short codes to the configured invoice-type texts by writing to the field.
        ''' True means the field now holds one of those configured texts or is empty. Any other text
        ''' gives False and leaves the field untouched. Example: "GOB" becomes gl_Invoice_GOB and
        ''' the function returns True.
        ''' </summary>
        Public Shared Function ChangeDocTypeAfterOnComplete(ByVal DocTyp As Zendelor.AddIn.DRID.Field) As Boolean
            Select Case DocTyp.Value.Text
                Case "RMB"
                    DocTyp.Value.Text = Globals.SPAP.Config.gl_Invoice_RMB
                    Return True
                Case "ROB"
                    DocTyp.Value.Text = Globals.SPAP.Config.gl_Invoice_ROB
                    Return True
                Case "GMB"
                    DocTyp.Value.Text = Globals.SPAP.Config.gl_Invoice_GMB
                    Return True
                Case "GOB"
                    DocTyp.Value.Text = Globals.SPAP.Config.gl_Invoice_GOB
                    Return True
                ' Values that are already mapped, and an empty field, also return True, so calling
                ' this again on the same field still succeeds.
                Case Globals.SPAP.Config.gl_Invoice_RMB, Globals.SPAP.Config.gl_Invoice_ROB, Globals.SPAP.Config.gl_Invoice_GMB, Globals.SPAP.Config.gl_Invoice_GOB, ""
                    Return True
                Case Else
                    Return False
            End Select

        End Function


        ''' <summary>
        ''' Straight-line distance between the two top-left corners only; widths and heights are
        ''' ignored. Example: corners at (100, 200) and (103, 204) give Sqrt(9 + 16) = 5.
        ''' </summary>
        Public Shared Function tEuklDistance(ByVal BB1 As System.Drawing.Rectangle, ByVal BB2 As Zendelor.AddIn.DRID.Rect) As Double
            Return System.Math.Sqrt((System.Math.Pow((BB1.Left - BB2.Left), 2) + System.Math.Pow((BB1.Top - BB2.Top), 2)))
        End Function

        ''' <summary>
        ''' Returns the alternative whose top-left corner is nearest to the keyword match on the
        ''' same sheet. Returns Nothing if no alternative is on that sheet or every one is 600 units
        ''' or more away.
        ''' </summary>
        Public Shared Function GetNearestRegion(ByVal KeyResult As SimpleMatch, ByVal Values As Zendelor.AddIn.DRID.Field) As Zendelor.AddIn.DRID.Value
            Dim TrueMatch As Zendelor.AddIn.DRID.Value = Nothing
            ' The start value lies above the 600 cut-off, so the first candidate within range is
            ' always taken.
            Dim tDistance As Double = 9999

            For Each v As Zendelor.AddIn.DRID.Value In Values.Alternatives
                If v.SheetIndex = KeyResult.SheetIndex Then
                    Dim Dist As Double = System.Math.Min(tDistance, tEuklDistance(KeyResult.BoundingBox, v.BoundingBox))
                    ' Strict less-than keeps the earlier alternative when two are equally far
                    ' away.
                    If Dist < tDistance And Dist < 600 Then
                        TrueMatch = v
                        tDistance = Dist
                    End If
                End If
            Next

            Return TrueMatch
        End Function

        Public Shared Function DeterminTaxRates() As String()
            Dim Document As Zendelor.AddIn.DCore.Document = Nothing
            Dim SuperDoc As Zendelor.AddIn.DCore.SuperDoc = Nothing
            Dim RID As Zendelor.AddIn.DRID.RID = Nothing

            ' GetComponent fills the three ByRef locals. If it fails, there is no result to read,
            ' and an empty array is returned.
            If CVerifyCorePointer.GetComponent(Document, SuperDoc, RID) Then
                Dim Result() As String = GetTaxRates(RID)
                If Result.Length > 0 Then
                    ' Converts each rate from the internal dot-decimal form to display form.
                    ' Example: "19.00" becomes "19,00" if the configured separator is a comma.
                    For i As Integer = 0 To Result.Length - 1
                        Result(i) = Verify_DisplayFormat_Amount(Result(i))
                    Next
                End If
                Return Result
            Else
                Return New String() {}
            End If
        End Function

        ''' <summary>
        ''' Replace changes every dot, not only the first; text without a dot is returned unchanged.
        ''' </summary>
        Public Shared Function Verify_DisplayFormat_Amount(ByVal Internal As String) As String
            If InStr(Internal, ".") > 0 Then
                Return Internal.Replace(".", Globals.SPAP.Config.gl_AmountSeparator1)
            Else
                Return Internal
            End If
        End Function

        Public Shared Function GetTaxRates(ByVal Result As Zendelor.AddIn.DRID.RID) As String()
            ' GetFieldValue returns "" for missing fields, so the lookups below receive empty
            ' strings rather than Nothing.
            Dim CredId As String = Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorId)
            Dim sCompanyCode As String = Utils.Result.GetFieldValue(Result, gFieldMapping.CompanyCode)
            ' Any default country other than US, compared case-insensitively, uses creditor master
            ' data. US uses the company code as the tax country instead.
            If Globals.SPAP.Config.gl_Default_Country.ToUpper() <> "US" Then
                Dim sVatIdCountryCode As String = Utils.Result.GetFieldValue(Result, gFieldMapping.CreditorSalesTaxId)
                Dim TwoLetterCountryCodeFromSalesTaxId = ""
                ' Only the first two characters of the sales tax id are passed on as a country
                ' hint, and a shorter id gives an empty hint. Example: an id starting "DE" yields
                ' "DE".
                If sVatIdCountryCode.Length >= 2 Then
                    TwoLetterCountryCodeFromSalesTaxId = sVatIdCountryCode.Substring(0, 2)
                End If
                Return Utils.Document.GetCreditorTaxRates(CredId, sCompanyCode, TwoLetterCountryCodeFromSalesTaxId, True)
            Else
                Return Utils.Document.GetDebtorTaxRates(CredId, sCompanyCode)
            End If
        End Function

        ''' <summary>
        ''' Returns the creditor's country code only if every master-data row found for the creditor
        ''' agrees on it. No id, no match, or conflicting countries give an empty string.
        ''' </summary>
        Public Shared Function GetCreditorCountry(ByVal sCredId As String, ByVal sCompanyCode As String) As String
            Dim sCreditorCountry As String = String.Empty
            If String.IsNullOrEmpty(sCredId) = False Then
                Dim iCreditorMatches() As Integer
                ' Leading zeros are ignored in the match unless the configuration treats them as
                ' significant.
                If Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros = False Then
                    iCreditorMatches = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sCredId)
                Else
                    iCreditorMatches = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sCredId)
                End If

                If UBound(iCreditorMatches) > -1 Then
                    ' Replaces the input id with the id stored in the first matching row. The next
                    ' search then uses the stored form, which can differ from the input when
                    ' leading zeros were ignored.
                    sCredId = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, iCreditorMatches(0))
                    ' With company-code filtering on and a code given, rows must match both the id
                    ' and the company code.
                    If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso sCompanyCode <> "" Then
                        iCreditorMatches = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode,
                                                                                  sCredId, sCompanyCode, 3, 3, 100)
                    Else
                        iCreditorMatches = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sCredId, 3, 100)
                    End If

                    If iCreditorMatches.Length > 0 Then
                        If iCreditorMatches.Length = 1 Then
                            sCreditorCountry = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditorMatches(0))
                        Else
                            Dim CountryToCheck As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditorMatches(0))
                            Dim bEqualCountries As Boolean = True
                            ' Stops at the first row whose country differs; the result then stays
                            ' empty.
                            For i As Integer = 1 To iCreditorMatches.Length - 1
                                If CountryToCheck <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditorMatches(i)) Then
                                    bEqualCountries = False
                                    Exit For
                                End If
                            Next
                            If bEqualCountries = True Then
                                sCreditorCountry = CountryToCheck
                            End If
                        End If
                    End If
                End If
            End If

            Return sCreditorCountry
        End Function

        ''' <summary>
        ''' True only when both values are non-empty, the company code is found in the addressee
        ''' table, those rows share one country, and that country differs from the creditor's. Every
        ''' unknown or ambiguous case gives False, so callers do not switch to the zero rate.
        ''' </summary>
        Private Shared Function IsCreditorCountryDifferentFromCompanyCountry(CreditorCountry As String, CompanyCode As String) As Boolean
            If String.IsNullOrEmpty(CreditorCountry) OrElse
              String.IsNullOrEmpty(CompanyCode) Then
                Return False
            End If

            Dim CompanyCodeMatches() As Integer = gBooster.FullMatch(gDatabaseMapping.TableAddressee.Name, gDatabaseMapping.TableAddressee.ColumnCompanyCode,
                                                          CompanyCode, 3, 0)

            If CompanyCodeMatches.Length > 0 Then
                Dim CompanyCodeCountry As String = String.Empty
                If CompanyCodeMatches.Length = 1 Then
                    CompanyCodeCountry = gCatDB.Select(gDatabaseMapping.TableAddressee.Name, gDatabaseMapping.TableAddressee.ColumnCOUNTRY, CompanyCodeMatches(0))
                Else
                    'Multiple countries for the same company code. Ignore country
                    CompanyCodeCountry = gCatDB.Select(gDatabaseMapping.TableAddressee.Name, gDatabaseMapping.TableAddressee.ColumnCOUNTRY, CompanyCodeMatches(0))
                    Dim bEqualCountries As Boolean = True
                    For i As Integer = 1 To CompanyCodeMatches.Length - 1
                        If CompanyCodeCountry <> gCatDB.Select(gDatabaseMapping.TableAddressee.Name, gDatabaseMapping.TableAddressee.ColumnCOUNTRY, CompanyCodeMatches(i)) Then
                            bEqualCountries = False
                        End If
                    Next
                    ' Conflicting countries for the company code clear the value, which makes the
                    ' comparison below return False.
                    If bEqualCountries = False Then
                        CompanyCodeCountry = String.Empty
                    End If
                End If
                If String.IsNullOrEmpty(CompanyCodeCountry) = False AndAlso CreditorCountry <> CompanyCodeCountry Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds the allowed tax rates for a creditor in stages. It resolves the creditor country,
        ''' and optionally the bank-account country, from master data. When configured, a
        ''' cross-border case returns a single zero rate at once. Otherwise it falls back to the
        ''' sales tax id country, then the batch default country, and reads the rates for the
        ''' creditor and bank countries. If nothing is found, it uses the four configured default
        ''' rates.
        ''' </summary>
        Public Shared Function GetCreditorTaxRates(ByVal sCredId As String, ByVal sCompanyCode As String, ByVal sVatIdCountryCode As String, Optional ByVal UseBatchFallback As Boolean = True, Optional UseParamFallback As Boolean = True) As String()
            Dim sCreditorCountry As String = ""
            Dim sBankCountry As String = ""

            If String.IsNullOrEmpty(sCredId) = False Then
                Dim iCreditorMatches() As Integer
                If Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros = False Then
                    iCreditorMatches = gBooster.FullMatchIgnoreLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sCredId)
                Else
                    iCreditorMatches = gBooster.FullMatchWithLeadingZeros(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sCredId)
                End If

                If UBound(iCreditorMatches) > -1 Then
                    sCredId = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, iCreditorMatches(0))
                    If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso sCompanyCode <> "" Then
                        iCreditorMatches = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, gDatabaseMapping.CreditorData.ColumnCompanyCode,
                                                              sCredId, sCompanyCode, 3, 3, 0)
                    Else
                        iCreditorMatches = gBooster.FullMatch(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, sCredId, 3, 0)
                    End If

                    If iCreditorMatches.Length > 0 Then
                        If iCreditorMatches.Length = 1 Then
                            sCreditorCountry = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditorMatches(0))
                            ' The bank country is read only when the bank-country check is
                            ' enabled. Otherwise it stays empty, and only the creditor country's
                            ' rates are collected later.
                            If Globals.SPAP.Config.gl_CheckBankCountryCode Then
                                sBankCountry = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnBankAccountCountry, iCreditorMatches(0))
                            End If
                        Else
                            Dim sCreditorCountryTemp As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditorMatches(0))
                            Dim sBankCountryTemp As String = ""
                            If Globals.SPAP.Config.gl_CheckBankCountryCode Then
                                sBankCountryTemp = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnBankAccountCountry, iCreditorMatches(0))
                            End If

                            Dim bEqualCountries As Boolean = True
                            Dim bEqualBankCountries As Boolean = True
                            ' Creditor and bank countries are judged separately, and each is kept
                            ' only if all rows share it. Example: two rows with country DE and
                            ' bank countries DE and AT keep DE as creditor country and leave the
                            ' bank country empty.
                            For i As Integer = 1 To iCreditorMatches.Length - 1
                                If sCreditorCountryTemp <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnCountryCode, iCreditorMatches(i)) Then
                                    bEqualCountries = False
                                    ' Without the bank check there is nothing more to compare, so
                                    ' the scan ends at the first creditor-country mismatch. With
                                    ' the check on, the loop continues to compare bank countries.
                                    If Globals.SPAP.Config.gl_CheckBankCountryCode = False Then Exit For
                                End If

                                If Globals.SPAP.Config.gl_CheckBankCountryCode AndAlso sBankCountryTemp <> gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnBankAccountCountry, iCreditorMatches(i)) Then
                                    bEqualBankCountries = False
                                End If
                            Next
                            If bEqualCountries = True Then
                                sCreditorCountry = sCreditorCountryTemp
                            End If
                            If bEqualBankCountries = True Then
                                sBankCountry = sBankCountryTemp
                            End If
                        End If
                    End If
                End If
            End If

            Dim uList As New UniqueList
            ' The zero-rate override returns a single "0.00" before any other lookup, so all
            ' fallbacks and configured defaults are skipped.
            If Globals.SPAP.Config.gl_UseOnlyZeroTax = True AndAlso IsCreditorCountryDifferentFromCompanyCountry(sCreditorCountry, sCompanyCode) Then
                uList.Add("0.00")
                Return uList.ToArray()
            End If

            ' The sales tax id country is used only when master data gave no creditor country and
            ' the tax table has a row for that country; otherwise the hint is ignored.
            If sCreditorCountry = "" AndAlso String.IsNullOrEmpty(sVatIdCountryCode) = False AndAlso sVatIdCountryCode.Length >= 2 Then
                Dim TwoLetterCountry As String = sVatIdCountryCode.Substring(0, 2)
                Dim aCountryIDX As Integer()

                If App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(gDatabaseMapping.TaxData.Name) Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnCountryCode, TwoLetterCountry.ToUpper, 1, 1)
                Else
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.OldTaxData.Name, gDatabaseMapping.OldTaxData.ColumnCountryCode, TwoLetterCountry.ToUpper, 1, 1)
                End If

                If aCountryIDX.Length > 0 Then
                    sCreditorCountry = TwoLetterCountry
                End If
            End If

            ' Applied after the sales tax id step, so the batch default country is the last source
            ' for a country.
            If UseBatchFallback = True AndAlso sCreditorCountry = "" Then sCreditorCountry = Globals.SPAP.Config.gl_Batch_Default_Country

            ' The newer tax table holds one rate per row, and every matching row is read. The
            ' older table has one row per country with up to ten rate columns, and only the first
            ' matching row is read.
            If App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(gDatabaseMapping.TaxData.Name) Then
                Dim aCountryIDX As Integer()
                If sCreditorCountry <> "" Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnCountryCode, sCreditorCountry, 3, 0)
                    If aCountryIDX.Length > 0 Then
                        For Each Matchidx As Integer In aCountryIDX
                            uList.Add(gCatDB.Select(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnTax, Matchidx))
                            ' A read error aborts the whole lookup with the store's message rather
                            ' than returning a partial list.
                            If gCatDB.ErrorCode <> 0 Then Throw New ApplicationException(gCatDB.Result)
                        Next
                    End If
                End If

                ' Bank-country rates are added after the creditor's rates, and only when the bank
                ' country is known and differs. A foreign bank account therefore widens the
                ' allowed set.
                If sBankCountry <> "" And sCreditorCountry <> sBankCountry Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnCountryCode, sBankCountry, 3, 0)
                    If aCountryIDX.Length > 0 Then
                        For Each Matchidx As Integer In aCountryIDX
                            uList.Add(gCatDB.Select(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnTax, Matchidx))
                            If gCatDB.ErrorCode <> 0 Then Throw New ApplicationException(gCatDB.Result)
                        Next
                    End If
                End If
            Else
                ' The ten rate column names of the older table, so a single country row can be
                ' read column by column.
                Dim TaxColumnNames As New UniqueList
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax1)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax2)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax3)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax4)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax5)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax6)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax7)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax8)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax9)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax10)
                Dim aCountryIDX As Integer()
                If sCreditorCountry <> "" Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.OldTaxData.Name, gDatabaseMapping.OldTaxData.ColumnCountryCode, sCreditorCountry, 3, 1)
                    If aCountryIDX.Length > 0 Then
                        For Each colName As String In TaxColumnNames
                            ' Reads every rate column of the first matching country row, even if
                            ' some of them are empty.
                            uList.Add(gCatDB.Select(gDatabaseMapping.OldTaxData.Name, colName, aCountryIDX(0)))
                            If gCatDB.ErrorCode <> 0 Then Throw New ApplicationException(gCatDB.Result)
                        Next
                    End If
                End If
                If sBankCountry <> "" And sCreditorCountry <> sBankCountry Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.OldTaxData.Name, gDatabaseMapping.OldTaxData.ColumnCountryCode, sBankCountry, 3, 1)
                    If aCountryIDX.Length > 0 Then
                        For Each colName As String In TaxColumnNames
                            uList.Add(gCatDB.Select(gDatabaseMapping.OldTaxData.Name, colName, aCountryIDX(0)))
                            If gCatDB.ErrorCode <> 0 Then Throw New ApplicationException(gCatDB.Result)
                        Next
                    End If
                End If
            End If
            ' The configured default rates are used only when no rates were found; they are never
            ' appended to found ones.
            If UseParamFallback = True AndAlso uList.Count = 0 Then
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate1)
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate2)
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate3)
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate4)
            End If

            Return uList.ToArray
        End Function

        ''' <summary>
        ''' Gives rates only when the default country is US. The company code is the key into the
        ''' tax table's country column. "US" is the fallback when the code is empty or has no rows,
        ''' and the configured defaults apply if still nothing is found.
        ''' </summary>
        Public Shared Function GetDebtorTaxRates(ByVal sCreditorId As String, ByVal sCompanyCode As String, Optional ByVal UseUSFallback As Boolean = True,
                                                 Optional ByVal UseParamFallback As Boolean = True) As String()
            Dim uList As New UniqueList

            ' Any other default country yields an empty array, even when the parameter fallback is
            ' requested.
            If Globals.SPAP.Config.gl_Default_Country.ToUpper() <> "US" Then
                Return uList.ToArray()
            End If

            If Globals.SPAP.Config.gl_UseOnlyZeroTax = True Then
                ' The creditor country is needed only for the zero-rate check, so it is looked up
                ' only when that option is on.
                Dim CreditorCountry As String = GetCreditorCountry(sCreditorId, sCompanyCode)
                If IsCreditorCountryDifferentFromCompanyCountry(CreditorCountry, sCompanyCode) Then
                    uList.Add("0.00")
                    Return uList.ToArray()
                End If
            End If

            ' An empty company code becomes "US" when the fallback is allowed; with the fallback
            ' off, it is searched as empty.
            If UseUSFallback AndAlso String.IsNullOrEmpty(sCompanyCode) Then
                sCompanyCode = "US"
            End If

            If App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(gDatabaseMapping.TaxData.Name) Then
                Dim aCountryIDX() As Integer = gBooster.FullMatch(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnCountryCode, sCompanyCode, 3, 0)

                ' A second try with "US" when the company code found no tax rows; it is skipped if
                ' the code already was "US".
                If aCountryIDX.Length = 0 AndAlso UseUSFallback AndAlso sCompanyCode <> "US" Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnCountryCode, "US", 3, 0)
                End If
                If aCountryIDX.Length > 0 Then
                    For Each Matchidx As Integer In aCountryIDX
                        uList.Add(gCatDB.Select(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnTax, Matchidx))
                        If gCatDB.ErrorCode <> 0 Then Throw New ApplicationException(gCatDB.Result)
                    Next
                End If
            Else
                Dim TaxColumnNames As New UniqueList
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax1)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax2)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax3)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax4)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax5)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax6)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax7)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax8)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax9)
                TaxColumnNames.Add(gDatabaseMapping.OldTaxData.ColumnTax10)

                ' In the older table, only the first matching row is read, across its ten rate
                ' columns.
                Dim aCountryIDX() As Integer = gBooster.FullMatch(gDatabaseMapping.OldTaxData.Name, gDatabaseMapping.OldTaxData.ColumnCountryCode, sCompanyCode, 3, 1)

                If aCountryIDX.Length = 0 AndAlso UseUSFallback AndAlso sCompanyCode <> "US" Then
                    aCountryIDX = gBooster.FullMatch(gDatabaseMapping.OldTaxData.Name, gDatabaseMapping.OldTaxData.ColumnCountryCode, "US", 3, 1)
                End If
                If aCountryIDX.Length > 0 Then
                    For Each colName As String In TaxColumnNames
                        uList.Add(gCatDB.Select(gDatabaseMapping.OldTaxData.Name, colName, aCountryIDX(0)))
                        If gCatDB.ErrorCode <> 0 Then Throw New ApplicationException(gCatDB.Result)
                    Next
                End If
            End If
            If UseParamFallback = True AndAlso uList.Count = 0 Then
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate1)
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate2)
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate3)
                uList.Add(Globals.SPAP.Config.gl_Default_Tax_Rate4)
            End If
            Return uList.ToArray()
        End Function

        ''' <summary>
        ''' Checks a pricing unit against the stored values, within the configured tolerance, when a
        ''' pricing-unit table exists. Without that table, only exactly 1, 10 or 1000 are accepted.
        ''' </summary>
        Public Shared Function IsValidPricingUnit(ByVal PricingUnitValue As Decimal) As Boolean
            If App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(gDatabaseMapping.PricingUnit.Name) Then
                For Each res As Integer In gCatDB.FullMatch(gDatabaseMapping.PricingUnit.Name, {gDatabaseMapping.PricingUnit.ColumnKey}, {"key"}, {Zendelor.AddIn.DCAT.EDBSearchMode.cDBContains}, 0)
                    Dim Value As String = gCatDB.Select(gDatabaseMapping.PricingUnit.Name, gDatabaseMapping.PricingUnit.ColumnValue, res)
                    ' Stored values are parsed with invariant culture, so they must use a dot as
                    ' the decimal mark, and a non-numeric value makes Convert.ToDecimal throw.
                    ' Example: with tolerance 0.01, 100.005 matches a stored "100", since the
                    ' difference 0.005 is within it.
                    If System.Math.Abs(PricingUnitValue - Convert.ToDecimal(Value, System.Globalization.NumberFormatInfo.InvariantInfo)) <= Globals.SPAP.Config.gl_AllowedTolerance Then
                        Return True
                    End If
                Next
            Else
                If PricingUnitValue = 1 OrElse PricingUnitValue = 10 OrElse PricingUnitValue = 1000 Then
                    Return True
                End If
            End If
            Return False
        End Function
        ''' <summary>
        ''' Reads the newer one-rate-per-row tax table only. Returns True at the first row found for
        ''' the country code whose rate lies within tolerance; no rows or no close rate give False.
        ''' Example: TaxRate 19 and a stored "19.00" differ by 0, so the result is True.
        ''' </summary>
        Public Shared Function IsValidTaxRate(ByVal TaxRate As Decimal, ByVal CountryCode As String) As Boolean
            For Each res As Integer In gCatDB.FullMatch(gDatabaseMapping.TaxData.Name, {gDatabaseMapping.TaxData.ColumnCountryCode}, {CountryCode}, {Zendelor.AddIn.DCAT.EDBSearchMode.cDBContains}, 0)
                Dim Value As String = gCatDB.Select(gDatabaseMapping.TaxData.Name, gDatabaseMapping.TaxData.ColumnTax, res)
                If System.Math.Abs(TaxRate - Convert.ToDecimal(Value, System.Globalization.NumberFormatInfo.InvariantInfo)) <= Globals.SPAP.Config.gl_AllowedTolerance Then
                    Return True
                End If
            Next
            Return False
        End Function
    End Class

End Namespace
