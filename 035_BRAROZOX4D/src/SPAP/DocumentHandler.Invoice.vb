' Runs the field-extraction pipeline for an invoice document once recognition has completed, then
' post-processes the results it leaves in Result. A license check and cleanup come first, followed
' by an optional ZUGFeRD import. The isFoundCreditorDoSPAPSearches and zugferdImportPerformed
' flags then decide which searches run: receiver, creditor, document type, currency, dates,
' invoice and order numbers, table, footer amounts, payment target and training. After a custom
' event, a long tail of fix-ups normalises the Result fields: creditor alternatives, defaults,
' document type, small amounts, position table rows, sheet references, signs and an optional
' full-text XML export. Shared global state (Globals.SPAP, gSPCore, gBooster, gTraining) is read
' and written throughout, so the order of the steps matters.
Imports Zendelor.AddIn.DRID
Imports BRAROZO.X4D.SPAP
Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP
Partial Friend Class DocumentHandler

    ''' <summary>
    ''' Fills and corrects the fields of Result for SuperDoc in place and returns True when it runs
    ''' to the end. Later steps read values written by earlier ones, for example the creditor before
    ''' the VAT-id search, the service period from the date search, and the order number flag for
    ''' the placeholder row. CustomBoosterFunctions is not used in this body.
    ''' </summary>
    Friend Function OnComplete_Invoice(ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, ByVal Result As Zendelor.AddIn.DRID.RID, ByVal ctx_AccPay As Context_AccPay,
        Optional ByVal CustomBoosterFunctions As Object = Nothing) As Boolean

        'check license
        ctx_AccPay.CheckForValidLicenseAccPay()

        'Remove objects stored in doc model
        AccPayGlobals.gBooster.PatternClearStorageProperty(SuperDoc, AccPayGlobals.gMessageProperty)

        'Start Kontext_AccPay
        log_debug("OnComplete_Invoice", "--- Start Context_AccPay ---")

        ' Region Namen setzen
        CRegionTagManager.Regionname = Globals.SPAP.Config.gl_RegionNameMessages 'Meldungsregister
        'Search fields on page only
        gSPCore.SaveDocModelSPAPProperty(SuperDoc, "VisitedRegions", "", True)
        Globals.SPAP.VisitedRegions.Reset()
        Globals.SPAP.VisitedRegions.Add("ZZZZZZ")

        ' Vorbereitungen für spätere optionale Ansteuerung schon mit der direkt vom System
        ' aufgebauten RID! Nicht mit der "letzten"
        Dim f1 As Zendelor.AddIn.DRID.Field = Nothing

        ' CreditorMatches starts as Nothing. The same variable is passed to FindCreditor and then
        ' to Search4VatTaxTaxIdAndOwnTaxId, which links the two searches.
        Dim CreditorMatches As List(Of Zendelor.AddIn.DCore.SimpleMatch) = Nothing
        ' Records whether structured ZUGFeRD data was imported. Further down it turns off the
        ' table search, the footer amount search and the position order-number search.
        Dim zugferdImportPerformed As Boolean = False
        ' Acts as the master switch for nearly every search below. It starts True and is cleared
        ' only when a ZUGFeRD import succeeded and the config does not ask for the normal searches
        ' as well.
        Dim isFoundCreditorDoSPAPSearches As Boolean = True
        If Globals.SPAP.Config.gl_ZUGFeRD_Import_Activate Then

            ' Import runs only when it is switched on in the config. Its Boolean result is the
            ' only thing that sets zugferdImportPerformed.
            zugferdImportPerformed = SPAPZUGFeRD.ImportZUGFeRDDataToRID(SuperDoc, Result)
            ' When verification may be skipped for imported data, the messages field is marked
            ' with the HasZUGFeRD attribute. The attribute is overwritten if present and added
            ' otherwise, so it ends up holding "1" exactly once.
            If zugferdImportPerformed And Globals.SPAP.Config.gl_ZUGFeRD_Import_SkipVerify Then
                If Result.Regions.ItemExists(Globals.SPAP.Config.gl_RegionNameMessages) Then
                    Dim fldMsg As Zendelor.AddIn.DRID.Field = Result.Regions(Globals.SPAP.Config.gl_RegionNameMessages).ToField
                    If fldMsg.Attributes.ItemExists("BRAROZO.SPAP.HasZUGFeRD") Then
                        fldMsg.Attributes("BRAROZO.SPAP.HasZUGFeRD") = "1"
                    Else
                        fldMsg.Attributes.Add("BRAROZO.SPAP.HasZUGFeRD", "1")
                    End If
                End If
            End If
            ' Example: import activated, import succeeds and DoSPAPSearches is False, so
            ' isFoundCreditorDoSPAPSearches becomes False and every search gated on it below is
            ' skipped.
            If zugferdImportPerformed And Not Globals.SPAP.Config.gl_ZUGFeRD_Import_DoSPAPSearches Then
                isFoundCreditorDoSPAPSearches = False
            End If
        End If
        ' The document-level company code is loaded from the document model, with an empty
        ' default, before the receiver search uses it together with the batch company code.
        Globals.SPAP.Config.gl_doc_Companycode = gSPCore.LoadDocModelProperty(SuperDoc, "CompanyCode", "")
        ' Without a database there is nothing to look the receiver up in, so receiver finding is
        ' switched off. The call below still runs and depends on this flag.
        If Globals.SPAP.Config.gl_Databaseless Then
            gSPCore.FindReceiver = False
        End If
        If isFoundCreditorDoSPAPSearches Then
            gSPCore.FindReceiverOrCompanyCode(SuperDoc, Result, Globals.SPAP.Config.gl_batch_Companycode, Globals.SPAP.Config.gl_doc_Companycode)
        End If


        ' The dactylogram search runs only when training does not key on the creditor id, a
        ' reference field is named and that field is enabled, and the master search switch is on.
        If Globals.SPAP.Config.EnabledFields.Dactylogram.isEnabled Then

            If Not gTraining.CreditorIdIsUsed AndAlso _
                gTraining.referenceField <> "" AndAlso Globals.SPAP.Config.EnabledFields.IsEnabled(gTraining.referenceField) Then

                If isFoundCreditorDoSPAPSearches Then
                    ExecuteDactylogramSearch(SuperDoc, Result)
                End If
            End If
        End If


        'Creditor Lookup
        If Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled And isFoundCreditorDoSPAPSearches Then
            ' Creditor search comes before the VAT-id, currency and date searches that follow. The
            ' creditor-level table-search config is read right after it, ahead of every later
            ' TableSearchMode.GetMode check in this method.
            FindCreditor(SuperDoc, Result, CreditorMatches)
            Globals.SPAP.Config.TableSearchMode.ReadConfig_CreditorLevel(Result)
        End If

        ' The IBAN search runs in databaseless mode whether or not the ZUGFeRD flags allow the
        ' other searches.
        If Globals.SPAP.Config.gl_Databaseless Then
            ExecuteIBANSearch(SuperDoc, Result)
        End If

        ' Looks for the origin country through the VAT tax id and own tax id, using the creditor
        ' matches gathered above.
        If isFoundCreditorDoSPAPSearches Then
            'Ursprungsland über VatTaxttaxid/Owntaxid
            Search4VatTaxTaxIdAndOwnTaxId(SuperDoc, Result, CreditorMatches)
        End If
        'DocumentType
        If Globals.SPAP.Config.EnabledFields.DocumentType.isEnabled And isFoundCreditorDoSPAPSearches Then
            ExecuteDocTypeSearch(SuperDoc, Result)
        End If


        'Currency
        If Globals.SPAP.Config.EnabledFields.Currency1.isEnabled And isFoundCreditorDoSPAPSearches Then
            ExecuteCurrencySearch(SuperDoc, Result)
        End If

        'CountrySpecificCode
        If Globals.SPAP.Config.EnabledFields.CountrySpecificCode.isEnabled And isFoundCreditorDoSPAPSearches Then
            ExecuteCountrySpecificCodeSearch(SuperDoc, Result)
        End If

        'ScanDate
        If Globals.SPAP.Config.EnabledFields.ScanDate.isEnabled And isFoundCreditorDoSPAPSearches Then
            SetScanDate(SuperDoc, Result)
        End If


        'DocumentDate
        Dim fld_Serviceperiod As Zendelor.AddIn.DRID.Field = Nothing
        ' A fresh, empty RID is created just for the date search. fld_Serviceperiod is filled here
        ' and later handed to ExecuteServiceDateSearch, so this search has to run first.
        If Globals.SPAP.Config.EnabledFields.DocumentDate.isEnabled And isFoundCreditorDoSPAPSearches Then
            Dim DocumentDateRid As Zendelor.AddIn.DRID.RID = DXBooster.ObjectFactory.CreateRID
            SearchDocumentDate(SuperDoc, Result, DocumentDateRid, fld_Serviceperiod)
        End If

        'InvoiceNumber
        If Globals.SPAP.Config.EnabledFields.InvoiceNumber.isEnabled And isFoundCreditorDoSPAPSearches Then
            ExecuteInvoiceNumberSearch(SuperDoc, Result)
        End If

        ' Imported ZUGFeRD data already carries the positions, so the table search is skipped
        ' after an import and also when the table-search mode is off.
        If Not zugferdImportPerformed Then

            If Globals.SPAP.Config.TableSearchMode.GetMode <> SPAPTableSarchMode.Mode.TS_Off Then
                gSPAP.ExecuteTableSearch(SuperDoc, Result)
            End If
        End If

        ' If zugferd import was performed, do not search financial fields.
        If Not zugferdImportPerformed Then
            ' The footer search runs once if at least one of the five amount fields is enabled.
            ' Because the conditions use Or, all five are evaluated.
            With Globals.SPAP.Config.EnabledFields
                If ( _
                    .ValueOfGoods.isEnabled Or _
                    .Discount.isEnabled Or _
                    .ExtraCharges1.isEnabled Or _
                    .NetAmount1.isEnabled Or _
                    .GrossAmount.isEnabled _
                ) Then
                    ExecuteFooterSearch(SuperDoc, Result)
                End If
            End With
        End If

        ' order number retrieval given creditor
        If Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled AndAlso _
        Globals.SPAP.Config.EnabledFields.PosOrderNumber.isEnabled AndAlso _
        Not zugferdImportPerformed Then

            ' Search modes 1 and 2 look up position order numbers with a configured region
            ' template. Neither runs after a ZUGFeRD import or in databaseless mode.
            If Globals.SPAP.Config.gl_OrderNumberSearchMode = 1 OrElse _
            Globals.SPAP.Config.gl_OrderNumberSearchMode = 2 Then

                If Not Globals.SPAP.Config.gl_Databaseless Then

                    ' Ends up True only when no position row has text or alternatives in its
                    ' order-number field, so the template search runs only when the table search
                    ' found no order numbers at all. An empty table also leaves it True.
                    Dim positionsExist As Boolean = True
                    For Each drow As Zendelor.AddIn.DRID.Row In Result.Regions(AccPayGlobals.gFieldMapping.TableOfPositionData).ToTable.Rows
                        Dim f3 As Zendelor.AddIn.DRID.Field = _
                        drow.Regions(AccPayGlobals.gFieldMapping.PosOrderNumber).ToField

                        If f3.Value.Text <> "" Or f3.Alternatives.Count > 0 Then
                            positionsExist = False
                        End If
                    Next

                    Dim ordersOrdersSearchResult As Zendelor.AddIn.DCore.SearchResult
                    If positionsExist Then

                        ' Searches only if the configured template exists, and hands candidates to
                        ' the table finder only for a non-empty result, table-search mode TS_On
                        ' and the single-price group enabled.
                        If App.Config.CID.RegionTemplates.ItemExists( _
                        Globals.SPAP.Config.gl_SF2Conf_OrderNoMode1or2) Then

                            ordersOrdersSearchResult = _
                            App.Utilities.ExecuteSearch(SuperDoc, _
                            Globals.SPAP.Config.gl_SF2Conf_OrderNoMode1or2)

                            If Not ordersOrdersSearchResult Is Nothing AndAlso Not ordersOrdersSearchResult.IsEmpty Then
                                If Globals.SPAP.Config.TableSearchMode.GetMode = SPAPTableSarchMode.Mode.TS_On Then
                                    If Globals.SPAP.Config.EnabledFields.GroupPosSinglePrice.IsEnabled Then

                                        If Globals.SPAP.Config.gl_OrderNumberSearchMode = 2 AndAlso _
                                        Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then
                                            ' In mode 2, and only when creditor ids are enabled,
                                            ' the candidates are narrowed by the creditor id
                                            ' before they are propagated.
                                            FilterOrderNumberSearchResultByCreditorId(Result, ordersOrdersSearchResult)
                                        End If

                                        ' The table finder is a shared global created on first
                                        ' need and reused after that, so later calls within the
                                        ' same state see the same finder.
                                        If Globals.SPAP.TableFinder Is Nothing Then
                                            Globals.SPAP.TableFinder = Utils.Table.GetInitializedTableFinder(SuperDoc, Result)
                                        End If
                                        Globals.SPAP.TableFinder.PropagateCandidates( _
                                        AccPayGlobals.gFieldMapping.PosOrderNumber, ordersOrdersSearchResult)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' OrderNumber search
        If Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled And isFoundCreditorDoSPAPSearches Then
            ' Runs after the position order-number handling, so any order numbers propagated into
            ' the table above already exist when it runs.
            ExecuteOrderNumberSearch(SuperDoc, Result)
        End If

        ' End Kontext_AccPay
        log_debug("OnComplete_Invoice", "--- Context_AccPay done ---")

        'joining of valuta
        If Globals.SPAP.Config.EnabledFields.GroupPaymentTarget.IsEnabled And isFoundCreditorDoSPAPSearches Then

            ' The payment-target search needs the XValuta helper. When that helper is Nothing the
            ' step is skipped without a message. Errors() is called after FindValuta.
            If gDBooster.XValuta IsNot Nothing Then
                gDBooster.XValuta.FindValuta(SuperDoc, Result)
                gDBooster.XValuta.Errors()
            End If
        End If

        If Globals.SPAP.Config.EnabledFields.ServiceDate.isEnabled And isFoundCreditorDoSPAPSearches Then
            ' Each database-backed date search first checks that its configured table and key
            ' column exist. If not, it logs an error and leaves the field untouched.
            If tStammColumnExists(gDatabaseMapping.Servicedate.Name, gDatabaseMapping.Servicedate.ColumnKey) Then
                ExecuteServiceDateSearch(SuperDoc, Result, fld_Serviceperiod)
            Else
                log_error("OnComplete_Invoice", "Jalnevo database table cxkServiceDate not found or invalid")
            End If
        End If

        'DueDate Search
        If Globals.SPAP.Config.EnabledFields.DueDate.isEnabled And isFoundCreditorDoSPAPSearches Then
            If tStammColumnExists(gDatabaseMapping.DueDate.Name, gDatabaseMapping.DueDate.ColumnKey) Then
                ExecuteDueDateSearch(SuperDoc, Result)
            Else
                log_error("OnComplete_Invoice", "Jalnevo database table cxkDueDate not found or invalid")
            End If
        End If

        ' execute training and x-booster functions
        If gTraining.isEnabled And isFoundCreditorDoSPAPSearches Then
            ' Control Training existence for page by RecogAreas
            gTraining.ReloadTrainings(SuperDoc, Result, gTraining.referenceField, Zendelor.AddIn.DContext.Context.ETrainingReloadMode.e_trm_RespectRecogAreas)

            If Globals.SPAP.Config.gl_XBoosterExecution Then
                gBooster.int_ExecuteBooster(SuperDoc, Result, gTraining.referenceField, False, True, True)
            End If 'AP_Settings.gl_XBoosterExecution
        End If

        ' customization point for enduser projects implementing a custom onComplete_Invoice function
        Globals.SPAP.FireCustomOnCompleteAfterExtractionEvent(SuperDoc, Result)

        'New Creditor output
        If Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled Then
            ' When expanding is enabled, each creditor alternative's text gets the catalog name,
            ' city and country code added to it, so the alternatives can be told apart.
            If Globals.SPAP.Config.gl_ExpandCreditorAlternatives Then

                'Use for alternatives instead of found text
                Dim hasCatalogData As New List(Of String)
                ' These three columns make up both the text added to an alternative and the key
                ' used to detect duplicates.
                Dim CatalogDBColumns As String() = {gDatabaseMapping.CreditorData.ColumnName, gDatabaseMapping.CreditorData.ColumnCity, gDatabaseMapping.CreditorData.ColumnCountryCode}

                Dim catSeperator As String = " # "
                Dim f_creditor As Zendelor.AddIn.DRID.Field = Result.Regions(gFieldMapping.CreditorId).ToField
                ' This is the company code already in Result. An empty value accepts creditors
                ' from every company code.
                Dim creditorCompanyCode As String = Utils.Result.GetFieldValue(Result, gFieldMapping.CompanyCode)

                For Each alt As Zendelor.AddIn.DRID.Value In f_creditor.Alternatives

                    'Get all companycodes
                    Dim creditorTableName As String = gDatabaseMapping.CreditorData.Name

                    Dim matchingCreditorIds As Integer() = Nothing
                    If Globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros Then
                        ' The config decides between the two lookups, one named for accepting
                        ' leading zeros and one for ignoring them. The result is the list of
                        ' matching row ids in the creditor table for this alternative's text.
                        matchingCreditorIds = gBooster.FullMatchWithLeadingZeros(creditorTableName, gDatabaseMapping.CreditorData.ColumnId, alt.Text)
                    Else
                        matchingCreditorIds = gBooster.FullMatchIgnoreLeadingZeros(creditorTableName, gDatabaseMapping.CreditorData.ColumnId, alt.Text)
                    End If
                    For Each foundId As Integer In matchingCreditorIds
                        Dim creditorId As String = gBooster.SelectRow(creditorTableName, gDatabaseMapping.CreditorData.ColumnId, foundId)
                        Dim altCompCode As String = gBooster.SelectRow(creditorTableName, gDatabaseMapping.CreditorData.ColumnCompanyCode, foundId)
                        ' A row counts when it has no company code, matches the document's company
                        ' code, or the document has none. For example, a document code of 1000
                        ' accepts rows with 1000 or with an empty code, and rejects a row with
                        ' 2000.
                        If altCompCode = "" Or creditorCompanyCode = altCompCode Or _
                           creditorCompanyCode = "" Then

                            ' The qualifier joins the id with the name, city and country code. The
                            ' first row producing a given qualifier extends the text, and later
                            ' rows with the same qualifier are skipped.
                            Dim altCreditorQualifier As String = creditorId
                            For Each column As String In CatalogDBColumns
                                altCreditorQualifier &= gCatDB.Select(creditorTableName, column, foundId)
                            Next

                            If Not hasCatalogData.Contains(altCreditorQualifier) Then
                                hasCatalogData.Add(altCreditorQualifier)
                                For Each column As String In CatalogDBColumns
                                    ' Each column is added with " # " before it. For example,
                                    ' alternative "100" becomes "100 # Name # City # CC". The
                                    ' alternative already holds the added text if a second,
                                    ' different row also matches it.
                                    alt.Text &= catSeperator & gBooster.SelectRow(creditorTableName, column, foundId)
                                Next
                            End If
                        End If
                    Next
                Next

            End If
        End If


        ' Position rows are thrown away when the table-search mode is not TS_On or there is no
        ' valid line-item license. Comparison binds tighter than Not, so this reads as Not (mode =
        ' TS_On) Or Not licensed.
        If Not Globals.SPAP.Config.TableSearchMode.GetMode = SPAPTableSarchMode.Mode.TS_On Or Not Globals.SPAP.ValidLicenseLineItems Then
            If Result.Regions.ItemExists(gFieldMapping.TableOfPositionData) Then
                Dim tabPos As Zendelor.AddIn.DRID.Table = Result.Regions(gFieldMapping.TableOfPositionData).ToTable
                If tabPos.Rows.Count > 0 Then
                    tabPos.Rows.Clear()
                End If
            End If
        End If

        'OnlyVatIdCheck
        If Globals.SPAP.Config.gl_OnlyVatIdCheck Then
            ' With only the VAT-id check on, the creditor tax id value is cleared, leaving its
            ' alternatives in place.
            If gSPCore.Result_GetRegion(Result, gFieldMapping.CreditorTaxId, f1) Then
                f1.Value.Clear()
            End If
        End If

        'Check Currency
        If gSPCore.Result_GetRegion(Result, gFieldMapping.Currency1, f1) And isFoundCreditorDoSPAPSearches Then
            ' The default currency is written only when the field has neither a value nor any
            ' alternatives, so a choice offered to the user is never replaced.
            If Len(f1.Value.Text) = 0 Then
                If f1.Alternatives.Count = 0 Then
                    f1.Value.Text = Globals.SPAP.Config.gl_Default_Currency
                End If
            End If
        End If

        'Decvisionless 
        If gSPCore.Result_GetRegion(Result, gFieldMapping.DocId, f1) Then
            ' The document id field always takes the document's own id, replacing any extracted
            ' text.
            f1.Value.Text = SuperDoc.Id
        End If

        'Dokumenttyp_Default richtig setzen
        'SAP_FIBU/Project = PPP 
        If gSPCore.Result_GetRegion(Result, gFieldMapping.SAP_Project, f1) Then
            ' These SAP fields get fixed literal values whenever they exist in Result.
            f1.Value.Text = "PPP"
        End If

        'SAP_FIBU/SysId = NN1 
        If gSPCore.Result_GetRegion(Result, gFieldMapping.SAP_SysId, f1) Then
            f1.Value.Text = "NN1"
        End If

        'SAP_FIBU/R3Client = RR1
        If gSPCore.Result_GetRegion(Result, gFieldMapping.SAP_R3Client, f1) Then
            f1.Value.Text = "RR1"
        End If

        'SAP_FIBU/LockIndikator = N
        If gSPCore.Result_GetRegion(Result, gFieldMapping.LockIndicator, f1) Then
            f1.Value.Text = "N"
        End If

        Dim bool_barcode As Boolean
        'Barcode
        If gSPCore.Result_GetRegion(Result, gFieldMapping.Barcode, f1) Then
            ' The barcode value's box is set to fixed coordinates before its text may be replaced
            ' by the one stored in the document model.
            f1.Value.BoundingBox.Left = 0
            f1.Value.BoundingBox.Top = 0
            f1.Value.BoundingBox.Right = 0
            f1.Value.BoundingBox.Bottom = 1



            ' A non-empty Barcode property in the document model takes priority over the
            ' recognised barcode text.
            Dim strordnungskriterium As String = gSPCore.LoadDocModelProperty(SuperDoc, "Barcode", "")
            If strordnungskriterium <> "" Then
                f1.Value.Text = strordnungskriterium
            End If

            ' Len returns the length, which VB treats as True when it is not zero, so splitting
            ' and the split check run only for non-empty barcode text.
            If Len(f1.Value.Text) Then
                'Gefundenen barcode split an alternatives
                Globals.SPAP.PageHandler.SplitBarcodesToAlternatives(f1)
            End If

            If Len(f1.Value.Text) Then
                Globals.SPAP.PageHandler.ContainsBarcode2Split(f1, bool_barcode)
            End If
        End If

        'DocumentDate
        If Globals.SPAP.Config.gl_RechnungsdatumSetzenWennLeer And isFoundCreditorDoSPAPSearches Then
            ' When enabled, an empty document date is set to today's date. This happens after the
            ' date search, so only a missing result is replaced.
            If gSPCore.Result_GetRegion(Result, gFieldMapping.DocumentDate, f1) Then
                If f1.Value.Text = "" Then
                    f1.Value.Text = CoreApplication.Utilities.DateFromVariant(Now) 'tages datum
                End If
            End If
        End If

        'Dokumenttyp
        If gSPCore.Result_GetRegion(Result, gFieldMapping.DocumentType, f1) Then

            ' An empty document type with more than one alternative is settled by counting how
            ' many alternatives fall in the RMB/ROB group and how many fall in the GMB/GOB group.
            ' Both the fixed codes and their configured equivalents count.
            If f1.Value.Text = "" AndAlso f1.Alternatives.Count > 1 Then
                Dim rob As Integer = 0
                Dim gob As Integer = 0
                Dim altRegion As Zendelor.AddIn.DRID.Value = Nothing

                For Each alt As Zendelor.AddIn.DRID.Value In f1.Alternatives
                    ' altRegion ends up as the topmost alternative, the one with the smallest Top,
                    ' among all alternatives, whether or not it belongs to a group. Its box and
                    ' sheet become the field's position.
                    If altRegion Is Nothing Then
                        altRegion = alt
                    ElseIf alt.BoundingBox.Top < altRegion.BoundingBox.Top Then
                        altRegion = alt
                    End If
                    If alt.Text = "RMB" OrElse alt.Text = "ROB" OrElse _
                       alt.Text = Globals.SPAP.Config.gl_Invoice_RMB OrElse _
                       alt.Text = Globals.SPAP.Config.gl_Invoice_ROB Then

                        rob += 1
                    ElseIf alt.Text = "GMB" OrElse alt.Text = "GOB" OrElse _
                           alt.Text = Globals.SPAP.Config.gl_Invoice_GMB OrElse _
                           alt.Text = Globals.SPAP.Config.gl_Invoice_GOB Then

                        gob += 1
                    End If
                Next

                ' A value is set only when just one group appears. For example, two ROB and zero
                ' GMB alternatives give the configured ROB value. When both groups are present or
                ' neither is, the field stays empty.
                If rob > 0 AndAlso gob = 0 Then
                    f1.Value.Text = Globals.SPAP.Config.gl_Invoice_ROB
                    f1.BoundingBox.Assign(altRegion.BoundingBox)
                    f1.SetSheetRef(altRegion.SheetIndex, altRegion.SheetSide)
                ElseIf rob = 0 AndAlso gob > 0 Then
                    f1.Value.Text = Globals.SPAP.Config.gl_Invoice_GOB
                    f1.BoundingBox.Assign(altRegion.BoundingBox)
                    f1.SetSheetRef(altRegion.SheetIndex, altRegion.SheetSide)
                End If
            End If

            '####################################
            'DocType normalization
            '####################################
            Dim AryDocType() As Integer = gBooster.FullMatch(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnValue, f1.Value.Text, 1, 100)

            ' UBound of an empty array is -1, which is what the < 0 and >= 0 tests rely on.
            If UBound(AryDocType) < 0 Then
                AryDocType = gBooster.FullMatch(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnKey, f1.Value.Text, 2, 100)

                If UBound(AryDocType) >= 0 Then
                    f1.Value.Text = gCatDB.Select(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnValue, AryDocType(0))

                End If
            End If

        End If

        Dim bool_Orderno As Boolean
        Dim f2 As Zendelor.AddIn.DRID.Field = Nothing
        Dim tab3 As Zendelor.AddIn.DRID.Table = Nothing
        ' bool_Orderno becomes True when the header has an order number or any position row has
        ' one. The document-type change below and the placeholder-row rule further down both use
        ' it.
        bool_Orderno = False
        Dim cur_row As Zendelor.AddIn.DRID.Row
        If gSPCore.Result_GetRegion(Result, gFieldMapping.DocumentType, f1) AndAlso gSPCore.Result_GetRegion(Result, gFieldMapping.OrderNumber, f2) Then

            'Bestellung
            If f2.Value.Text <> "" Then
                bool_Orderno = True
            Else
                If Result.Regions.ItemExists(gFieldMapping.TableOfPositionData) Then
                    tab3 = Result.Regions(gFieldMapping.TableOfPositionData).ToTable
                    ' The scan stops at the first non-empty position order number. It also stops
                    ' at the first row that has no order-number region.
                    For Each cur_row In tab3.Rows
                        If cur_row.Regions.ItemExists(gFieldMapping.PosOrderNumber) Then
                            f2 = cur_row.Regions(gFieldMapping.PosOrderNumber).ToField
                            If f2.Value.Text <> "" Then
                                bool_Orderno = True
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                    Next
                End If
            End If

            ' The MB-to-OB rename runs only when all four configured codes equal their fixed
            ' defaults. For example, "RMB" with an order number becomes "ROB", because the last
            ' two characters are replaced.
            If Globals.SPAP.Config.gl_Invoice_RMB = "RMB" And Globals.SPAP.Config.gl_Invoice_ROB = "ROB" And Globals.SPAP.Config.gl_Invoice_GMB = "GMB" And Globals.SPAP.Config.gl_Invoice_GOB = "GOB" Then
                If LCase(Right(f1.Value.Text, 2)) = "mb" And bool_Orderno = True Then
                    f1.Value.Text = Left(f1.Value.Text, Len(f1.Value.Text) - 2) & "OB"
                End If
            End If
        End If

        ' Document-type changes made after completion run here, after the MB/OB rewrite, so they
        ' see the normalised type.
        BRAROZO.X4D.SPAP.Utils.Document.ChangeDocTypeAfterOnComplete(Result)

        'Spezielle Summenfinder
        If Globals.SPAP.Config.gl_UseSmallAmountFinder And Globals.SPAP.Config.EnabledFields.GrossAmount.isEnabled Then
            If isFoundCreditorDoSPAPSearches Then
                If gSPCore.Result_GetRegion(Result, gFieldMapping.NetAmount1, f1) And gSPCore.Result_GetRegion(Result, gFieldMapping.GrossAmount, f2) Then
                    If f1.Value.Text = f2.Value.Text Then
                        ' When net and gross have the same text and the same box, both were read
                        ' from the same spot, so the gross value is cleared and the small-amount
                        ' finder gets a chance to fill it.
                        If f1.BoundingBox.Bottom = f2.BoundingBox.Bottom And f1.BoundingBox.Top = f2.BoundingBox.Top And f1.BoundingBox.Left = f2.BoundingBox.Left And f1.BoundingBox.Right = f2.BoundingBox.Right Then
                            f2.Value.Clear()
                        End If
                    End If
                End If

                ' The small-amount finder acts only when gross is empty, whether it was never
                ' found or was cleared just above.
                Dim fldGrossAmount As Zendelor.AddIn.DRID.Field = Result.Regions(gFieldMapping.GrossAmount).ToField()
                If fldGrossAmount.Value.Text = "" Then
                    Dim isZeroTaxRate As Boolean = False
                    ' With the zero-rate check on, the finder runs only if one of the creditor's
                    ' tax rates is zero. With the check off, it always runs.
                    If Globals.SPAP.Config.gl_SmallAmountCheckForZeroRate Then
                        Dim taxCreditorId As String = String.Empty
                        Dim taxCompanyCode As String = String.Empty
                        Dim taxSalesTaxId As String = String.Empty
                        ' Result_GetRegion may leave f1 Nothing, which is why each read is
                        ' guarded. The stored id, company code and sales-tax id select the tax
                        ' rates.
                        gSPCore.Result_GetRegion(Result, gFieldMapping.CreditorId, f1)
                        If f1 IsNot Nothing Then
                            taxCreditorId = f1.Value.Text
                        End If
                        gSPCore.Result_GetRegion(Result, gFieldMapping.CompanyCode, f1)
                        If f1 IsNot Nothing Then
                            taxCompanyCode = f1.Value.Text
                        End If
                        gSPCore.Result_GetRegion(Result, gFieldMapping.CreditorSalesTaxId, f1)
                        If f1 IsNot Nothing Then
                            taxSalesTaxId = f1.Value.Text
                        End If
                        Dim taxRates As String()
                        ' The default country "US", compared without regard to case, reads debtor
                        ' tax rates. Every other country reads creditor tax rates, which also use
                        ' the sales-tax id.
                        If Globals.SPAP.Config.gl_Default_Country.ToUpper() <> "US" Then
                            taxRates = Utils.Document.GetCreditorTaxRates(taxCreditorId, taxCompanyCode, taxSalesTaxId, True, True)
                        Else
                            taxRates = Utils.Document.GetDebtorTaxRates(taxCreditorId, taxCompanyCode, True, True)
                        End If
                        For Each taxRate As String In taxRates
                            ' Rates are parsed with the invariant culture, so "0.00" and "0" both
                            ' count as zero, while a rate such as "19" does not.
                            If CDbl(Convert.ToDecimal(taxRate, System.Globalization.NumberFormatInfo.InvariantInfo)) = 0 Then
                                isZeroTaxRate = True
                                Exit For
                            End If
                        Next
                    Else
                        isZeroTaxRate = True
                    End If

                    If isZeroTaxRate Then
                        Dim matchSum As Zendelor.AddIn.DRID.Field

                        ' Searches the document for an amount bounded by the configured maximum.
                        ' The round trip through VariantFromAmount and AmountFromVariant rewrites
                        ' the text in the application's amount format.
                        matchSum = AccPayGlobals.gBooster.SearchForAmounts(SuperDoc, Result, Globals.SPAP.Config.gl_SmallAmountFinderMaxAmount)
                        fldGrossAmount.Value.AssignEx(matchSum.Value)
                        fldGrossAmount.Value.Text = App.Utilities.AmountFromVariant(App.Utilities.VariantFromAmount(fldGrossAmount.Value.Text))

                        ' this code deletes information gained by executing fields hierarchy
                        Dim RIDKeyList() As String = {gFieldMapping.Discount, gFieldMapping.ExtraCharges1, gFieldMapping.ExtraCharges2, gFieldMapping.ExtraCharges3, gFieldMapping.NetAmount2, gFieldMapping.TaxAmount1, gFieldMapping.TaxAmount2, gFieldMapping.TaxRate1, gFieldMapping.TaxRate2, gFieldMapping.NetAmount3, gFieldMapping.TaxAmount3, gFieldMapping.TaxRate3, gFieldMapping.NetAmount4, gFieldMapping.TaxAmount4, gFieldMapping.TaxRate4}

                        For Each defaultWert As String In RIDKeyList
                            If defaultWert <> "" Then
                                If Result.Regions.ItemExists(defaultWert) Then
                                    matchSum = Result.Regions(defaultWert).ToField()
                                    matchSum.Clear()
                                    matchSum.Value.Text = ""
                                End If

                            End If
                        Next

                        ' TaxAmount1 is set to a formatted zero, so gross equals net plus a zero
                        ' tax.
                        If Globals.SPAP.Config.EnabledFields.TaxAmount1.isEnabled Then
                            Result.Regions(gFieldMapping.TaxAmount1).ToField.Value.Text = App.Utilities.AmountFromVariant(0)
                        End If

                        ' Net amount 1 and the value of goods both take the gross value and its
                        ' position, formatted the same way, giving net = gross.
                        Dim amountKeyList() As String = {gFieldMapping.NetAmount1, gFieldMapping.ValueOfGoods}

                        For Each defaultWert As String In amountKeyList
                            If defaultWert <> "" Then
                                If Result.Regions.ItemExists(defaultWert) Then
                                    matchSum = Result.Regions(defaultWert).ToField
                                    matchSum.Value.AssignEx(fldGrossAmount.Value)
                                    matchSum.Value.Text = App.Utilities.AmountFromVariant(App.Utilities.VariantFromAmount(fldGrossAmount.Value.Text))
                                End If
                            End If
                        Next
                    End If 'SmallAmountFinder
                End If

            End If

        End If

        If Globals.SPAP.Config.TableSearchMode.GetMode = SPAPTableSarchMode.Mode.TS_On And isFoundCreditorDoSPAPSearches Then
            'Leer zeile
            If bool_Orderno = True And Globals.SPAP.Config.gl_AllowEmptyTableIfOrderRef = False Or bool_Orderno = False And Globals.SPAP.Config.gl_AllowEmptyTableWithoutOrderRef = False Then

                If gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, tab3) Then
                    ' Only an empty table gets a placeholder. It takes the default unit and a
                    ' total equal to the value of goods, including that field's box and sheet.
                    If tab3.Rows.Count = 0 Then
                        Dim placeholderRow As Zendelor.AddIn.DRID.Row
                        placeholderRow = tab3.Rows.Create(-1)

                        If placeholderRow.Regions.ItemExists(gFieldMapping.PosQuantityUnit) Then
                            placeholderRow.Regions(gFieldMapping.PosQuantityUnit).ToField.Value.Text = Globals.SPAP.Config.gl_Default_PosQuantityUnit
                        End If

                        If placeholderRow.Regions.ItemExists(gFieldMapping.PosTotalNetAmount) Then
                            f1 = placeholderRow.Regions(gFieldMapping.PosTotalNetAmount).ToField()
                            If gSPCore.Result_GetRegion(Result, gFieldMapping.ValueOfGoods, f2) Then
                                f1.Value.Text = f2.Value.Text
                                f1.BoundingBox.Assign(f2.BoundingBox)
                                f1.SheetIndex = f2.SheetIndex
                                f1.SheetSide = f2.SheetSide
                            End If
                        End If

                        ' Without an order reference, the placeholder also gets quantity "1" and a
                        ' single price equal to the value of goods, so quantity times price equals
                        ' the total.
                        If bool_Orderno = False Then
                            If placeholderRow.Regions.ItemExists(gFieldMapping.PosQuantity) Then
                                placeholderRow.Regions(gFieldMapping.PosQuantity).ToField.Value.Text = "1"
                            End If
                            If placeholderRow.Regions.ItemExists(gFieldMapping.PosSinglePrice) Then
                                f1 = placeholderRow.Regions(gFieldMapping.PosSinglePrice).ToField()
                                If gSPCore.Result_GetRegion(Result, gFieldMapping.ValueOfGoods, f2) Then
                                    f1.Value.Text = f2.Value.Text
                                    f1.BoundingBox.Assign(f2.BoundingBox)
                                    f1.SheetIndex = f2.SheetIndex
                                    f1.SheetSide = f2.SheetSide
                                End If
                            End If

                        End If


                    End If
                End If
            End If

            'discount und singlep  0 leurschen
            If gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, tab3) Then
                ' Removal uses a manual index instead of For Each because rows are removed while
                ' looping.
                Dim i As Integer = 0

                While i < tab3.Rows.Count

                    cur_row = tab3.Rows.Item(i)
                    ' i moves past the current row before the checks. On removal it steps back and
                    ' removes at that index, so the row that shifts into place is read next. For
                    ' rows [A,B,C] with B removed, the loop reads A, B, then C at index 1.
                    i += 1
                    'discount Streichen
                    If cur_row.Regions.ItemExists(gFieldMapping.PosDiscountRate) Then
                        f1 = cur_row.Regions(gFieldMapping.PosDiscountRate).ToField
                        ' Only the exact text "0.00" counts as zero here. A zero written as "0" or
                        ' "0,00" is left alone.
                        If f1.Value.Text = "0.00" Then
                            f1.Value.Text = ""
                        End If
                    End If

                    'remove empty lines in table
                    If cur_row.Regions.ItemExists(gFieldMapping.PosSinglePrice) Then
                        f1 = cur_row.Regions(gFieldMapping.PosSinglePrice).ToField
                        ' A row is deleted only when both single price and total net are "0.00"
                        ' and both regions exist.
                        If f1.Value.Text = "0.00" Then
                            If cur_row.Regions.ItemExists(gFieldMapping.PosTotalNetAmount) Then
                                f2 = cur_row.Regions(gFieldMapping.PosTotalNetAmount).ToField
                                If f2.Value.Text = "0.00" Then
                                    i -= 1
                                    tab3.Rows.Remove(i)
                                End If
                            End If
                        End If
                    End If
                End While


            End If

            'copy sheet number to all cells in an empty line

            If gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, tab3) Then
                For Each cur_row In tab3.Rows

                    Dim SheetIndex As Integer
                    Dim SheetSide As Integer

                    ' A row with a known box gives its own sheet. Otherwise the first cell with a
                    ' non-empty box gives it, and -1 means none was found, so that row is left
                    ' unchanged.
                    If Not cur_row.BoundingBox.IsEmpty Then
                        'row has a known position
                        SheetIndex = cur_row.SheetIndex
                        SheetSide = cur_row.SheetSide
                    Else
                        'row position is unknown, so try to get it from the fields in the row
                        SheetIndex = -1
                        SheetSide = -1
                        For Each region As Zendelor.AddIn.DRID.Region In cur_row.Regions

                            If Not region.BoundingBox.IsEmpty Then
                                f1 = region.ToField
                                SheetIndex = f1.SheetIndex
                                SheetSide = f1.SheetSide
                                Exit For
                            End If
                        Next
                    End If

                    If SheetIndex > -1 Then
                        'copy sheet reference to every field that has unknown sheet ref
                        For Each cellRegion As Zendelor.AddIn.DRID.Region In cur_row.Regions
                            ' Only cells with an empty box get the sheet reference. Cells with a
                            ' position keep their own.
                            If cellRegion.BoundingBox.IsEmpty Then
                                f1 = cellRegion.ToField
                                f1.SheetIndex = SheetIndex
                                f1.SheetSide = SheetSide
                            End If
                        Next

                    End If

                Next
            End If

            'Einheitsetzen
            If gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, tab3) Then

                For Each cur_row In tab3.Rows
                    If cur_row.Regions.ItemExists(gFieldMapping.PosQuantityUnit) Then
                        f1 = cur_row.Regions(gFieldMapping.PosQuantityUnit).ToField

                        ' Empty units are filled with the configured default. This also covers the
                        ' placeholder row when that has no unit region.
                        If f1.Value.Text = "" Then
                            f1.Value.Text = Globals.SPAP.Config.gl_Default_PosQuantityUnit 'Default PCE.x wird geschrieben
                        End If
                    End If
                Next
            End If

            If gSPCore.Result_GetRegion(Result, gFieldMapping.OrderNumber, f1) Then

                ' An empty header order number is taken from the positions, but only when every
                ' non-empty position order number is the same. Rows "A1", "", "A1" give A1, while
                ' "A1", "B2" give nothing.
                If f1.Value.Text = "" Then


                    ' bOrderNumberKnown starts False. It turns True at the first non-empty value
                    ' and False again at the first value that differs from it.
                    Dim bOrderNumberKnown As Boolean
                    If gSPCore.Result_GetRegion(Result, gFieldMapping.TableOfPositionData, tab3) Then

                        Dim pos_fld_orderno As Zendelor.AddIn.DRID.Field = Nothing
                        Dim bFirst As Boolean = False

                        For Each cur_row In tab3.Rows
                            If cur_row.Regions.ItemExists(gFieldMapping.PosOrderNumber) Then
                                f2 = cur_row.Regions(gFieldMapping.PosOrderNumber).ToField

                                If f2.Value.Text <> "" Then
                                    If Not bFirst Then
                                        pos_fld_orderno = f2
                                        bFirst = True
                                        bOrderNumberKnown = True
                                    ElseIf (pos_fld_orderno.Value.Text <> f2.Value.Text) Then
                                        bOrderNumberKnown = False
                                        Exit For
                                    End If
                                End If
                            End If

                        Next cur_row

                        If bFirst = True Then
                            If bOrderNumberKnown = True Then
                                'orderno übernehmen


                                f1.AssignEx(pos_fld_orderno)
                            End If
                        End If

                    End If
                End If
            End If
        End If

        ' Marks the current document state as having had its training existence asked, after all
        ' training and booster steps above.
        Globals.SPAP.CurrentDocState.TrainingExists_Asked = True

        ' When amounts carry no signs, every minus is stripped from discount and extra charges,
        ' for example "-12.50" becomes "12.50".
        If Not Globals.SPAP.Config.gl_UseSignsInAmounts Then
            If gSPCore.Result_GetRegion(Result, gFieldMapping.Discount, f1) Then
                f1.Value.Text = f1.Value.Text.Replace("-", "")
            End If
            If gSPCore.Result_GetRegion(Result, gFieldMapping.ExtraCharges1, f1) Then
                f1.Value.Text = f1.Value.Text.Replace("-", "")
            End If
            If gSPCore.Result_GetRegion(Result, gFieldMapping.ExtraCharges2, f1) Then
                f1.Value.Text = f1.Value.Text.Replace("-", "")
            End If
            If gSPCore.Result_GetRegion(Result, gFieldMapping.ExtraCharges3, f1) Then
                f1.Value.Text = f1.Value.Text.Replace("-", "")
            End If
        End If

        'Export fulltext
        If App.Name = "AnalyzeOEM" AndAlso Globals.SPAP.Config.gl_ExportFulltext AndAlso Result.Regions.ItemExists(gFieldMapping.ExportFullText) Then
            Dim fldFullText As Zendelor.AddIn.DRID.Field = Result.Regions(gFieldMapping.ExportFullText).ToField()
            Dim fullTextGraph As Zendelor.AddIn.LibDGraph2.DGraph = DXBooster.ObjectFactory.CreateDGraph()
            Dim fullTextNode As Zendelor.AddIn.LibDGraph2.DNode = fullTextGraph.CreateChild("FULLTEXT", True)
            Dim pageNo As Integer = 0
            Dim page As Zendelor.AddIn.DCore.SuperDoc
            Dim pageNode As Zendelor.AddIn.LibDGraph2.DNode
            Dim pageFields As Zendelor.AddIn.DRID.Field
            Dim pageValue As Zendelor.AddIn.DRID.Value
            Dim valueNode As Zendelor.AddIn.LibDGraph2.DNode
            Dim rectText As String

            For Each page In SuperDoc.Children
                ' Deleted pages and separators get no PAGE node but still advance pageNo, so each
                ' PAGE_n number follows the child's position in SuperDoc.Children.
                If Not page.State = Zendelor.AddIn.DCore.EDocState.e_ds_Deleted And Not page.Kind = Zendelor.AddIn.DCore.EDocKind.e_dk_Separator Then
                    pageNode = fullTextNode.CreateChild("PAGE_" & pageNo, True)
                    ' Text is peeked from a 0,0 to 10000,10000 rectangle of the page. Each
                    ' alternative becomes one VALUE node with its left, top, right and bottom in
                    ' RECT/R and its text in TEXT.
                    pageFields = AccPayGlobals.gBooster.PeekFields(SuperDoc, page.Index, Zendelor.AddIn.DCID.ERegionType.e_rt_Text, 0, 0, 10000, 10000, " ", False, False, Nothing)
                    If pageFields IsNot Nothing Then
                        If pageFields.Alternatives.Count > 0 Then
                            For Each pageValue In pageFields.Alternatives
                                valueNode = pageNode.CreateChild("VALUE", False)
                                rectText = pageValue.BoundingBox.Left & "," & pageValue.BoundingBox.Top & "," & pageValue.BoundingBox.Right & "," & pageValue.BoundingBox.Bottom
                                valueNode.CreateChild("RECT", False).CreateChild("R", False).SetValueString(rectText)
                                valueNode.CreateChild("TEXT", False).SetValueString(pageValue.Text)
                            Next
                        End If
                    End If
                Else
                    log_debug("dt_InvoiceWithPositions_OnComplete", "skip deleted page " & page.Index)
                End If
                pageNo += 1
            Next

            fullTextGraph.WriteFormattedXML = True
            ' The graph is saved as formatted XML bytes, and their UTF-8 text becomes the export
            ' field's value.
            Dim xmlBuffer As Byte() = fullTextGraph.SaveToXMLBuffer()
            fldFullText.Value.Text = App.Utilities.UTF8ToString(xmlBuffer)
        End If

        log_debug("OnComplete_Invoice", "End")
        ' No path in this method returns False, so every run that reaches the end reports True.
        Return True

    End Function

End Class
End Namespace
