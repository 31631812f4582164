' Pulls the ZUGFeRD invoice XML stored in the first page's FDocText buffer and copies its header,
' party, date, currency, total and line-item values into the fields and position table of a RID
' result. ImportZUGFeRDDataToRID is the only public entry point. It loads the XML into one
' XMLHandler and passes that same handler to each Read step in turn. The handler keeps a single
' selected element, which every step moves with selectChildElement, selectParentElement and
' selectNextSibling. For that reason each Read step first selects the root, and any step that
' walks siblings must climb back to the parent afterwards. Outside the addressee and
' position-table steps, a value reaches the result only when its mapping name is non-empty, the
' field is enabled in the SPAP configuration and the region exists; creditor, addressee and
' document-type lookups go through catalogue tables in gCatDB.
#Region "Imports directives"

Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports System.Linq
Imports System.Collections.Generic
Imports System.Globalization
Imports Zendelor.AddIn.DCAT

#End Region ' Imports directives

Namespace SPAP
''' <summary>
''' Holds only shared members and no instance state. All state between the steps lives in the
''' XMLHandler's selected element and in the RID being filled.
''' </summary>
Friend Class SPAPZUGFeRD
    ''' <summary>
    ''' Returns True once the XML was parsed and every Read step ran, whether or not any field was
    ''' actually filled. Every other path returns False. A null argument, or a document without a
    ''' usable first child page, returns False without logging; the later failures are logged first.
    ''' </summary>
    Public Shared Function ImportZUGFeRDDataToRID(ByVal DocSuperDoc As SuperDoc, ByVal Result As RID) As Boolean
        If DocSuperDoc Is Nothing OrElse Result Is Nothing Then
            Return False
        End If

        ' Only the first child page is consulted for the ZUGFeRD buffer, not the document itself
        ' or any later page.
        If DocSuperDoc.Children.Count = 0 OrElse DocSuperDoc.Children(0) Is Nothing Then
            Return False
        End If

        Dim page As SuperDoc = DocSuperDoc.Children(0)
        ' The property must be declared for the page's level in the configuration before its size
        ' or content is read. A declared property with zero size is logged separately below.
        If modBooster.App.Config.DocPropertyExists(page.Level, "FDocText") Then
            If page.UserPropertySize("FDocText") > 0 Then

                ' The property bytes are a serialized DOCText. LoadFromBuffer rebuilds it so that
                ' its ZUGFERDXML member can be inspected.
                Dim DTBuffer As Byte() = DirectCast(page.UserProperty("FDocText"), Byte())
                Dim DocTextObj As X4D.DOCTEXT.DOCText = New X4D.DOCTEXT.DOCText()
                DocTextObj.LoadFromBuffer(DTBuffer)

                ' A null or empty XML member is logged only at debug level further down, unlike
                ' the other failures, which go to log_error.
                If Not DocTextObj.ZUGFERDXML Is Nothing AndAlso DocTextObj.ZUGFERDXML.Length > 0 Then
                    Dim zugferdData As New XMLHandler()
                    ' loadXMLStream reports failure through its return value. LastError, when set,
                    ' supplies the detail for the log message.
                    If zugferdData.loadXMLStream(DocTextObj.ZUGFERDXML) Then
                        ' Dateikopf
                        ReadHeaderExchangedDocument(zugferdData, Result)
                        ' Keep ReadAddressee before ReadCreditor: the creditor lookup reads the
                        ' CompanyCode field, which ReadAddressee may just have filled from the
                        ' matched addressee row.
                        ReadAddressee(zugferdData, Result)
                        ReadCreditor(zugferdData, Result)
                        ' ReadOrderNumber, ReadServiceDate, ReadCurrency and ReadDueDate leave the
                        ' selected element wherever their last match was. This is harmless only
                        ' because every following step begins with selectRootElement.
                        ReadOrderNumber(zugferdData, Result)
                        ReadServiceDate(zugferdData, Result)
                        ReadCurrency(zugferdData, Result)
                        ReadDueDate(zugferdData, Result)

                        ' Footer
                        ReadFooter(zugferdData, Result)

                        ' TableOfPositions
                        ReadTableOfPositions(zugferdData, Result)

                        Return True
                    Else
                        If zugferdData.LastError IsNot Nothing Then
                            modDebug.log_error("ImportZUGFeRDDataToRID", "ZUGFeRD data could not be read because of some error: " + zugferdData.LastError.ToString())
                        Else
                            modDebug.log_error("ImportZUGFeRDDataToRID", "ZUGFeRD data could not be read because of an unknown error!")
                        End If
                    End If
                Else
                    modDebug.LogMessage("ImportZUGFeRDDataToRID", "ZUGFeRD data is not available in this document!", True, ELogMsgCategory.DEBUG_LOG)
                End If
            Else
                modDebug.log_error("ImportZUGFeRDDataToRID", "Doc property 'FDocText' of first page is empty!")
            End If
        Else
            modDebug.log_error("ImportZUGFeRDDataToRID", "Page level doc property 'FDocText' is not available!")
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills the invoice number, document date and document type from the HeaderExchangedDocument
    ''' element. After every sub-read the selected element climbs back to HeaderExchangedDocument,
    ''' so the next selectChildElement is still relative to it.
    ''' </summary>
    Private Shared Sub ReadHeaderExchangedDocument(ByVal zfXML As XMLHandler, ByVal Result As RID)
        zfXML.selectRootElement()
        If zfXML.selectChildElement("HeaderExchangedDocument") Then
            ' InvoiceNumber
            If gFieldMapping.InvoiceNumber <> "" AndAlso Globals.SPAP.Config.EnabledFields.InvoiceNumber.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.InvoiceNumber) Then
                If zfXML.selectChildElement("ID") Then
                    ' The ID text is copied as it is, without trimming or validation.
                    Result.Regions(gFieldMapping.InvoiceNumber).ToField().Value.Text = zfXML.getElementValue()
                    zfXML.selectParentElement()
                End If
            End If
            ' DocumentDate
            If gFieldMapping.DocumentDate <> "" AndAlso Globals.SPAP.Config.EnabledFields.DocumentDate.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.DocumentDate) Then
                If zfXML.selectChildElement("IssueDateTime") Then
                    If zfXML.selectChildElement("DateTimeString") Then
                        ' GetDate reads the DateTimeString value together with its format
                        ' attribute. Only a Nothing result leaves the field untouched.
                        Dim zdate As DateTime? = GetDate(zfXML)
                        If zdate.HasValue Then
                            ' Dates are always written as yyyy-MM-dd, whatever format code the
                            ' source used.
                            Result.Regions(gFieldMapping.DocumentDate).ToField().Value.Text = zdate.Value.ToString("yyyy-MM-dd")
                        End If
                        ' Two parent steps unwind DateTimeString and IssueDateTime, returning to
                        ' HeaderExchangedDocument for the DocumentType read.
                        zfXML.selectParentElement()
                    End If
                    zfXML.selectParentElement()
                End If
            End If

            ' DocumentType
            If gFieldMapping.DocumentType <> "" AndAlso Globals.SPAP.Config.EnabledFields.DocumentType.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.DocumentType) Then
                ' The document type is taken from the text of the Name element and used as a key
                ' into the DocType catalogue table.
                Dim docTypeCode As String = ""
                If zfXML.selectChildElement("Name") Then
                    docTypeCode = zfXML.getElementValue()
                    zfXML.selectParentElement()
                End If

                If Not String.IsNullOrEmpty(docTypeCode) Then
                    ' An identity search on the key column returns every catalogue row whose key
                    ' equals the text, and several rows can share one key.
                    Dim rows As Integer() = gCatDB.FullMatch(gDatabaseMapping.DocType.Name, New String() {gDatabaseMapping.DocType.ColumnKey}, New String() {docTypeCode}, New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity}, 0)

                    If rows.Length > 0 Then
                        ' List the possible invoice types - if we find I and C, this would resolve ambiguousness
                        Dim types As New List(Of String)(2)
                        For Each row As Integer In rows
                            ' Rows whose NList column holds exactly the literal ~- are ignored and
                            ' count toward neither class.
                            If gCatDB.Select(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnNList, row) = "~-" Then
                                Continue For
                            End If

                            Dim typVal As String = gCatDB.Select(gDatabaseMapping.DocType.Name, gDatabaseMapping.DocType.ColumnValue, row)
                            ' The literal RMB and ROB codes and the two configured invoice codes
                            ' all count as class I. A duplicate class is not added twice.
                            If typVal = "RMB" OrElse typVal = "ROB" OrElse typVal = Globals.SPAP.Config.gl_Invoice_RMB OrElse typVal = Globals.SPAP.Config.gl_Invoice_ROB Then
                                If Not types.Contains("I") Then
                                    types.Add("I")
                                End If
                                Continue For
                            End If

                            ' GMB, GOB and the two configured credit codes count as class C. A
                            ' value matching neither group is skipped.
                            If typVal = "GMB" OrElse typVal = "GOB" OrElse typVal = Globals.SPAP.Config.gl_Invoice_GMB OrElse typVal = Globals.SPAP.Config.gl_Invoice_GOB Then
                                If Not types.Contains("C") Then
                                    types.Add("C")
                                End If
                                Continue For
                            End If
                        Next row

                        If types.Count = 1 Then
                            Select Case types(0)
                                Case "I"
                                    ' Whatever code matched, the output is normalised to the
                                    ' configured ROB code for class I, or to the GOB code for
                                    ' class C.
                                    Result.Regions(gFieldMapping.DocumentType).ToField().Value.Text = Globals.SPAP.Config.gl_Invoice_ROB
                                Case "C"
                                    Result.Regions(gFieldMapping.DocumentType).ToField().Value.Text = Globals.SPAP.Config.gl_Invoice_GOB
                            End Select
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs only when gl_FindReceiver is set. It gathers the buyer's name and postal address from
    ''' BuyerTradeParty and searches the addressee master table with all of them as identity
    ''' criteria. An address element that is absent stays an empty string and still takes part in
    ''' the search as an empty value.
    ''' </summary>
    Private Shared Sub ReadAddressee(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' Addressee
        If Globals.SPAP.Config.gl_FindReceiver Then
            zfXML.selectRootElement()
            If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
                If zfXML.selectChildElement("ApplicableSupplyChainTradeAgreement") Then
                    If zfXML.selectChildElement("BuyerTradeParty") Then
                        Dim zfXmlName As String = ""
                        Dim zfXmlAddresseeLine1 As String = ""
                        Dim zfXmlAddresseeLine2 As String = ""
                        Dim zfXmlPostCodeCode As String = ""
                        Dim zfXmlCityName As String = ""
                        Dim zfXmlCountryCode As String = ""

                        ' Name via XML
                        If zfXML.selectChildElement("Name") Then
                            zfXmlName = zfXML.getElementValue()
                            zfXML.selectParentElement()
                        End If

                        ' Every child read climbs back to PostalTradeAddress, so the next lookup
                        ' stays relative to it. The closing selectParentElement returns to
                        ' BuyerTradeParty.
                        If zfXML.selectChildElement("PostalTradeAddress") Then
                            ' Postcode via XML
                            If zfXML.selectChildElement("PostcodeCode") Then
                                zfXmlPostCodeCode = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' AddresseeLine1 via XML
                            If zfXML.selectChildElement("LineOne") Then
                                zfXmlAddresseeLine1 = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' AddresseeLine2 via XML
                            If zfXML.selectChildElement("LineTwo") Then
                                zfXmlAddresseeLine2 = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' CityName via XML
                            If zfXML.selectChildElement("CityName") Then
                                zfXmlCityName = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' CountryCode via XML
                            If zfXML.selectChildElement("CountryID") Then
                                zfXmlCountryCode = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If

                            zfXML.selectParentElement()
                        End If

                        ' The search needs the addressee table and all six mapped columns in the
                        ' master-data layout. If any of them is missing, nothing is searched and
                        ' no field is written.
                        If modBooster.App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists(gDatabaseMapping.TableAddressee.Name) Then
                            With modBooster.App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables(gDatabaseMapping.TableAddressee.Name).MasterDataColumns
                                If .ItemExists(gDatabaseMapping.TableAddressee.ColumnCITY) AndAlso
                                 .ItemExists(gDatabaseMapping.TableAddressee.ColumnCOUNTRY) AndAlso
                                 .ItemExists(gDatabaseMapping.TableAddressee.ColumnNAME1) AndAlso
                                 .ItemExists(gDatabaseMapping.TableAddressee.ColumnNAME2) AndAlso
                                 .ItemExists(gDatabaseMapping.TableAddressee.ColumnPOSTCODE) AndAlso
                                 .ItemExists(gDatabaseMapping.TableAddressee.ColumnSTREET) Then

                                    Dim rows As Integer() = Nothing
                                    ' Without a LineTwo, LineOne is matched against the street
                                    ' column and NAME2 is not a criterion. With a LineTwo, LineTwo
                                    ' is matched against the street and LineOne against NAME2, so
                                    ' a two-line address is read as an extra name line followed by
                                    ' the street.
                                    If zfXmlAddresseeLine2 = "" Then
                                        rows = gCatDB.FullMatch(gDatabaseMapping.TableAddressee.Name, New String() {gDatabaseMapping.TableAddressee.ColumnCITY, gDatabaseMapping.TableAddressee.ColumnCOUNTRY, gDatabaseMapping.TableAddressee.ColumnNAME1, gDatabaseMapping.TableAddressee.ColumnPOSTCODE, gDatabaseMapping.TableAddressee.ColumnSTREET},
                                                                New String() {zfXmlCityName, zfXmlCountryCode, zfXmlName, zfXmlPostCodeCode, zfXmlAddresseeLine1},
                                                                New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity}, 0)
                                    Else
                                        rows = gCatDB.FullMatch(gDatabaseMapping.TableAddressee.Name, New String() {gDatabaseMapping.TableAddressee.ColumnCITY, gDatabaseMapping.TableAddressee.ColumnCOUNTRY, gDatabaseMapping.TableAddressee.ColumnNAME1, gDatabaseMapping.TableAddressee.ColumnPOSTCODE, gDatabaseMapping.TableAddressee.ColumnSTREET, gDatabaseMapping.TableAddressee.ColumnNAME2},
                                                                    New String() {zfXmlCityName, zfXmlCountryCode, zfXmlName, zfXmlPostCodeCode, zfXmlAddresseeLine2, zfXmlAddresseeLine1},
                                                                    New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity}, 0)
                                    End If

                                    ' Only the first matching row is used, even when several rows
                                    ' match. Addressee takes precedence; CompanyCode is filled
                                    ' from the same row only when Addressee is disabled.
                                    If rows.Length > 0 Then
                                        If Globals.SPAP.Config.EnabledFields.Addressee.isEnabled Then
                                            Result.Regions(gFieldMapping.Addressee).ToField().Value.Text = gCatDB.Select(gDatabaseMapping.TableAddressee.Name, gDatabaseMapping.TableAddressee.ColumnSimple, rows(0))
                                        ElseIf Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled Then
                                            Result.Regions(gFieldMapping.CompanyCode).ToField().Value.Text = gCatDB.Select(gDatabaseMapping.TableAddressee.Name, gDatabaseMapping.TableAddressee.ColumnCompanyCode, rows(0))
                                        End If
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collects the seller's VAT IDs and tax numbers and turns them into creditor ID candidates,
    ''' and also fills the separate VAT and tax-number fields. Everything depends on the CreditorId
    ''' gate: when that field is unmapped, disabled or missing, the tax fields are not filled
    ''' either.
    ''' </summary>
    Private Shared Sub ReadCreditor(ByVal zfXML As XMLHandler, ByVal Result As RID)
        zfXML.selectRootElement()
        If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
            If zfXML.selectChildElement("ApplicableSupplyChainTradeAgreement") Then
                If zfXML.selectChildElement("SellerTradeParty") Then
                    ' CreditorNumber / CreditorSalesTaxId / CreditorTaxId
                    If gFieldMapping.CreditorId <> "" AndAlso Globals.SPAP.Config.EnabledFields.CreditorId.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.CreditorId) Then
                        ' Moves to the first child of SellerTradeParty; if the party has no
                        ' children, nothing is written. CollectCreditorTaxInfo walks the siblings
                        ' and returns the selected element to SellerTradeParty, which the
                        ' databaseless ID lookup below relies on.
                        If zfXML.selectFirstChildElement() Then
                            Dim vatIds As New List(Of String)
                            Dim taxNos As New List(Of String)
                            CollectCreditorTaxInfo(zfXML, vatIds, taxNos)

                            ' With a database, candidates come from the creditor catalogue, keyed
                            ' by VAT ID or tax number. In databaseless mode the seller party's own
                            ' ID element is copied straight into the field instead.
                            If Not Globals.SPAP.Config.gl_Databaseless Then
                                Dim creditorIds As New List(Of String)
                                CollectCreditorAlternatives(vatIds, taxNos, Result, creditorIds)
                                ' Each distinct creditor ID becomes an alternative.
                                ' AssignStringListToField sets the value only when the field ends
                                ' up with exactly one alternative.
                                AssignStringListToField(creditorIds, Result.Regions(gFieldMapping.CreditorId).ToField())
                            Else
                                If zfXML.selectChildElement("ID") Then
                                    Result.Regions(gFieldMapping.CreditorId).ToField.Value.Text = zfXML.getElementValue()
                                End If
                            End If

                            ' Both tax fields receive every distinct collected identifier of their
                            ' kind as alternatives. Each field is skipped when no identifier of
                            ' that kind was found.
                            If vatIds.Count > 0 AndAlso gFieldMapping.CreditorSalesTaxId <> "" AndAlso Globals.SPAP.Config.EnabledFields.CreditorSalesTaxId.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.CreditorSalesTaxId) Then
                                AssignStringListToField(vatIds, Result.Regions(gFieldMapping.CreditorSalesTaxId).ToField())
                            End If

                            If taxNos.Count > 0 AndAlso gFieldMapping.CreditorTaxId <> "" AndAlso Globals.SPAP.Config.EnabledFields.CreditorTaxId.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.CreditorTaxId) Then
                                AssignStringListToField(taxNos, Result.Regions(gFieldMapping.CreditorTaxId).ToField())
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expects the selected element to be the first child of the seller party, and visits it and
    ''' all following siblings. Each SpecifiedTaxRegistration/ID is sorted by its schemeID: FC goes
    ''' into taxNos and VA into vatIds, with duplicates dropped. Call it only after a successful
    ''' selectFirstChildElement, because it finishes by climbing one level to the party.
    ''' </summary>
    Private Shared Sub CollectCreditorTaxInfo(zfXML As XMLHandler, vatIds As List(Of String), taxNos As List(Of String))
        Do
            ' AndAlso matters here: the code descends into ID only for registration elements. Only
            ' then does the selectParentElement below return to the registration, so that
            ' selectNextSibling continues among the party's children.
            If zfXML.SelectedElementLocalName = "SpecifiedTaxRegistration" AndAlso zfXML.selectChildElement("ID") Then
                ' An ID without a schemeID is skipped without logging; only a schemeID that is
                ' present but neither FC nor VA is logged.
                If zfXML.getElementAttributes().ContainsKey("schemeID") Then
                    Dim val As String = zfXML.getElementValue()
                    Dim scheme As String = zfXML.getElementAttributeValue("schemeID")

                    If scheme = "FC" Then
                        If Not taxNos.Contains(val) Then
                            taxNos.Add(val)
                        End If
                    ElseIf scheme = "VA" Then
                        If Not vatIds.Contains(val) Then
                            vatIds.Add(val)
                        End If
                    Else
                        modDebug.log_error("SPAPZUGFeRD::CollectCreditorTaxInfo", zfXML.getCurrentXmlPath() + " uses unknown schemeID!")
                    End If
                End If

                zfXML.selectParentElement()
            End If
        Loop While zfXML.selectNextSibling()

        ' After the last sibling, the selected element is still a child of the party; this step
        ' returns it to the party element.
        zfXML.selectParentElement()
    End Sub

    ''' <summary>
    ''' Fills credIds with distinct creditor catalogue IDs, matched first by VAT ID. Tax numbers are
    ''' searched only when no VAT ID produced a match. Example: vatIds {A} matching rows with IDs 10
    ''' and 11, plus taxNos {B}, yields {10, 11} without consulting B. If A matched nothing, B's
    ''' matches are used.
    ''' </summary>
    Private Shared Sub CollectCreditorAlternatives(vatIds As List(Of String), taxNos As List(Of String), Result As RID, credIds As List(Of String))
        Dim companyCode As String = ""
        ' The company code is read from the field as already filled in the result, so it depends
        ' on the addressee step having run first.
        If gFieldMapping.CompanyCode <> "" AndAlso Globals.SPAP.Config.EnabledFields.CompanyCode.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.CompanyCode) Then
            companyCode = Result.Regions(gFieldMapping.CompanyCode).ToField().Value.Text
        End If

        For Each vat As String In vatIds
            Dim rows As Integer() = Nothing
            ' With gl_FilterOnCompanyCode set and a known company code, a match must agree on both
            ' the tax ID and the company code. Otherwise the tax ID alone decides.
            If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso companyCode <> "" Then
                rows = gCatDB.FullMatch(gDatabaseMapping.CreditorData.Name, New String() {gDatabaseMapping.CreditorData.ColumnSalesTaxId, gDatabaseMapping.CreditorData.ColumnCompanyCode},
                                        New String() {vat, companyCode},
                                        New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity}, 0)
            Else
                rows = gCatDB.FullMatch(gDatabaseMapping.CreditorData.Name, New String() {gDatabaseMapping.CreditorData.ColumnSalesTaxId},
                                        New String() {vat},
                                        New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity}, 0)
            End If

            For Each row As Integer In rows
                Dim credId As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, row)
                ' A creditor reached through several VAT IDs or rows is listed once, in the order
                ' it was first found.
                If Not credIds.Contains(credId) Then
                    credIds.Add(credId)
                End If
            Next
        Next

        ' Tax numbers serve only as a fallback; their matches are never merged with VAT-based
        ' matches.
        If credIds.Count = 0 Then
            For Each taxNo As String In taxNos
                Dim rows As Integer() = Nothing
                If Globals.SPAP.Config.gl_FilterOnCompanyCode AndAlso companyCode <> "" Then
                    rows = gCatDB.FullMatch(gDatabaseMapping.CreditorData.Name, New String() {gDatabaseMapping.CreditorData.ColumnTaxId, gDatabaseMapping.CreditorData.ColumnCompanyCode},
                                            New String() {taxNo, companyCode},
                                            New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity, EDBSearchMode.EDBSearchIdentity}, 0)
                Else
                    rows = gCatDB.FullMatch(gDatabaseMapping.CreditorData.Name, New String() {gDatabaseMapping.CreditorData.ColumnTaxId},
                                            New String() {taxNo},
                                            New EDBSearchMode() {EDBSearchMode.EDBSearchIdentity}, 0)
                End If

                For Each row As Integer In rows
                    Dim credId As String = gCatDB.Select(gDatabaseMapping.CreditorData.Name, gDatabaseMapping.CreditorData.ColumnId, row)
                    If Not credIds.Contains(credId) Then
                        credIds.Add(credId)
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the document-level buyer order reference ID unchanged. The selected element is left
    ''' on the ID element, and the next step's selectRootElement resets it.
    ''' </summary>
    Private Shared Sub ReadOrderNumber(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' OrderNumber
        zfXML.selectRootElement()
        If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
            If zfXML.selectChildElement("ApplicableSupplyChainTradeAgreement") Then
                If zfXML.selectChildElement("BuyerOrderReferencedDocument") Then
                    If gFieldMapping.OrderNumber <> "" AndAlso Globals.SPAP.Config.EnabledFields.OrderNumber.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.OrderNumber) Then
                        If zfXML.selectChildElement("ID") Then
                            Result.Regions(gFieldMapping.OrderNumber).ToField().Value.Text = zfXML.getElementValue()
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Takes the actual delivery date, converts it through GetDate and writes it as yyyy-MM-dd. A
    ''' missing element anywhere on the path leaves the field untouched.
    ''' </summary>
    Private Shared Sub ReadServiceDate(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' ServiceDate
        zfXML.selectRootElement()
        If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
            If zfXML.selectChildElement("ApplicableSupplyChainTradeDelivery") Then
                If zfXML.selectChildElement("ActualDeliverySupplyChainEvent") Then
                    If zfXML.selectChildElement("OccurrenceDateTime") Then
                        If gFieldMapping.ServiceDate <> "" AndAlso Globals.SPAP.Config.EnabledFields.ServiceDate.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.ServiceDate) Then
                            If zfXML.selectChildElement("DateTimeString") Then
                                Dim zdate As DateTime? = GetDate(zfXML)
                                If zdate.HasValue Then
                                    Result.Regions(gFieldMapping.ServiceDate).ToField().Value.Text = zdate.Value.ToString("yyyy-MM-dd")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the InvoiceCurrencyCode text unchanged into Currency1. There is no check against a
    ''' currency list.
    ''' </summary>
    Private Shared Sub ReadCurrency(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' Currency1
        zfXML.selectRootElement()
        If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
            If zfXML.selectChildElement("ApplicableSupplyChainTradeSettlement") Then
                If zfXML.selectChildElement("InvoiceCurrencyCode") Then
                    If gFieldMapping.Currency1 <> "" AndAlso Globals.SPAP.Config.EnabledFields.Currency1.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.Currency1) Then
                        Result.Regions(gFieldMapping.Currency1).ToField().Value.Text = zfXML.getElementValue()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same date handling as the service date, read from DueDateDateTime under the payment
    ''' terms. Only the payment-terms element that selectChildElement lands on is considered.
    ''' </summary>
    Private Shared Sub ReadDueDate(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' DueDate
        zfXML.selectRootElement()
        If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
            If zfXML.selectChildElement("ApplicableSupplyChainTradeSettlement") Then
                If zfXML.selectChildElement("SpecifiedTradePaymentTerms") Then
                    If zfXML.selectChildElement("DueDateDateTime") Then
                        If gFieldMapping.DueDate <> "" AndAlso Globals.SPAP.Config.EnabledFields.DueDate.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.DueDate) Then
                            If zfXML.selectChildElement("DateTimeString") Then
                                Dim zdate As DateTime? = GetDate(zfXML)
                                If zdate.HasValue Then
                                    Result.Regions(gFieldMapping.DueDate).ToField().Value.Text = zdate.Value.ToString("yyyy-MM-dd")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks every child of the document-level ApplicableSupplyChainTradeSettlement once. It
    ''' collects per-rate tax groups and the monetary summation, then writes the totals and up to
    ''' four net/tax pairs. All values stay as the XML's text; no amount is parsed or recomputed.
    ''' </summary>
    Private Shared Sub ReadFooter(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' Fusszeile
        zfXML.selectRootElement()
        If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
            If zfXML.selectChildElement("ApplicableSupplyChainTradeSettlement") Then
                ' Steuersatzgruppen ermitteln
                Dim taxRateGroups As New Dictionary(Of String, KeyValuePair(Of String, String))

                ' Summation values default to empty strings, so a missing summation element writes
                ' empty text into the enabled total fields below.
                Dim grossValue As String = ""
                Dim zfXmlValueOfGoods As String = ""
                Dim zfXmlExtraCharges1 As String = ""
                Dim zfXmlDiscount As String = ""
                Dim zfXmlNetAmount As String = ""
                Dim zfXmlTaxAmount As String = ""

                ' If the settlement element has no children, nothing at all is written, not even
                ' empty totals.
                If zfXML.selectFirstChildElement() Then
                    Do
                        ' ApplicableTradeTax
                        If zfXML.SelectedElementLocalName = "ApplicableTradeTax" Then
                            Dim zfXmlTaxRate As String = ""
                            Dim zfXmlTaxAmountGroup As String = ""
                            Dim zfXmlNetAmountGroup As String = ""

                            ' Each child read returns to ApplicableTradeTax, so the sibling walk
                            ' continues from the right element.
                            If zfXML.selectChildElement("CalculatedAmount") Then
                                zfXmlTaxAmountGroup = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            If zfXML.selectChildElement("BasisAmount") Then
                                zfXmlNetAmountGroup = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            If zfXML.selectChildElement("ApplicablePercent") Then
                                zfXmlTaxRate = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' A tax group counts only when the rate, tax and basis are all
                            ' present. Groups are keyed by the rate text, so two entries with the
                            ' same percent keep only the later one: rates 19 then 19 leave one
                            ' group, while rates 19 and 7 leave two. The pair stores the basis as
                            ' Key and the tax as Value.
                            If zfXmlTaxRate <> "" AndAlso zfXmlTaxAmountGroup <> "" AndAlso zfXmlNetAmountGroup <> "" Then
                                taxRateGroups(zfXmlTaxRate) = New KeyValuePair(Of String, String)(zfXmlNetAmountGroup, zfXmlTaxAmountGroup)
                            End If
                        End If

                        ' SpecifiedTradeSettlementMonetarySummation
                        If zfXML.SelectedElementLocalName = "SpecifiedTradeSettlementMonetarySummation" Then
                            ' LineTotalAmount
                            If zfXML.selectChildElement("LineTotalAmount") Then
                                ' LineTotalAmount feeds ValueOfGoods, ChargeTotalAmount feeds
                                ' ExtraCharges1, AllowanceTotalAmount feeds Discount, and
                                ' GrandTotalAmount feeds the gross amount.
                                zfXmlValueOfGoods = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' ChargeTotalAmount
                            If zfXML.selectChildElement("ChargeTotalAmount") Then
                                zfXmlExtraCharges1 = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' AllowanceTotalAmount
                            If zfXML.selectChildElement("AllowanceTotalAmount") Then
                                zfXmlDiscount = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' TaxBasisTotalAmount
                            If zfXML.selectChildElement("TaxBasisTotalAmount") Then
                                zfXmlNetAmount = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' TaxTotalAmount
                            If zfXML.selectChildElement("TaxTotalAmount") Then
                                zfXmlTaxAmount = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                            ' GrandTotalAmount
                            If zfXML.selectChildElement("GrandTotalAmount") Then
                                grossValue = zfXML.getElementValue()
                                zfXML.selectParentElement()
                            End If
                        End If

                    Loop While zfXML.selectNextSibling()

                    ' Returns the selected element from the last visited child to the settlement
                    ' element.
                    zfXML.selectParentElement()

                    ' Warenwert
                    If gFieldMapping.ValueOfGoods <> "" AndAlso Globals.SPAP.Config.EnabledFields.ValueOfGoods.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.ValueOfGoods) Then
                        Result.Regions(gFieldMapping.ValueOfGoods).ToField().Value.Text = zfXmlValueOfGoods
                    End If
                    ' Nebenkosten1
                    If gFieldMapping.ExtraCharges1 <> "" AndAlso Globals.SPAP.Config.EnabledFields.ExtraCharges1.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.ExtraCharges1) AndAlso zfXmlExtraCharges1 <> "0.00" Then
                        Result.Regions(gFieldMapping.ExtraCharges1).ToField().Value.Text = zfXmlExtraCharges1
                    End If
                    ' Rabatt
                    If gFieldMapping.Discount <> "" AndAlso Globals.SPAP.Config.EnabledFields.Discount.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.Discount) AndAlso zfXmlDiscount <> "0.00" Then
                        Result.Regions(gFieldMapping.Discount).ToField().Value.Text = zfXmlDiscount
                    End If
                    ' Brutto
                    If gFieldMapping.GrossAmount <> "" AndAlso Globals.SPAP.Config.EnabledFields.GrossAmount.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.GrossAmount) Then
                        Result.Regions(gFieldMapping.GrossAmount).ToField().Value.Text = grossValue
                    End If

                    ' Netto und Steuer - je nach Anzahl der Steuergruppen unterschiedlich behandeln
                    If taxRateGroups.Count = 0 Then
                        ' wenn keine Steuersatzgruppen gegeben sind (kann den gesamten Block auslassen)
                        If gFieldMapping.NetAmount1 <> "" AndAlso Globals.SPAP.Config.EnabledFields.NetAmount1.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.NetAmount1) Then
                            ' Without tax groups, TaxBasisTotalAmount and TaxTotalAmount from the
                            ' summation fill the first net and tax fields.
                            Result.Regions(gFieldMapping.NetAmount1).ToField().Value.Text = zfXmlNetAmount
                        End If
                        If gFieldMapping.TaxAmount1 <> "" AndAlso Globals.SPAP.Config.EnabledFields.TaxAmount1.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.TaxAmount1) Then
                            Result.Regions(gFieldMapping.TaxAmount1).ToField().Value.Text = zfXmlTaxAmount
                        End If
                    Else
                        ' Wenn Steuersatzgruppen vorhanden sind
                        ' - Regions.Item(NetAmount1) oder Regions.Item(TaxAmount1)  werden mit Daten aus Table-of-TaxesLine/1 gefuellt
                        ' - Regions.Item(NetAmount2) oder Regions.Item(TaxAmount2)  werden mit Daten aus Table-of-TaxesLine/2 gefuellt
                        ' usw.
                        If gFieldMapping.NetAmount1 <> "" AndAlso Globals.SPAP.Config.EnabledFields.NetAmount1.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.NetAmount1) Then
                            ' Keys(0) uses System.Linq element access over the key collection.
                            ' Groups are assigned to slots 1 to 4 in the dictionary's enumeration
                            ' order, and groups beyond the fourth are not written. In this branch
                            ' TaxBasisTotalAmount and TaxTotalAmount are not used at all.
                            Result.Regions(gFieldMapping.NetAmount1).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(0)).Key
                        End If
                        If gFieldMapping.TaxAmount1 <> "" AndAlso Globals.SPAP.Config.EnabledFields.TaxAmount1.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.TaxAmount1) Then
                            Result.Regions(gFieldMapping.TaxAmount1).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(0)).Value
                        End If

                        ' Example: three groups fill NetAmount1 to NetAmount3 and TaxAmount1 to
                        ' TaxAmount3, leaving slot 4 untouched.
                        If taxRateGroups.Count >= 2 Then
                            If gFieldMapping.NetAmount2 <> "" AndAlso Globals.SPAP.Config.EnabledFields.NetAmount2.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.NetAmount2) Then
                                Result.Regions(gFieldMapping.NetAmount2).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(1)).Key
                            End If
                            If gFieldMapping.TaxAmount2 <> "" AndAlso Globals.SPAP.Config.EnabledFields.TaxAmount2.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.TaxAmount2) Then
                                Result.Regions(gFieldMapping.TaxAmount2).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(1)).Value
                            End If
                        End If
                        If taxRateGroups.Count >= 3 Then
                            If gFieldMapping.NetAmount3 <> "" AndAlso Globals.SPAP.Config.EnabledFields.NetAmount3.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.NetAmount3) Then
                                Result.Regions(gFieldMapping.NetAmount3).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(2)).Key
                            End If
                            If gFieldMapping.TaxAmount3 <> "" AndAlso Globals.SPAP.Config.EnabledFields.TaxAmount3.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.TaxAmount3) Then
                                Result.Regions(gFieldMapping.TaxAmount3).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(2)).Value
                            End If
                        End If
                        If taxRateGroups.Count >= 4 Then
                            If gFieldMapping.NetAmount4 <> "" AndAlso Globals.SPAP.Config.EnabledFields.NetAmount4.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.NetAmount4) Then
                                Result.Regions(gFieldMapping.NetAmount4).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(3)).Key
                            End If
                            If gFieldMapping.TaxAmount4 <> "" AndAlso Globals.SPAP.Config.EnabledFields.TaxAmount4.isEnabled AndAlso Result.Regions.ItemExists(gFieldMapping.TaxAmount4) Then
                                Result.Regions(gFieldMapping.TaxAmount4).ToField().Value.Text = taxRateGroups(taxRateGroups.Keys(3)).Value
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds one table row per IncludedSupplyChainTradeLineItem under the trade transaction, but
    ''' only when the positions table is enabled and the table search mode is TS_On. Each nested
    ''' read climbs back to the line item, so the next child search and the closing
    ''' selectNextSibling both work from the line item.
    ''' </summary>
    Private Shared Sub ReadTableOfPositions(ByVal zfXML As XMLHandler, ByVal Result As RID)
        ' Table-of-Positions
        If Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled Then
            ' Any mode other than TS_On skips the table entirely and leaves existing rows
            ' untouched.
            If Globals.SPAP.Config.TableSearchMode.GetMode() <> SPAPTableSarchMode.Mode.TS_On Then
                Return
            End If

            zfXML.selectRootElement()
            If zfXML.selectChildElement("SpecifiedSupplyChainTradeTransaction") Then
                If zfXML.selectFirstChildElement() Then
                    Do
                        ' Only line items are processed; other children of the transaction, such
                        ' as the agreement and settlement blocks, are passed over by the sibling
                        ' loop.
                        If zfXML.SelectedElementLocalName = "IncludedSupplyChainTradeLineItem" Then
                            ' Every value starts empty for each line item, so a value from one
                            ' item never carries over into the next.
                            Dim zfXmlOrderNumber As String = ""
                            Dim zfXmlOrderItem As String = ""
                            Dim zfXmlQuantity As String = ""
                            Dim zfXmlSinglePrice As String = ""
                            Dim zfXmlQuantityUnit As String = ""
                            Dim zfXmlExtraCharges As String = ""
                            Dim zfXmlLineTotalAmount As String = ""
                            Dim zfXmlArticleNumber As String = ""
                            Dim zfXmlArticleText As String = ""
                            Dim zfXmlTaxRate As String = ""

                            ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeAgreement
                            If zfXML.selectChildElement("SpecifiedSupplyChainTradeAgreement") Then
                                ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeAgreement -> BuyerOrderReferencedDocument
                                If zfXML.selectChildElement("BuyerOrderReferencedDocument") Then
                                    ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeAgreement -> BuyerOrderReferencedDocument -> ID
                                    If zfXML.selectChildElement("ID") Then
                                        ' The order number and order line are read per position
                                        ' and can differ from the document-level order reference.
                                        zfXmlOrderNumber = zfXML.getElementValue()
                                        zfXML.selectParentElement()
                                    End If
                                    ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeAgreement -> BuyerOrderReferencedDocument -> LineID
                                    If zfXML.selectChildElement("LineID") Then
                                        zfXmlOrderItem = zfXML.getElementValue()
                                        zfXML.selectParentElement()
                                    End If

                                    zfXML.selectParentElement()
                                End If

                                ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeAgreement -> GrossPriceProductTradePrice
                                If zfXML.selectChildElement("GrossPriceProductTradePrice") Then
                                    ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeAgreement -> GrossPriceProductTradePrice -> ChargeAmount
                                    If zfXML.selectChildElement("ChargeAmount") Then
                                        zfXmlSinglePrice = zfXML.getElementValue()
                                        zfXML.selectParentElement()
                                    End If

                                    zfXML.selectParentElement()
                                End If

                                zfXML.selectParentElement()
                            End If

                            ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeDelivery
                            If zfXML.selectChildElement("SpecifiedSupplyChainTradeDelivery") Then
                                ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeDelivery -> BilledQuantity
                                If zfXML.selectChildElement("BilledQuantity") Then
                                    zfXmlQuantity = zfXML.getElementValue()
                                    ' The unit comes from the unitCode attribute of
                                    ' BilledQuantity, not from a separate element.
                                    zfXmlQuantityUnit = zfXML.getElementAttributeValue("unitCode")
                                    zfXML.selectParentElement()
                                End If

                                zfXML.selectParentElement()
                            End If

                            ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeSettlement
                            If zfXML.selectChildElement("SpecifiedSupplyChainTradeSettlement") Then
                                ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeSettlement -> ApplicableTradeTax
                                If zfXML.selectChildElement("ApplicableTradeTax") Then
                                    ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeSettlement -> ApplicableTradeTax -> ApplicablePercent
                                    If zfXML.selectChildElement("ApplicablePercent") Then
                                        ' Only the ApplicableTradeTax reached by
                                        ' selectChildElement supplies the position's tax rate.
                                        zfXmlTaxRate = zfXML.getElementValue()
                                        zfXML.selectParentElement()
                                    End If

                                    zfXML.selectParentElement()
                                End If

                                ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeSettlement -> SpecifiedTradeSettlementMonetarySummation
                                If zfXML.selectChildElement("SpecifiedTradeSettlementMonetarySummation") Then
                                    ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeSettlement -> SpecifiedTradeSettlementMonetarySummation -> LineTotalAmount
                                    If zfXML.selectChildElement("LineTotalAmount") Then
                                        zfXmlLineTotalAmount = zfXML.getElementValue()
                                        zfXML.selectParentElement()
                                    End If
                                    ' IncludedSupplyChainTradeLineItem -> SpecifiedSupplyChainTradeSettlement -> SpecifiedTradeSettlementMonetarySummation -> TotalAllowanceChargeAmount
                                    If zfXML.selectChildElement("TotalAllowanceChargeAmount") Then
                                        ' TotalAllowanceChargeAmount is written to the
                                        ' extra-charge column as it is, without separating
                                        ' allowances from charges.
                                        zfXmlExtraCharges = zfXML.getElementValue()
                                        zfXML.selectParentElement()
                                    End If

                                    zfXML.selectParentElement()
                                End If

                                zfXML.selectParentElement()
                            End If

                            ' IncludedSupplyChainTradeLineItem -> SpecifiedTradeProduct
                            If zfXML.selectChildElement("SpecifiedTradeProduct") Then
                                ' IncludedSupplyChainTradeLineItem -> SpecifiedTradeProduct -> SellerAssignedID
                                If zfXML.selectChildElement("SellerAssignedID") Then
                                    zfXmlArticleNumber = zfXML.getElementValue()
                                    zfXML.selectParentElement()
                                End If

                                If zfXML.selectChildElement("Name") Then
                                    zfXmlArticleText = zfXML.getElementValue()
                                    zfXML.selectParentElement()
                                End If

                                zfXML.selectParentElement()
                            End If

                            ' Zeile anfuegen
                            If zfXmlQuantity <> "" AndAlso zfXmlLineTotalAmount <> "" Then
                                ' A row is created only for items that have both a billed quantity
                                ' and a line total; items missing either are left out of the
                                ' table.
                                With Result.Regions(gFieldMapping.TableOfPositionData).ToTable.Rows.Create(-1)
                                    ' Ausgabefelder setzen
                                    ' PosOrderNumber
                                    If Globals.SPAP.Config.EnabledFields.PosOrderNumber.isEnabled Then
                                        ' Position columns are gated by the enabled flag alone. An
                                        ' empty extracted value still writes empty text into an
                                        ' enabled column.
                                        .Regions(gFieldMapping.PosOrderNumber).ToField().Value.Text = zfXmlOrderNumber
                                    End If
                                    ' PosOrderItem
                                    If Globals.SPAP.Config.EnabledFields.PosOrderItem.isEnabled Then
                                        .Regions(gFieldMapping.PosOrderItem).ToField().Value.Text = zfXmlOrderItem
                                    End If
                                    ' PosQuantity
                                    If Globals.SPAP.Config.EnabledFields.PosQuantity.isEnabled Then
                                        .Regions(gFieldMapping.PosQuantity).ToField().Value.Text = zfXmlQuantity
                                    End If
                                    ' PosQuantityUnit
                                    If Globals.SPAP.Config.EnabledFields.PosQuantityUnit.isEnabled Then
                                        .Regions(gFieldMapping.PosQuantityUnit).ToField().Value.Text = zfXmlQuantityUnit
                                    End If
                                    ' PosSinglePrice
                                    If Globals.SPAP.Config.EnabledFields.PosSinglePrice.isEnabled Then
                                        .Regions(gFieldMapping.PosSinglePrice).ToField().Value.Text = zfXmlSinglePrice
                                    End If
                                    ' PosExtraCharge
                                    If Globals.SPAP.Config.EnabledFields.PosExtraCharge.isEnabled Then
                                        .Regions(gFieldMapping.PosExtraCharge).ToField().Value.Text = zfXmlExtraCharges
                                    End If
                                    ' PosTotalNetAmount
                                    If Globals.SPAP.Config.EnabledFields.PosTotalNetAmount.isEnabled Then
                                        .Regions(gFieldMapping.PosTotalNetAmount).ToField().Value.Text = zfXmlLineTotalAmount
                                    End If
                                    ' PosArticleNumber
                                    If Globals.SPAP.Config.EnabledFields.PosArticleNumber.isEnabled Then
                                        .Regions(gFieldMapping.PosArticleNumber).ToField().Value.Text = zfXmlArticleNumber
                                    End If
                                    ' PosArticleText
                                    If Globals.SPAP.Config.EnabledFields.PosArticleText.isEnabled Then
                                        .Regions(gFieldMapping.PosArticleText).ToField().Value.Text = zfXmlArticleText
                                    End If
                                    ' PosTaxRate
                                    If Globals.SPAP.Config.EnabledFields.PosTaxRate.isEnabled Then
                                        .Regions(gFieldMapping.PosTaxRate).ToField().Value.Text = zfXmlTaxRate
                                    End If
                                End With
                            End If

                        End If

                    Loop While zfXML.selectNextSibling()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the selected DateTimeString element according to its format attribute. Code 102 is
    ''' year-month-day. Code 610 is year-month, parsed to the first day of the month. Code 616 is a
    ''' year plus a week number, returned as that week's Monday. Only a null handler or a malformed
    ''' 616 value returns Nothing; a failed 102 or 610 parse, or an unknown format, returns the
    ''' default DateTime, which callers see as a value.
    ''' </summary>
    Private Shared Function GetDate(ByVal zfXML As XMLHandler) As DateTime?
        If zfXML Is Nothing Then
            Return Nothing
        End If

        Dim xdate As String = zfXML.getElementValue()
        Dim zdate As New DateTime()

        Dim format As String = zfXML.getElementAttributeValue("format")

        If format = "102" Then
            ' Parsing uses the invariant culture and an exact pattern, so separators or extra
            ' characters make it fail.
            If Not DateTime.TryParseExact(xdate, "yyyyMMdd", System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None, zdate) Then
                zdate = New DateTime()
            End If
        ElseIf format = "610" Then
            If Not DateTime.TryParseExact(xdate, "yyyyMM", System.Globalization.DateTimeFormatInfo.InvariantInfo, System.Globalization.DateTimeStyles.None, zdate) Then
                zdate = New DateTime()
            End If
        ElseIf format = "616" Then
            ' A 616 value must be exactly six characters long: four for the year and two for the
            ' week.
            If xdate.Length <> 6 Then
                Return Nothing
            End If

            Dim year As String = xdate.Substring(0, 4)
            Dim week As String = xdate.Substring(4, 2)
            Dim iyear As Integer = 0
            Dim iweek As Integer = 0
            If Not Integer.TryParse(year, iyear) Then
                Return Nothing
            End If
            If Not Integer.TryParse(week, iweek) Then
                Return Nothing
            End If

            ' Erstelle Datum vom 1.1. des Jahres
            Dim basedate As New DateTime(iyear, 1, 1)
            ' Sofern Woche !=1 ist, addiere die Zeit bis zur ersten Woche
            Dim firstThursday As DateTime = basedate.AddDays(4 - CInt(basedate.DayOfWeek))
            ' firstThursday is the Thursday of the Sunday-based week that contains 1 January,
            ' because DayOfWeek.Sunday is 0; it can fall in the previous year. Example: if 1
            ' January is a Wednesday (3), firstThursday is one day later.
            Dim calendarWeek As Integer = CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(firstThursday, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday)

            ' When that Thursday already lies in week 1, the target week is reduced by one, so
            ' that adding weeks lands in the requested week. Otherwise the Thursday lies in the
            ' previous year's last week and the full week count is added. Example: when 1 January
            ' is a Friday, the Thursday lies in the previous year, so week 1 adds one week.
            If calendarWeek = 1 Then
                iweek -= 1
            End If

            ' Adding iweek weeks keeps the day a Thursday, and stepping back three days gives that
            ' week's Monday. Example: with 1 January on a Wednesday and week 1, zero weeks are
            ' added, and Thursday minus three days is the Monday two days before 1 January.
            zdate = CultureInfo.InvariantCulture.Calendar.AddWeeks(firstThursday, iweek)

            ' Montag ermitteln (Start von KW=1
            zdate = zdate.AddDays(-3)
        Else
            ' An unknown format is logged with the element path. zdate is still the default
            ' DateTime and is returned.
            modDebug.log_error("SPAPZUGFeRD::GetDate", zfXML.getCurrentXmlPath() + " uses unknown format!")
        End If

        Return zdate
    End Function

    ''' <summary>
    ''' Appends every list entry as a new alternative of the field, in list order, without removing
    ''' existing alternatives. An empty list on an empty field changes nothing.
    ''' </summary>
    Private Shared Sub AssignStringListToField(list As List(Of String), targetField As Field)
        For Each element As String In list
            With targetField.Alternatives.Create(-1)
                .Text = element
            End With
        Next

        ' The field's total alternative count is checked, so pre-existing alternatives count too.
        ' With exactly one, AssignEx sets the value from it; with two or more, the value stays as
        ' it was and the choice is left among the alternatives.
        If targetField.Alternatives.Count = 1 Then
            targetField.Value.AssignEx(targetField.Alternatives(0))
        End If
    End Sub
End Class
End Namespace
