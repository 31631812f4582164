' Builds the SAP export record for one invoice. OnExport_Invoices_CreateSAPResultOut copies
' recognized fields from the input RID into an output RID under SAP field names, then adds a
' document id, archive id, export timestamp and key/value data, and optionally a position table.
' Each header field passes through ExportCopyFormatField and each table cell through
' ExportCopyFormatTableField. Both hand the copied field to ExportFormatField, which picks the
' date, boolean, currency, tax, quantity or zero-padding routine. Whether a field or column
' appears at all depends on gl_ExportDisabledFields and the EnabledFields settings in
' Globals.SPAP.Config. Validation failures are raised as error 8 with source "Export", which ends
' the export at that point.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Zendelor.GenericCore.Interop
Imports Zendelor.Scripting.Interop

Imports BRAROZO.X4D.Metadata
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID

Imports Zendelor.LibDGraph2.Interop

Imports BRAROZO.X4D.DOCText

Namespace SPAP
Partial Friend Class DocumentHandler

#Region "Export"
#Region "Create RID 2"
    ''' <summary>
    ''' The shown code never returns False. Its checks report failure by raising error 8 (DOCTYPE
    ''' longer than 3, a required BARCODE empty, a lock flag other than J or N), so callers must
    ''' handle raised errors rather than a result. Order matters here: header fields are copied
    ''' first, the document id is written next, ARCHIVID is topped up after that, and the position
    ''' table is built last.
    ''' </summary>
    Friend Function OnExport_Invoices_CreateSAPResultOut(ByVal SuperDoc As SuperDoc, ByVal ResultIn As RID, ByVal ResultOut As RID) As Boolean


        ' Generic Fields first
        ResultOut.Name = ResultIn.Name

        Dim locFld As Field = ResultIn.Regions.Create(gFieldMapping.LockIndicator, Zendelor.AddIn.DRID.ERegionType.rtField).ToField
        ' A blank or missing lock flag becomes "J" before DOCLOCK is copied, because the SAPBool format
        ' raises an error on anything but J or N. This writes into ResultIn itself, not only into
        ' the export.
        If Len(Trim(locFld.Value.Text)) = 0 Then locFld.Value.Text = "J"


        ' ARCHIVID comes from the recognized field when it is exported. It is filled from the
        ' stored ArchivID further down only if it comes out of this copy empty.
        ExportCopyFormatField(ResultIn, gFieldMapping.ArchivId, ResultOut, "ARCHIVID")
        ExportCopyFormatField(ResultIn, gFieldMapping.Barcode, ResultOut, "BARCODE")
        ExportCopyFormatField(ResultIn, gFieldMapping.CompanyCode, ResultOut, "COMPANYCODE")
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorAccountNumber, ResultOut, "ACCOUNTNUMBER")
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorBankNumber, ResultOut, "BANKCODE")
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorIBAN, ResultOut, "IBAN")
        ' SAPCreditorId pads with leading zeros to 10 characters, so 4711 becomes 0000004711.
        ' Longer ids pass through unchanged.
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorId, ResultOut, "CREDITORID", EFieldFormat.SAPCreditorId)
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorName, ResultOut, "CREDITORNAME")
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorSalesTaxId, ResultOut, "SALESTAXID")
        ExportCopyFormatField(ResultIn, gFieldMapping.CreditorTaxId, ResultOut, "VATNR")
        ExportCopyFormatField(ResultIn, gFieldMapping.Currency1, ResultOut, "CURRENCY")
        ' Amount fields use SAPCurrency, which is applied in place after the value is copied.
        ExportCopyFormatField(ResultIn, gFieldMapping.Discount, ResultOut, "DISCOUNTAMOUNT", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.DocumentDate, ResultOut, "INVOICEDATE", EFieldFormat.SAPDate)
        ' DOCTYPE is copied without a format. Its length is checked only after all copies are
        ' done.
        ExportCopyFormatField(ResultIn, gFieldMapping.DocumentType, ResultOut, "DOCTYPE")

        ExportCopyFormatField(ResultIn, gFieldMapping.ExtraCharges, ResultOut, "EXTRACHARGES1", EFieldFormat.SAPCurrency)

        ExportCopyFormatField(ResultIn, gFieldMapping.GrossAmount, ResultOut, "GROSSAMOUNT", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.InvoiceNumber, ResultOut, "INVOICENUMBER")
        ExportCopyFormatField(ResultIn, gFieldMapping.LastUser, ResultOut, "LASTUSER")
        ' SAPBool turns J into W and N into F. Because of the blank-to-J default above, an empty
        ' lock flag exports as W.
        ExportCopyFormatField(ResultIn, gFieldMapping.LockIndicator, ResultOut, "DOCLOCK", EFieldFormat.SAPBool)

        ExportCopyFormatField(ResultIn, gFieldMapping.NetAmount1, ResultOut, "NETAMOUNT1", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.NetAmount2, ResultOut, "NETAMOUNT2", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.NetAmount3, ResultOut, "NETAMOUNT3", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.NetAmount4, ResultOut, "NETAMOUNT4", EFieldFormat.SAPCurrency)

        ExportCopyFormatField(ResultIn, gFieldMapping.OrderNumber, ResultOut, "GLOBALORDERNUMBER")

        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget1Amount, ResultOut, "V1AMOUNT", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget1Date, ResultOut, "V1DATE", EFieldFormat.SAPDate)
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget1Days, ResultOut, "V1DAYS")
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget1Percent, ResultOut, "V1PER", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget2Amount, ResultOut, "V2AMOUNT", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget2Date, ResultOut, "V2DATE", EFieldFormat.SAPDate)
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget2Days, ResultOut, "V2DAYS")
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTarget2Percent, ResultOut, "V2PER", EFieldFormat.SAPCurrency)
        ' The net payment date is copied as plain text. The V1 and V2 dates are converted by
        ' SAPDate.
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTargetNetDate, ResultOut, "VNDATE")
        ExportCopyFormatField(ResultIn, gFieldMapping.PaymentTargetNetDays, ResultOut, "VNDAYS")

        ExportCopyFormatField(ResultIn, gFieldMapping.SAP_Project, ResultOut, "PROJECT")
        ExportCopyFormatField(ResultIn, gFieldMapping.SAP_R3Client, ResultOut, "R3CLIENT")
        ExportCopyFormatField(ResultIn, gFieldMapping.SAP_SysId, ResultOut, "SID")

        ExportCopyFormatField(ResultIn, gFieldMapping.ScanDate, ResultOut, "INVOICESCANDATE", EFieldFormat.SAPDate)
        ExportCopyFormatField(ResultIn, gFieldMapping.Search1, ResultOut, "SEARCH1")
        ExportCopyFormatField(ResultIn, gFieldMapping.Search2, ResultOut, "SEARCH2")
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxAmount1, ResultOut, "VATAMOUNT1", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxAmount2, ResultOut, "VATAMOUNT2", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxAmount3, ResultOut, "VATAMOUNT3", EFieldFormat.SAPCurrency)
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxAmount4, ResultOut, "VATAMOUNT4", EFieldFormat.SAPCurrency)

        ' Tax rates go through SAPTax, a separate routine from the SAPCurrency used for amounts.
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxRate1, ResultOut, "VATRATE1", EFieldFormat.SAPTax)
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxRate2, ResultOut, "VATRATE2", EFieldFormat.SAPTax)
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxRate3, ResultOut, "VATRATE3", EFieldFormat.SAPTax)
        ExportCopyFormatField(ResultIn, gFieldMapping.TaxRate4, ResultOut, "VATRATE4", EFieldFormat.SAPTax)

        ExportCopyFormatField(ResultIn, gFieldMapping.ValueOfGoods, ResultOut, "VALUEOFGOODS", EFieldFormat.SAPCurrency)
        ' ExportCopyFormatField reads ResultIn.Regions(FNameIn) without checking that it exists,
        ' so the optional service date is guarded here. Every other mapped field is expected to
        ' exist in the input.
        If ResultIn.Regions.ItemExists(gFieldMapping.ServiceDate) Then ExportCopyFormatField(ResultIn, gFieldMapping.ServiceDate, ResultOut, "SERVICEDATE", EFieldFormat.SAPDate)

        ' With full-text export on, FULLTEXT is first created and copied from the mapped field.
        ' ExportFillFullText then writes the document text into that same output field.
        If Globals.SPAP.Config.gl_ExportFulltext Then
            ExportCopyFormatField(ResultIn, gFieldMapping.ExportFullText, ResultOut, "FULLTEXT")
            ExportFillFullText(SuperDoc, ResultIn, ResultOut, "FULLTEXT")
        End If

        ' The check runs on the output, so it applies only when DOCTYPE was actually exported. A
        ' value of 4 or more characters stops the export.
        If ResultOut.Regions.ItemExists("DOCTYPE") Then
            If Len(ResultOut.Regions("DOCTYPE").ToField.Value.Text) > 3 Then Err.Raise(8, "Export", "DocType value is longer than 3 characters")
        End If

        ' An empty BARCODE is an error only when gl_BarcodeMustBeFound is set and BARCODE was
        ' exported at all.
        If Globals.SPAP.Config.gl_BarcodeMustBeFound Then
            If ResultOut.Regions.ItemExists("BARCODE") Then
                If Len(ResultOut.Regions("BARCODE").ToField.Value.Text) = 0 Then Err.Raise(8, "Export", "Barcode was not filled!")
            End If
        End If

        ' In SAP, DocID only allows max 20 characters. Dropping "#1" wich is fix
        Dim DocID As String
        ' Left keeps everything up to and including the first "#". For "ABC#1", InStr gives 4 and
        ' Left(…, 4) gives "ABC#". Ids without "#" are used whole.
        If InStr(SuperDoc.Id, "#") > 0 Then
            DocID = Left(SuperDoc.Id, InStr(SuperDoc.Id, "#"))
        Else
            DocID = SuperDoc.Id
        End If

        ' When archiving a document, DocId is needed in redirection vbs to load file into DCCS
        ' this routine vbs will only see the exported values!
        ' also the whole routine, and DCCS-server-Query will need the changes for Redirection.dox 
        Dim rField As Field = ResultOut.Regions.Create(gFieldMapping.DocId, Zendelor.AddIn.DRID.ERegionType.rtField).ToField
        ' Defaults to the current time. A BirthDate user property that parses as a date replaces
        ' it.
        Dim birthDate As Date = Now
        If IsDate(CoreApplication.CurrentJob.SuperDoc.UserProperty("BirthDate")) Then birthDate = CDate(CoreApplication.CurrentJob.SuperDoc.UserProperty("BirthDate"))
        ' This is the fraction of the day in the OLE date value; for example, 18:00 gives 0.75.
        ' Option Strict Off lets the Double be stored as its string form.
        Dim dayFraction As String = Now.ToOADate - Fix(Now.ToOADate)
        ' The DocId is the trimmed id, the birth date and the day fraction joined by "-". Exports
        ' of the same document at different times of day therefore get different ids.
        rField.Value.Text = DocID & "-" & CoreApplication.Utilities.DateFromVariant(birthDate) & "-" & dayFraction
        rField.State = EState.stConfirmed

        ' Write the fitting block  also for the document in the intranetdirectory, else have to write it again
        gSPCore.SaveDocModelProperty(SuperDoc, "ExpDocId", rField.Value.Text, False)

        ' ArchivId must be set after DocId, because its reset if - if not set in script
        Dim ArchivId As String = gSPCore.LoadDocModelProperty(SuperDoc, "ArchivID", "")
        ' The stored ArchivID only fills an ARCHIVID that came out of the copy empty. A value from
        ' the recognized field wins. Nothing is filled when the copy above did not create ARCHIVID.
        If ArchivId Is Nothing Then ArchivId = ""
        If ResultOut.Regions.ItemExists("ARCHIVID") Then
            Dim fld As Field = ResultOut.Regions("ARCHIVID").ToField
            If fld.Value.Text = "" Then fld.Value.Text = ArchivId
        End If


        ' EXPDATETIME is added whatever the enabled-field settings are, and it is confirmed like
        ' DocId.
        Dim expDateTime As Field = ResultOut.Regions.Create("EXPDATETIME", Zendelor.AddIn.DRID.ERegionType.rtField).ToField
        expDateTime.Value.Text = ExportFormat_ExpDateTime()
        expDateTime.State = EState.stConfirmed

        'WRITE-KEY-VALUE
        ExportAddKeyValue(SuperDoc, ResultIn, ResultOut)

        ' -----------------------------------------------------------------------------------------------------------
        ' A.
        ' ROB  - Invoice for doc type with reference to an order     
        ' RMB  - Invoice for doc type without reference to an order -> free
        ' GOB  - Invoice pro forma for doc type with reference to an order    -> return
        ' GMB  - Invoice pro forma for doc type without reference to an order -> free
        ' Write only a table of positions if:
        '   1. a position table should be anyway (Config[gl_ExportDisabledFields] = true or TableOfPositionData is enabled) and the document type != "ROB"
        ' -----------------------------------------------------------------------------------------------------------

        Dim PositionTableIsEnabledby_Config_gl_ExportDisabledFields_And_EnabledFields_TableOfPositionData As Boolean = ((Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled()) <> False)

        Dim hd_doctype As String

        ' ----------------------------------------------------------------------------------------------------------------
        ' Check special case with anagolous Doc Types(no need to check D1 and D2, becauae they are DCS Doc Types Names)
        ' ----------------------------------------------------------------------------------------------------------------
        If (Globals.SPAP.Config.gl_Invoice_ROB = Globals.SPAP.Config.gl_Invoice_RMB) Or (Globals.SPAP.Config.gl_Invoice_GOB = Globals.SPAP.Config.gl_Invoice_GMB) Then
            log_error("OnExport_Invoices_CreateSAPResultOut", "Document type with or without order reference are the same. ????")
        ElseIf PositionTableIsEnabledby_Config_gl_ExportDisabledFields_And_EnabledFields_TableOfPositionData Then
            ' Piece of code to check the doc type
            If ResultIn.Regions.ItemExists(gFieldMapping.DocumentType) Then
                hd_doctype = ResultIn.Regions(gFieldMapping.DocumentType).ToField.Value.Text

                ' Only a document type of at least 3 characters is compared. Shorter values never
                ' match, so the table is kept.
                If Len(hd_doctype) >= 3 Then
                    If (hd_doctype = Globals.SPAP.Config.gl_Invoice_ROB) Or (hd_doctype = Globals.SPAP.Config.gl_Invoice_GOB) Then
                        ' With gl_ExportNoTableIfROB set, an order-referenced type (the ROB or GOB
                        ' code) exports no position table. RMB and GMB documents keep it.
                        If Globals.SPAP.Config.gl_ExportNoTableIfROB Then
                            PositionTableIsEnabledby_Config_gl_ExportDisabledFields_And_EnabledFields_TableOfPositionData = False
                        End If
                    End If
                End If
            End If ' If ResultIn.Regions.ItemExists(gFieldMapping.DocumentType) Then
        End If

        If PositionTableIsEnabledby_Config_gl_ExportDisabledFields_And_EnabledFields_TableOfPositionData Then
            ' Columns use the same gate as header fields. gl_ExportDisabledFields forces every
            ' column in; otherwise a column appears only when its position field is enabled.
            Dim tableTo As Zendelor.AddIn.DRID.Table = ResultOut.Regions.Create(gFieldMapping.TableOfPositionData, Zendelor.AddIn.DRID.ERegionType.rtTable).ToTable

            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosOrderNumber.isEnabled Then tableTo.Columns.Create("ORDERNUMBER", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosOrderItem.isEnabled Then tableTo.Columns.Create("ORDERITEM", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosQuantity.isEnabled Then tableTo.Columns.Create("ORDERQUANTITY", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosQuantityUnit.isEnabled Then tableTo.Columns.Create("ORDERQUANTITYUNIT", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosSinglePrice.isEnabled Then tableTo.Columns.Create("ORDERSINGLENETAMOUNT", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosDiscountRate.isEnabled Then tableTo.Columns.Create("ORDERDISCOUNTRATE", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosDiscount.isEnabled Then tableTo.Columns.Create("ORDERDISCOUNT", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosExtraCharge.isEnabled Then tableTo.Columns.Create("ORDERSURCHARGE", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosPricingUnit.isEnabled Then tableTo.Columns.Create("ORDERPRICEUNIT", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosTotalNetAmount.isEnabled Then tableTo.Columns.Create("ORDERFULLNETAMOUNT", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosArticleText.isEnabled Then tableTo.Columns.Create("ORDERTEXT", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosArticleNumber.isEnabled Then tableTo.Columns.Create("ORDERMATNR", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosCostCenter.isEnabled Then tableTo.Columns.Create("ORDERCOSTCENTER", Zendelor.AddIn.DRID.ERegionType.rtField)
            If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.PosGLAccount.isEnabled Then tableTo.Columns.Create("ORDERGLACCOUNT", Zendelor.AddIn.DRID.ERegionType.rtField)

            ' Rows are copied only when the input position table is enabled. With
            ' gl_ExportDisabledFields alone, the output gets the column layout but no rows.
            If Globals.SPAP.Config.EnabledFields.TableOfPositionData.isEnabled Then
                Dim tableFrom As Zendelor.AddIn.DRID.Table = ResultIn.Regions(gFieldMapping.TableOfPositionData).ToTable
                For Each rowFrom As Row In tableFrom.Rows
                    Dim rowTo As Row = tableTo.Rows.Create(-1)

                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosOrderNumber, rowTo, "ORDERNUMBER")
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosOrderItem, rowTo, "ORDERITEM")
                    ' Quantity uses SAPQuantity, and prices and discounts use SAPCurrency. Pricing
                    ' unit, texts and account fields stay unformatted.
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosQuantity, rowTo, "ORDERQUANTITY", EFieldFormat.SAPQuantity)
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosQuantityUnit, rowTo, "ORDERQUANTITYUNIT")
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosSinglePrice, rowTo, "ORDERSINGLENETAMOUNT", EFieldFormat.SAPCurrency)
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosDiscountRate, rowTo, "ORDERDISCOUNTRATE", EFieldFormat.SAPCurrency)
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosDiscount, rowTo, "ORDERDISCOUNT", EFieldFormat.SAPCurrency)
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosExtraCharge, rowTo, "ORDERSURCHARGE", EFieldFormat.SAPCurrency)
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosPricingUnit, rowTo, "ORDERPRICEUNIT")
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosTotalNetAmount, rowTo, "ORDERFULLNETAMOUNT", EFieldFormat.SAPCurrency)
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosArticleText, rowTo, "ORDERTEXT")
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosArticleNumber, rowTo, "ORDERMATNR")
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosCostCenter, rowTo, "ORDERCOSTCENTER")
                    ExportCopyFormatTableField(rowFrom, gFieldMapping.PosGLAccount, rowTo, "ORDERGLACCOUNT")

                    ' The bounding box and sheet reference are copied so each exported row still
                    ' points to the same place on the same page as its source row.
                    rowTo.BoundingBox.Assign(rowFrom.BoundingBox)

                    Call rowTo.SetSheetRef(rowFrom.SheetIndex, rowFrom.SheetSide)

                    ' Now load the positiontext for this row (if enabled)
                    'Move this only, after the eventual correctionss

                    If Globals.SPAP.Config.EnabledFields.PosArticleText.isEnabled Then
                        ' Position text is extracted from the document only when it is not to be
                        ' loaded from the transaction and extraction is on. Otherwise ORDERTEXT
                        ' keeps the value copied above.
                        If Not Globals.SPAP.Config.gl_LoadPosTextFromTransaction And Globals.SPAP.Config.gl_ExportExtractPositionText Then
                            ExportPosFillText(SuperDoc, ResultIn, rowTo, "ORDERTEXT")
                        End If
                    End If
                Next
            End If
        End If ' PositionTableIsEnabledby_Config_gl_ExportDisabledFields_And_EnabledFields_TableOfPositionData Then

        ' Load only Document RegionsmMessages if "REgionMessages" is not listed in the RegionTemplate file
        If Not App.Config.CID.RegionTemplates.ItemExists(gFieldMapping.RegionMessages) Then
            ' Write DocumentMalfunction Regionmessages only in case if the DocumentMalvunction is not listed in the Region template file
            ' if the region is not the RegionTemplate file, because the base document has to be only borrowed(provided) its content !!!
            ' Additional not recognized fields are eventually adjunted to the DocumentMalfunctionfield
            ' so lets finde the Region and delete its Regiontags
            Dim rt As CRegionTagManager = CRegionTagManager.GetNewCRegionTagManager()
            ' Regionname is set through the class, not through rt, so it is shared state. It
            ' points at CREDITORID for the clear call and is then set to the configured messages
            ' region name.
            CRegionTagManager.Regionname = "CREDITORID"
            ' ResultOut must contain CREDITORID here. The copy above creates it only when that
            ' field is enabled or gl_ExportDisabledFields is set.
            rt.ClearRegionTags(ResultOut.Regions("CREDITORID"))
            CRegionTagManager.Regionname = Globals.SPAP.Config.gl_RegionNameMessages
        End If

        log_debug("OnExport_Invoices_CreateSAPResultOut", "done")

        Return True
    End Function


    ''' <summary>
    ''' Copies one header field into the output under its SAP name, or does nothing unless
    ''' gl_ExportDisabledFields is set or FNameIn is enabled. An empty FNameIn still creates an
    ''' empty output field and logs a debug line, so the SAP layout keeps that name. Otherwise the
    ''' input field must exist. Its value and sheet reference are taken over, alternatives are
    ''' cleared, and the format is applied in place.
    ''' </summary>
    Private Sub ExportCopyFormatField(ByVal ResultIn As RID, ByVal FNameIn As String, ByVal ResultOut As RID, ByVal FNameOut As String, Optional ByVal fieldFormat As EFieldFormat = EFieldFormat.None)
        If Globals.SPAP.Config.gl_ExportDisabledFields OrElse Globals.SPAP.Config.EnabledFields.IsEnabled(FNameIn) Then
            If FNameIn = "" Then log_debug("CopyField", "no mapping for target " & FNameOut)
            Dim fld As Field = ResultOut.Regions.Create(FNameOut, Zendelor.AddIn.DRID.ERegionType.rtField).ToField
            If FNameIn <> "" Then
                Dim fldI As Field = ResultIn.Regions(FNameIn).ToField
                fld.Assign(fldI)
                ' Sheet index and side are set explicitly after Assign so the output field refers
                ' to the same page as its source.
                fld.SheetIndex = fldI.SheetIndex
                fld.SheetSide = fldI.SheetSide
                ' Alternatives are cleared so the output holds only the single value that is
                ' formatted next.
                fld.Alternatives.Clear()
                ExportFormatField(fld, fieldFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies one cell between position-table rows. Unlike the header copy, it ignores
    ''' gl_ExportDisabledFields, so a column forced in by that flag stays empty unless its field is
    ''' enabled. A cell is copied only when both the source and the target regions are fields;
    ''' otherwise the target is left untouched.
    ''' </summary>
    Private Sub ExportCopyFormatTableField(ByVal rowIn As Row, ByVal fNameIn As String, ByVal rowOut As Row, ByVal fNameOut As String, Optional ByVal fieldFormat As EFieldFormat = EFieldFormat.None)
        If Globals.SPAP.Config.EnabledFields.IsEnabled(fNameIn) Then
            If fNameIn <> "" Then
                Dim fldOut As Field
                If rowOut.Regions(fNameOut).RegionType = Zendelor.AddIn.DRID.ERegionType.rtField Then
                    fldOut = rowOut.Regions(fNameOut).ToField
                Else
                    fldOut = Nothing
                End If

                Dim fldIn As Field
                If rowIn.Regions(fNameIn).RegionType = Zendelor.AddIn.DRID.ERegionType.rtField Then
                    fldIn = rowIn.Regions(fNameIn).ToField
                Else
                    fldIn = Nothing
                End If

                ' Both operands are plain Nothing tests, so the non-short-circuit And makes no
                ' call on a missing field.
                If Not IsNothing(fldOut) And Not IsNothing(fldIn) Then
                    fldOut.Assign(fldIn)
                    fldOut.SheetIndex = fldIn.SheetIndex
                    fldOut.SheetSide = fldIn.SheetSide
                    fldOut.Alternatives.Clear()
                    ExportFormatField(fldOut, fieldFormat)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the SAP format in place on the field's text. None, and any value not listed, leave
    ''' the text unchanged.
    ''' </summary>
    Private Sub ExportFormatField(ByVal Field As Field, ByVal fieldFormat As EFieldFormat)
        Select Case fieldFormat
            Case EFieldFormat.None
            Case EFieldFormat.SAPCreditorId
                Field.Value.Text = ExportLeftPad(Field.Value.Text, "0", 10)
            Case EFieldFormat.SAPBool
                ExportFormat_SAP_BOOL(Field)
            Case EFieldFormat.SAPCurrency
                ExportFormat_SAP_CURRENCY(Field)
            Case EFieldFormat.SAPDate
                ExportFormat_SAP_DATE(Field)
            Case EFieldFormat.SAPTax
                ExportFormat_SAP_TAX(Field)
            Case EFieldFormat.SAPQuantity
                ExportFormat_SAP_QUANTITY(Field)
        End Select
    End Sub
#Region "Fieldformat"
    ''' <summary>
    ''' Rewrites a date as year, month and day concatenated, using the parts that SplitDate returns
    ''' by reference. Empty text is left empty. A part left as Nothing becomes empty, so the result
    ''' gets shorter instead of raising an error.
    ''' </summary>
    Private Sub ExportFormat_SAP_DATE(ByVal Field As Field)

        Dim strDay As String = Nothing
        Dim strMonth As String = Nothing
        Dim strYear As String = Nothing

        If Field.Value.Text = "" Then Exit Sub
        CoreApplication.Utilities.SplitDate(Field.Value.Text, strYear, strMonth, strDay)

        Dim d As String
        If IsNothing(strDay) Then d = "" Else d = strDay
        Dim m As String
        If IsNothing(strMonth) Then m = "" Else m = strMonth
        Dim y As String
        If IsNothing(strYear) Then y = "" Else y = strYear

        Field.Value.Text = y & m & d
        Exit Sub
        'SAP Dateformat = "YYYYMMDD"
    End Sub
    ''' <summary>
    ''' Maps the lock flag without regard to case: j or J gives W, and n or N gives F. Any other
    ''' value, including empty, raises error 8 before the assignment below, so the field text is
    ''' left as it was.
    ''' </summary>
    Private Sub ExportFormat_SAP_BOOL(ByVal Field As Field)
        Dim retVal As String
        Dim value As String = UCase(Field.Value.Text)
        Select Case value
            Case "J" : retVal = "W"
            Case "N" : retVal = "F"
            Case Else
                retVal = ""
                Err.Raise(8, "Export", "Wrong BOOL Format, Field.Name=" & Field.Name & " Value=" & Field.Value.Text)
        End Select

        Field.Value.Text = retVal
    End Sub
    ''' <summary>
    ''' Prepends c to s, n minus Len(s) times. With s "4711", c "0" and n 10, six zeros are added,
    ''' giving "0000004711". A string of n or more characters is returned as it is, never cut. A
    ''' multi-character c is repeated whole, so the result can be longer than n.
    ''' </summary>
    Private Function ExportLeftPad(ByVal s As String, ByVal c As String, ByVal n As Integer) As String
        Dim strRes As String
        strRes = ""
        If Len(s) < n Then
            Dim k As Integer

            For k = 1 To n - Len(s)
                strRes = strRes & c
            Next
            strRes = strRes & s

            ExportLeftPad = strRes
        Else
            ExportLeftPad = s
        End If
    End Function
#End Region 'Fieldformat
#End Region 'Create RID 2
#End Region 'Export

End Class
End Namespace
