' Loads the add-in's SPAP settings into the shared globals.SPAP.Config object and passes them on
' to the shared engines. SetSPAPSystemConfig reads the environment and debug mask from the
' registry. While its done flag is still False, it fills the config from XConfig keys through
' gBooster. On every call it then recomputes derived flags, calls SetSPAPBatchConfig and rebuilds
' gTraining. SetSPAPBatchConfig reloads the per-batch document-model properties into the config
' and into Support.Batch, then applies debug switches through SetDebug. SetContextConfig depends
' on the batch default country set there, so it must run after batch config; the two
' ExecuteTableSearch overloads only forward to Utils.Table and log.
Imports Zendelor.AddIn
Imports Zendelor.AddIn.Dcore
Imports Zendelor.AddIn.DRID
Imports System.Globalization
Imports System.Reflection

Namespace SPAP
    ''' <summary>
    ''' ComVisible(False) keeps this class out of any COM type library generated for the assembly.
    ''' Together with Friend scope, that leaves it reachable only from managed code inside this
    ''' assembly.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Friend Class SPAPCore
        ''' <summary>
        ''' Turns on extra diagnostics in the shared engines according to the bits of
        ''' gl_SPAPDebugMask. SetSPAPSystemConfig reads that mask from the registry before
        ''' SetSPAPBatchConfig calls this method. Each bit is tested separately, so bits combine: a
        ''' mask of 10 (&amp;H2 + &amp;H8) enables booster debug mode and pattern checking but
        ''' leaves the context engine and XValuta alone. Switches are only ever turned on here,
        ''' never cleared. gDebug is raised to 1 only while it is still 0, so a higher existing
        ''' level is kept.
        ''' </summary>
        Private Sub SetDebug()
            ' Bit &H1 targets the context engine. AndAlso stops before the engine is touched when
            ' gContextEngine is Nothing, so an engine that is not yet assigned simply skips this
            ' step without an error.
            If (globals.SPAP.Config.gl_SPAPDebugMask And &H1) = &H1 AndAlso Not (IsNothing(gContextEngine)) Then
                gContextEngine.DebugMask = &H3
                If (gDebug = 0) Then gDebug = 1
                log_debug("##SPAP debug mode##", "ConText engine DebugMask = 3")
            End If

            ' Bit &H2 switches on the booster's own debug mode. As with bit &H1, it is skipped
            ' quietly when gBooster is Nothing.
            If (globals.SPAP.Config.gl_SPAPDebugMask And &H2) = &H2 AndAlso Not (IsNothing(gBooster)) Then
                gBooster.DebugModus = True
                If (gDebug = 0) Then gDebug = 1
                log_debug("##SPAP debug mode##", "Booster debug mode")
            End If

            ' Bit &H4 reaches one level deeper, so gDBooster and then its XValuta member are both
            ' checked for Nothing, in that order, before the property is set. The log text names
            ' this the payment finder.
            If (globals.SPAP.Config.gl_SPAPDebugMask And &H4) = &H4 AndAlso Not (IsNothing(gDBooster)) AndAlso Not (IsNothing(gDBooster.XValuta)) Then
                gDBooster.XValuta.DebugModus = True
                If (gDebug = 0) Then gDebug = 1
                log_debug("##SPAP debug mode##", "Paymentfinder debug mode")
            End If

            ' Bit &H8 sets CheckPattern on the booster rather than a debug flag. The log message
            ' describes this as the language transformer's raise-error mode.
            If (globals.SPAP.Config.gl_SPAPDebugMask And &H8) = &H8 AndAlso Not (IsNothing(gBooster)) Then
                gBooster.CheckPattern = True
                If (gDebug = 0) Then gDebug = 1
                log_debug("##SPAP debug mode##", "Language transformer debug mode (raise error mode)")
            End If
        End Sub

        Friend Sub New(ByVal CtxAcc_Pay As Context_AccPay)

        End Sub

        ''' <summary>
        ''' Fills globals.SPAP.Config in two phases. The registry values and amount separators are
        ''' re-read on every call. The large XConfig block runs only while
        ''' gl_ConfigeDynamicGlobal_Fullfilled is False and sets that flag True at its end, so later
        ''' calls skip it. The INIT 2 steps then run on every call: they recompute the
        ''' company-code-via-receiver flag and reload batch properties through SetSPAPBatchConfig,
        ''' which needs the default country and queue names set above. They also pick the messages
        ''' region and create a fresh gTraining.
        ''' </summary>
        Public Sub SetSPAPSystemConfig(ByVal Ctx_AccPay As Context_AccPay)
            ' Inside this With block every leading dot refers to globals.SPAP.Config, the one
            ' settings object that SetSPAPBatchConfig, SetContextConfig and SetDebug also read.
            With globals.SPAP.Config
                ' ###############################################################################
                ' ####################################################################################################################################
                ' Load special SP_AP config, must be here to configure the differnce between a TEST and PRODUCTION System (1/0)
                ' ####################################################################################################################################
                ' ####################################################################################################################################
                .gl_System_Environment = CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\Context\SPAP", "Environment", 0))
                ' Both registry reads end up as 0 when nothing is configured. GetValue returns the
                ' supplied default 0 when the value name is absent and Nothing when the key is
                ' absent, and CInt(Nothing) is 0. The environment later decides which side of each
                ' queue pair EnvironmentQueue returns, and the mask drives SetDebug.
                .gl_SPAPDebugMask = CInt(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Zendelor\Jalnevo\Context\SPAP", "DebugMask", 0))

                ' The separators are configured as numeric character codes and turned into
                ' characters with ChrW. Both are refreshed on every call, outside the once-only
                ' block.
                .gl_AmountSeparator1 = ChrW(CoreApplication.Config.CID.BaseConfiguration.Verify.AmountSeparator1)
                .gl_AmountSeparator2 = ChrW(CoreApplication.Config.CID.BaseConfiguration.Verify.AmountSeparator2)

                ' Receives the raw table search mode further down, before it is handed to the
                ' table search mode object as text.
                Dim dummyInt As Integer
                ' Guard for the once-only block. The flag is set True only as the block's last
                ' statement, so if any read throws, the flag stays False and the next call starts
                ' again from LoadXConfig.
                If Not (.gl_ConfigeDynamicGlobal_Fullfilled) Then
                    ' LoadXConfig must run before any GetXConfigValue call in this block. Each of
                    ' those calls receives the key, a second value (usually the field's current
                    ' value), a description text and a fourth argument, and its return value
                    ' replaces the field.
                    gBooster.LoadXConfig()
                    ' ****************************************************************************
                    ' NOTE
                    ' ADD HERE ONLY CONFIG PARAMETARS THAT CAN BE SELECTED BY USER DURING SESSION
                    ' ****************************************************************************
                    .gl_LanguageIsoCode = gBooster.GetXConfigValueString("Language", .gl_LanguageIsoCode, "Language of the SP system", "1")
                    .gl_LanguageUseDynamic = gBooster.GetXConfigValueBoolean("Language_Dynamic", .gl_LanguageUseDynamic, "Switch languages user dependend, if available in config", "1")
                    ' The tolerance is read as a Double and later becomes the context engine's
                    ' ArithmeticTolerance in SetContextConfig.
                    .gl_AllowedTolerance = gBooster.GetXConfigValueDouble("Currency_Tolerance", .gl_AllowedTolerance, "Allowed tolerance of currency of field constrain", "1")
                    .gl_RechnungsdatumSetzenWennLeer = gBooster.GetXConfigValueBoolean("InvoiceDate_CreateIfEmpty", .gl_RechnungsdatumSetzenWennLeer, "If field Is empty Then create the Invoice Date= today", "1")
                    .gl_ErlaubteRechnungsdatumAbweichung = gBooster.GetXConfigValueInteger("InvoiceDate_Tolerance", .gl_ErlaubteRechnungsdatumAbweichung, "If <>-1 Then maximum tolerance of days", "1")

                    .gl_AllowEmptyTableIfOrderRef = gBooster.GetXConfigValueBoolean("Table_Allow_Empty_Table_if_order_reference", .gl_AllowEmptyTableIfOrderRef, "If order reference exists than allow empty table", "1")
                    .gl_AllowEmptyTableWithoutOrderRef = gBooster.GetXConfigValueBoolean("Table_Allow_Empty_Table_without_order_reference", .gl_AllowEmptyTableWithoutOrderRef, "If no order reference than allow empty table", "1")
                    .gl_ErlaubeLeereBestPos = gBooster.GetXConfigValueBoolean("Table_Allow_Empty_Order_Positions", .gl_ErlaubeLeereBestPos, "If no order reference than allow empty order positions", "1")

                    .gl_ApproveDocTypeIfNoOrderRef = gBooster.GetXConfigValueBoolean("Approve_DocType_IfNoOrderReference", .gl_ApproveDocTypeIfNoOrderRef, "If no order reference, than user must approve document type", "1")
                    ' Whatever is read here for SAP reformatting, the value is forced back to
                    ' False further down when the application is AnalyzeOEM.
                    .gl_ExportFuerSAPUploadUmformatieren = gBooster.GetXConfigValueBoolean("Reformated_SAP_Upload", .gl_ExportFuerSAPUploadUmformatieren, "Export should be reformated for SAP Upload", "1")
                    .gl_ExportFulltext = gBooster.GetXConfigValueBoolean("Export_Full_Text", .gl_ExportFulltext, "Extract full text (Only on SAP Reformated!)", "1")

                    .gl_LoadPosTextFromTransaction = gBooster.GetXConfigValueBoolean("Table_Position_Text_From_Transaction", .gl_LoadPosTextFromTransaction, "If Positions could be matched, take text from master_transaction", "1")
                    .gl_LoadPosArticleNumberFromTransaction = gBooster.GetXConfigValueBoolean("Table_ArticleNumber_From_Transaction", .gl_LoadPosArticleNumberFromTransaction, "If Positions could be matched, take text from master_transaction ", "1")
                    .gl_LoadPosQuantityUnitFromTransaction = gBooster.GetXConfigValueBoolean("Table_QuantityUnit_From_Transaction", .gl_LoadPosQuantityUnitFromTransaction, "If Positions could be matched, take price unit from master_transaction ", "1")

                    .gl_ExportSAPDecimals = gBooster.GetXConfigValueInteger("Reformated_SAP_Decimals", .gl_ExportSAPDecimals, "Maximum number of decimals exported for quantity field in table when using reformated SAP Export", "1")
                    .gl_ExportExtractPositionText = gBooster.GetXConfigValueBoolean("Table_Position_Extract_Text", .gl_ExportExtractPositionText, "If Positionsinformation is found, extract information around (NOT Pos from Master_Transaction)", "1")
                    .gl_ExportNoTableIfROB = gBooster.GetXConfigValueBoolean("Table_NoExportIfNoOrderReference", .gl_ExportNoTableIfROB, "If SAP Format and no order reference do not export table", "1")
                    .gl_ExportWriteCreditorIdToPDB = gBooster.GetXConfigValueBoolean("Export:WriteCreditorIdToPDB", .gl_ExportWriteCreditorIdToPDB, "Write CreditorId to PDB as custom key/value with 'CreditorId' as key", "1")

                    ' The routing keys here, plus the fingerprint, barcode and variable-barcode
                    ' splitter keys below, pass gl_ConfigeDynamic_Routing as the fourth argument
                    ' instead of the literal "1" used by most keys. The attachment-barcode keys
                    ' pass gl_ConfigeDynamic_Attachment.
                    .gl_RouteApprovedDocumentsToExport = gBooster.GetXConfigValueBoolean("Route_Approved_Docs2Export", .gl_RouteApprovedDocumentsToExport, "WFCFG.XML: If Doc is approved, than split document from batch and send it to export", .gl_ConfigeDynamic_Routing)
                    .gl_SplitEveryDocumentToSingleBatch = gBooster.GetXConfigValueBoolean("Route_Split_Every_Doc2Single_Batch", .gl_SplitEveryDocumentToSingleBatch, "WFCFG.XML: If Batch is approved, than batch is splitted befor Export each Doc is splitted into a single Batch", .gl_ConfigeDynamic_Routing)
                    .gl_DoNotSplitAfterAnalyze = gBooster.GetXConfigValueBoolean("Do_Not_Split_After_Analyze", .gl_DoNotSplitAfterAnalyze, "WFCFG.XML: If a Doc is approved, do not split it from a batch after analyze. It will be splitted after Verify", .gl_ConfigeDynamic_Routing)

                    ' CONSTRAIN
                    .gl_SetCreditorInformationOnlyNameZipCityCountry = gBooster.GetXConfigValueBoolean("Constrain_SetCreditorInformation_OnlyNameZipCityCountry", .gl_SetCreditorInformationOnlyNameZipCityCountry, "The constrain should only fill, based on master data, name, zip, city and country of creditor", "1")
                    .gl_CheckPosSum_TableAlso = gBooster.GetXConfigValueBoolean("Constrain_CheckPosSum_ErrorState2Table", .gl_CheckPosSum_TableAlso, "Copy the error messages also to the table", "1")
                    .gl_CheckCreditorOdernumber = gBooster.GetXConfigValueBoolean("Constrain_CheckCreditorIdAndOrdernumber", .gl_CheckCreditorOdernumber, "(true) check if ordernumber and creditorid fits", "1")

                    ' TAX RULES
                    .gl_WeakTaxRules = gBooster.GetXConfigValueBoolean("SalesTax_WeakTaxRules", .gl_WeakTaxRules, "Vat reference is fullfilled if a char is filled in vat/tax regions", "1")
                    .gl_AllowAnyUstId = gBooster.GetXConfigValueBoolean("SalesTax_AllowAnyVatNo", .gl_AllowAnyUstId, "(Only if VatNo_WeakTaxRules = false) If false the VatNo must be same as in the lfa1", "1")

                    .gl_LFA1_Germany = gBooster.GetXConfigValueString("SalesTax_Country_Code_Germany_MasterCreditor", .gl_LFA1_Germany, "What is the country code for germany in the lfa1 csv file?", "1")

                    .gl_CheckOwnTaxId = gBooster.GetXConfigValueBoolean("SalesTax_CheckOwnVatNo", .gl_CheckOwnTaxId, "If true, own VAT Reg No must be found while vat rate = 0 or vendor country <> default country", "1")

                    .gl_TaxRules = gBooster.GetXConfigValueBoolean("SalesTax_activate", .gl_TaxRules, "If true, tax number or VAT No has to be found, else disabled", "1")
                    .gl_VatID_RE_Search = gBooster.GetXConfigValueBoolean("SalesTax_RE_VatNo_Search", .gl_VatID_RE_Search, "Searches for format valid VatNo and split result to OwnVatNo and VatNo", "1")
                    .gl_VatId_CheckIDFormat = gBooster.GetXConfigValueBoolean("SalesTax_CheckVatNoFormat", .gl_VatId_CheckIDFormat, "Check if VatNo are well formated", "1")
                    .gl_OnlyVatIdCheck = gBooster.GetXConfigValueBoolean("SalesTax_CheckOnlyVatNo", .gl_OnlyVatIdCheck, "VatNo must be filled and checks are reduced to this", "1")

                    .gl_Tax_VatRegNo_Search = gBooster.GetXConfigValueBoolean("TAX:SalesVATRegNo:Search", .gl_Tax_VatRegNo_Search, "Activate search for creditor sales tax id", "1")
                    .gl_Tax_TaxNumber_Search = gBooster.GetXConfigValueBoolean("TAX:TaxNumber:Search", .gl_Tax_TaxNumber_Search, "Activate search for creditor local tax number", "1")
                    .gl_Tax_OwnVatRegNo_Search = gBooster.GetXConfigValueBoolean("TAX:OwnVATRegNo:Search", .gl_Tax_OwnVatRegNo_Search, "Activate search for own sales tax id", "1")

                    .gl_VatID_ApproveNotCheckableVatIDs = gBooster.GetXConfigValueBoolean("SalesTax_RE_VatNo_Search_ApproveNotCheckableUIDs", .gl_VatID_ApproveNotCheckableVatIDs, "If well formed vat reg no.s where found, approvement is needed ", "1")
                    .gl_UseExtendedTaxSet = gBooster.GetXConfigValueBoolean("SalesTax_UseExtendedTaxSet", .gl_UseExtendedTaxSet, "TRUE=Support the validation of up to 10 tax rates, FALSE=Support the validation of up to 4 tax rates", "1")
                    .gl_VatID_SearchCountries = gBooster.GetXConfigValueString("SalesTax_SearchCountries", .gl_VatID_SearchCountries, "List of countries for which the VatID search is done", "1")
                    .gl_VatID_CountryCodeOptional = gBooster.GetXConfigValueString("SalesTax_CountryCodeOptional", .gl_VatID_CountryCodeOptional, "List of countries for which the VatID search also accepts IDs without country code", "1")
                    ' INVOICE NUMBER
                    .gl_ClearingOfInvoiceNumber = gBooster.GetXConfigValueBoolean("InvoiceNumber_activated_clearing", .gl_ClearingOfInvoiceNumber, "User must approve the invoice number", "1")
                    .gl_NoClearingOfInvoiceNumberIfIsTrainedAndFilled = gBooster.GetXConfigValueBoolean("InvoiceNumber_is_found_through_training_no_clearing", .gl_NoClearingOfInvoiceNumberIfIsTrainedAndFilled, "If Invoice number must be cleared through user, than there is no need to clear it while it is learned", "1")

                    ' TABLE SEARCH
                    .gl_SimpleVerifyIfNoTableSearch = gBooster.GetXConfigValueBoolean("Use_Simple_Verify_if_no_Tablesearch", .gl_SimpleVerifyIfNoTableSearch, "Use a simple one pane Verify if ""TableSearch=N"" is specified", "1")

                    ' FIND RECEIVER
                    .gl_FindReceiver = gBooster.GetXConfigValueBoolean("Receiver_Search", .gl_FindReceiver, "If True the Receiver must be found", "1")
                    .gl_ReceiverSearchOrder = gBooster.GetXConfigValueString("Receiver_Search:Order", .gl_ReceiverSearchOrder, "Possible Search modes are DRE|DPRO", "1")
                    .gl_ReceiverSearch_SimpleValue = gBooster.GetXConfigValueString("Receiver_Search:SimpleValue", .gl_ReceiverSearch_SimpleValue, "Value of column Simple in Debitortable for addresse", "1")
                    ' The receiver settings are copied into gSPCore right after they are read.
                    ' Because this block runs only once, gSPCore keeps the values from that first
                    ' pass. ReceiverSearchSimpleMode comes from whether the Addressee field is
                    ' enabled, not from an XConfig key.
                    gSPCore.FindReceiver = .gl_FindReceiver
                    gSPCore.ReceiverSearchOrder = .gl_ReceiverSearchOrder
                    gSPCore.ReceiverSearchSimpleMode = .EnabledFields.Addressee.isEnabled
                    gSPCore.ReceiverSearchSimpleValue = .gl_ReceiverSearch_SimpleValue

                    ' Tax
                    .gl_Default_Tax_Rate1 = gBooster.GetXConfigValueString("Default_Tax_Rate_Value_1", .gl_Default_Tax_Rate1, "Use this value for vat rate 1 validation if vendor is not defined", "1")
                    .gl_Default_Tax_Rate2 = gBooster.GetXConfigValueString("Default_Tax_Rate_Value_2", .gl_Default_Tax_Rate2, "Use this value for vat rate 2 validation if vendor is not defined", "1")
                    .gl_Default_Tax_Rate3 = gBooster.GetXConfigValueString("Default_Tax_Rate_Value_3", .gl_Default_Tax_Rate3, "Use this value for vat rate 3 validation if vendor is not defined", "1")
                    .gl_Default_Tax_Rate4 = gBooster.GetXConfigValueString("Default_Tax_Rate_Value_4", .gl_Default_Tax_Rate4, "Use this value for vat rate 4 validation if vendor is not defined", "1")
                    .gl_CheckBankCountryCode = gBooster.GetXConfigValueBoolean("UseAlsoBankCountryAsValidTaxRate", .gl_CheckBankCountryCode, "The bank country code is used in Verify as valid rates", "1")
                    .gl_UseOnlyZeroTax = gBooster.GetXConfigValueBoolean("UseOnlyZeroTaxForInternationalShipment", .gl_UseOnlyZeroTax, "Use only 0% as valid tax rate for international shipments", "1")

                    ' *******************************************************************
                    ' DOCSPLITTER WITH FINGERPRINT
                    ' *******************************************************************
                    .gl_DocSplitterWithFingerprint = gBooster.GetXConfigValueBoolean("DocSplitter_Fingerprint_Activate", .gl_DocSplitterWithFingerprint, "A special page is used to split docs in a batch, if found it is splitted to a doc", .gl_ConfigeDynamic_Routing)
                    .gl_RouteDocSplitter2Trash = gBooster.GetXConfigValueBoolean("DocSplitter_Route2Trash", .gl_RouteDocSplitter2Trash, "The doc splitter document is cut out of the batch and routed to trash", .gl_ConfigeDynamic_Routing)

                    ' *******************************************************************
                    ' DOCSPLITTER WITH BARCODE
                    ' *******************************************************************
                    .gl_DocSplitBarcodeDetection = gBooster.GetXConfigValueBoolean("DocSplitter_ViaBarcode_activate", .gl_DocSplitBarcodeDetection, "Should be the barcode detections be activated to split documents in a batch", .gl_ConfigeDynamic_Routing)
                    ' Several separator barcodes can share one string. This method stores the
                    ' string as read and does not split it.
                    .gl_DocSplitterBarcodes = gBooster.GetXConfigValueString("DocSplitter_SeparatorPage_Barcode", .gl_DocSplitterBarcodes, "Separatorpage, if this value is not empty than this barcode will split the stream of pages, several barcodes can be onmitted with space", .gl_ConfigeDynamic_Routing)

                    ' *******************************************************************
                    ' VARIABLE BARCODE DETECTION
                    ' *******************************************************************
                    .gl_VariableBarcodeDocumentSplittingDetection = gBooster.GetXConfigValueBoolean("Barcode_SplitDocsViaVariableBarcodes", .gl_VariableBarcodeDocumentSplittingDetection, "If variable Barcodes are used for detection to determ first page of a document", .gl_ConfigeDynamic_Routing)
                    .gl_ValidVariableBarcodeRE = gBooster.GetXConfigValueString("Barcode_RE_4_VariableBarcode", .gl_ValidVariableBarcodeRE, "RE defines valid variable Barcodes for splitting", .gl_ConfigeDynamic_Routing)
                    .gl_VariableBarcodeSameValueIsValid = gBooster.GetXConfigValueBoolean("Barcode_Same_VariableBarcode", .gl_VariableBarcodeSameValueIsValid, "If the same barcode is used again", .gl_ConfigeDynamic_Routing)

                    ' *******************************************************************
                    ' ATTACHMENT BARCODE DETECTION
                    ' *******************************************************************
                    .gl_AttachmentBarcodeDetection = gBooster.GetXConfigValueBoolean("Barcode_Attachment_activate", .gl_AttachmentBarcodeDetection, "Use special Barcode to determ attachment", .gl_ConfigeDynamic_Attachment)
                    .gl_BarcodeAttachmentUsePropertyBarcodesFound = gBooster.GetXConfigValueBoolean("Barcode_Attachment_XScanClientBarcodesFound", .gl_BarcodeAttachmentUsePropertyBarcodesFound, "Use also barcodes delivert from XScanClient on page property level", .gl_ConfigeDynamic_Attachment)

                    ' The attachment barcode string is likewise stored whole, with any
                    ' space-separated values left together.
                    .gl_BarcodeAttachmentvalue = gBooster.GetXConfigValueString("Barcode_Attachment_Barcode", .gl_BarcodeAttachmentvalue, "Special Barcode value for attachment detection, several Barcodes are divied with space", .gl_ConfigeDynamic_Attachment)

                    ' *******************************************************************
                    ' MUST BE BARCODE FIELD
                    ' *******************************************************************
                    .gl_BarcodeMustBeFound = gBooster.GetXConfigValueBoolean("Barcode_Validation_Not_Empty", .gl_BarcodeMustBeFound, "For each Document a barcode must be found", "1")
                    ' *******************************************************************
                    ' DELETE ATTACHMENT SEPARATOR
                    ' *******************************************************************
                    .gl_DeleteAttachmentSeparator = gBooster.GetXConfigValueBoolean("Delete_Attachment_Separator", True, "The attachment separator Sheet will be marked as deleted", "1")

                    ' CONTEXTENGINE CONFIG
                    .gl_InvoiceNumberRegExp = gBooster.GetXConfigValueString("Context:InvoiceNumberRegExp", .gl_InvoiceNumberRegExp, "Invoice number search RegExp", "1")
                    .gl_OrderNumberRegExp = gBooster.GetXConfigValueString("Context:OrderNumberRegExp", .gl_OrderNumberRegExp, "Order number search RegExp for mode 0", "1")
                    .gl_OrderNumberSearchMode = gBooster.GetXConfigValueInteger("Context:OrderNumberSearchMode", .gl_OrderNumberSearchMode, "0=Keyword+RegExp, 1=DB-Lookup Stamm_Ekpo", "1")
                    ' FastMatcherOptions is read as a single integer, and SetContextConfig copies
                    ' it unchanged to Ctx_AccPay.FastMatcherOptions.
                    .gl_FastMatcherOptions = gBooster.GetXConfigValueInteger("Context:FastMatcherOptions", .gl_FastMatcherOptions, "-1=Off," + "0=On(Match by price),1=Match Quantity/Price,2=Match  Quantity/Price adjusting pricing unit,4=Match position If order has only one position,8=Adjust Quantity/Price/Pricing unit according To order", "1")
                    ' The extra and filter field lists are stored as single strings.
                    ' SetContextConfig later splits them on spaces into arrays.
                    .gl_FastMatcherExtraDBFields = gBooster.GetXConfigValueString("Context:FastMatcherExtraDBFields", .gl_FastMatcherExtraDBFields, "Extra database fields used in the fast matcher", "1")
                    .gl_FastMatcherFilterDBFields = gBooster.GetXConfigValueString("Context:FastMatcherFilterDBFields", .gl_FastMatcherFilterDBFields, "Database filter fields used in the fast matcher", "1")

                    ' gl_Default_Country is the project-wide fallback. SetSPAPBatchConfig derives
                    ' the per-batch gl_Batch_Default_Country from it, and only that batch value
                    ' reaches the context engine.
                    .gl_Default_Country = gBooster.GetXConfigValueString("Context:DefaultCountry", .gl_Default_Country, "Use Default_Country if no creditor is available, also used for Own VAT Reg No", "1")
                    ' The default currency is handed to the context engine's DefaultCurrency in
                    ' SetContextConfig. The quantity unit on the next line stays in the config.
                    .gl_Default_Currency = gBooster.GetXConfigValueString("Context:DefaultCurrency", .gl_Default_Currency, "Use Default_Currency if not found (Default=EUR)", "1")
                    .gl_Default_PosQuantityUnit = gBooster.GetXConfigValueString("Context:DefaultPosQuantityUnit", .gl_Default_PosQuantityUnit, "Default position quantity unit (Default=ST)", "1")

                    ' This flag is applied by reflection in SetContextConfig, and only when it is
                    ' True.
                    .gl_UseSignsInAmounts = gBooster.GetXConfigValueBoolean("Context:UseSignsInAmounts", .gl_UseSignsInAmounts, "Use Signs to identify negativ amounts", "1")
                    ' SetContextConfig consumes this flag: when True it sets the engine's
                    ' DebugMask to 3 and turns on booster debug mode.
                    .gl_Context_Debug = gBooster.GetXConfigValueBoolean("Context:Debug", .gl_Context_Debug, "DO NOT SET THIS TO TRUE IN PRODUCTION ENVIRONMENT!", "1")
                    ' Unlike most keys, this one and several below pass a literal default instead
                    ' of the field's current value, so the field's previous content is not passed
                    ' on. The others are leading zeros, company code on creditor id, company code
                    ' filter, the menu switches, static attachments and export of disabled fields.
                    .gl_Databaseless = gBooster.GetXConfigValueBoolean("Context:Databaseless", False, "Set this to true, if you do not want to use external master data files", "1")

                    .gl_Context_CreditorSearch = gBooster.GetXConfigValueString("Context:CreditorSearch:Config", .gl_Context_CreditorSearch,
                                                                                "Piped command to use different search modi: " & _
                                                                                "DEFAULT|" & _
                                                                                "XPRO1|XPRO2|XPRO12|XPRO34|XPRO345|" & _
                                                                                "EPRO1|EPRO2|EPRO12|EPRO34|EPRO345, " & _
                                                                                "optional set matchmode for XPRO/EPRO with brackets EPRO34(2,2) ", "1")
                    ' Leading-zero acceptance is pushed to the context engine by reflection in
                    ' SetContextConfig, only when True.
                    .gl_Creditor_Accept_Leading_Zeros = gBooster.GetXConfigValueBoolean("Creditor_Accept_Leading_Zeros", False, "Accept leading zeros in creditorid", "1")
                    .gl_Add_CompanyCode_To_CreditorId = gBooster.GetXConfigValueBoolean("Add_CompanyCode_To_CreditorId", False, "Add CompanyCode to CreditorId to store traininginformation", "1")

                    .gl_FilterOnCompanyCode = gBooster.GetXConfigValueBoolean("Context:CreditorSearch:FilterOnCompanyCode", True, "Filter creditors based on company code", "1")

                    ' Xvalut 
                    .gl_XValuta_ScanDateAsReference = gBooster.GetXConfigValueBoolean("PaymentTarget:ScanDateAsReference", .gl_XValuta_ScanDateAsReference, "Use ScanDate as calculating reference", "1")
                    .gl_IfNoTableSearch_OrderNumberMustBeEmpty = gBooster.GetXConfigValueBoolean("TableSearch:NoSearch:OrderNumberMustBeEmpty", .gl_IfNoTableSearch_OrderNumberMustBeEmpty, "If via batch property TableSearch is N, check if odernumber must be empty", "1")

                    ' AP Specific doctypes to be understand by the system
                    .gl_Invoice_RMB = gBooster.GetXConfigValueString("DocType:Invoice:RMB", .gl_Invoice_RMB, "Doc type for Invoice with corresponding PO Nr", "1")
                    .gl_Invoice_ROB = gBooster.GetXConfigValueString("DocType:Invoice:ROB", .gl_Invoice_ROB, "Doc type for Invoice without corresponding PO Nr", "1")
                    .gl_Invoice_GMB = gBooster.GetXConfigValueString("DocType:Invoice:GMB", .gl_Invoice_GMB, "Doc type for credit note with corresponding PO Nr", "1")
                    .gl_Invoice_GOB = gBooster.GetXConfigValueString("DocType:Invoice:GOB", .gl_Invoice_GOB, "Doc type for credit note without corresponding PO Nr", "1")

                    ' Option to expand Creditor alternatives
                    .gl_ExpandCreditorAlternatives = gBooster.GetXConfigValueBoolean("Verify:ExpandCreditorAlternatives", .gl_ExpandCreditorAlternatives, "Expands the region alternatives of creditor with name, zip and country", "1")
                    ' *******************************************************************
                    ' SMALL AMOUNT FINDER
                    .gl_UseSmallAmountFinder = gBooster.GetXConfigValueBoolean("UseSmallAmountFinder", .gl_UseSmallAmountFinder, "Activate the search for small amounts if no gross amount was found", "1")
                    ' Only a Double getter is used here, so the Decimal field is converted to
                    ' Double for the call and the result is converted back with CDec.
                    .gl_SmallAmountFinderMaxAmount = CDec(gBooster.GetXConfigValueDouble("SmallAmountFinderMaxValue", CDbl(.gl_SmallAmountFinderMaxAmount), "Maximum value to take into account as small amounts", "1"))
                    .gl_SmallAmountCheckForZeroRate = gBooster.GetXConfigValueBoolean("SmallAmountFinderCheckForZero", .gl_SmallAmountCheckForZeroRate, "Check or not if zero tax rate is allowed when running the small amount finder", "1")
                    ' *******************************************************************
                    ' SUPPORT FOR OLD SPECIAL ORDERSEARCH SEARCH CONFIGURATIONS
                    .gl_SF2Conf_CreditorEPRO = gBooster.GetXConfigValueString("CreditorSearchEPRO_SF2", .gl_SF2Conf_CreditorEPRO, "Search config EPRO", "1")
                    .gl_SF2Conf_CreditorXPRO = gBooster.GetXConfigValueString("CreditorSearchXPRO_SF2", .gl_SF2Conf_CreditorXPRO, "Search config XPRO", "1")
                    .gl_SF2Conf_DebitorDPRO = gBooster.GetXConfigValueString("RecipientSearch_SF2", .gl_SF2Conf_DebitorDPRO, "Search config DPRO", "1")
                    ' The DPRO search config string is passed to gSPCore as
                    ' ReceiverSearchSF2CompanyCode right after it is read, next to the other
                    ' receiver values set earlier.
                    gSPCore.ReceiverSearchSF2CompanyCode = .gl_SF2Conf_DebitorDPRO
                    .gl_SF2Conf_InvNo = gBooster.GetXConfigValueString("InvoiceNumber_SF2", .gl_SF2Conf_InvNo, "Search config InvoiceNo", "1")
                    .gl_SF2Conf_OrderNoMode0 = gBooster.GetXConfigValueString("OrderNumberMode0_SF2", .gl_SF2Conf_OrderNoMode0, "Search config OrderNo Mode0", "1")
                    .gl_SF2Conf_OrderNoMode1or2 = gBooster.GetXConfigValueString("OrderNumberMode1_SF2", .gl_SF2Conf_OrderNoMode1or2, "Search config OrderNo Mode1 or Mode2", "1")
                    .gl_SF2Conf_ServiceDate = gBooster.GetXConfigValueString("ServiceDate_SF2", .gl_SF2Conf_ServiceDate, "Search config ServiceDate", "1")
                    .gl_SF2Conf_DueDate = gBooster.GetXConfigValueString("DueDate_SF2", .gl_SF2Conf_DueDate, "Search config DueDate", "1")

                    .gl_SF2Conf_InvNoKey = gBooster.GetXConfigValueString("InvoiceNumberKey_SF2", .gl_SF2Conf_InvNoKey, "Search config InvoiceNo Key", "1")
                    .gl_SF2Conf_InvNoValue = gBooster.GetXConfigValueString("InvoiceNumberValue_SF2", .gl_SF2Conf_InvNoValue, "Search config InvoiceNo Value", "1")
                    .gl_SF2Conf_OrderNoMode0Key = gBooster.GetXConfigValueString("OrderNumberMode0_Key_SF2", .gl_SF2Conf_OrderNoMode0Key, "Search config OrderNo Key", "1")
                    .gl_SF2Conf_OrderNoMode0Value = gBooster.GetXConfigValueString("OrderNumberMode0_Value_SF2", .gl_SF2Conf_OrderNoMode0Value, "Search config OrderNo Value", "1")
                    ' END OF SUPPORT FOR OLD SEARCH CONFIGURATIONS
                    ' *******************************************************************

                    .gl_ShowOrderNumbers = gBooster.GetXConfigValueBoolean("Verify:ShowOrderNumbers", .gl_ShowOrderNumbers, "Show dropdown list with order numbers, can slow down verify if many order numbers", "1")

                    .gl_PrepareDBSearch_Copy_VatNo = gBooster.GetXConfigValueBoolean("Verify:PrepareDBSearch:CopyVatRegNo", .gl_PrepareDBSearch_Copy_VatNo, "Copies the found Vat number/Tax number into the dialog, not recommend if no or few vat numbers are in the master data", "1")
                    .gl_PrepareDBSearch_Copy_CompanyCode = gBooster.GetXConfigValueBoolean("Verify:PrepareDBSearch:CopyCompanycode", .gl_PrepareDBSearch_Copy_CompanyCode, "Copies the company code into the dialog, not recommend if the master data contains empty company code rows", "1")
                    .gl_PrepareDBSearch_Copy_CreditorId = gBooster.GetXConfigValueBoolean("Verify:PrepareDBSearch:CopyCreditorId", .gl_PrepareDBSearch_Copy_CreditorId, "Copies the creditor id into the dialog", "1")
                    .gl_PrepareDBSearch_HideBankAccount = gBooster.GetXConfigValueBoolean("Verify:PrepareDBSearch:HideBankAccount", .gl_PrepareDBSearch_HideBankAccount, "Don't show bank account and bank code in the DB dialog", "1")

                    .gl_ShowCreditorSpecificaOnlyInSupervisor = gBooster.GetXConfigValueBoolean("Verify:ShowCreditorSpecificsOnlyInSupervisor", .gl_ShowCreditorSpecificaOnlyInSupervisor, "If true only in Supervisor the creditor specifics are shown", "1")
                    .gl_ShowSubmenuOnlyInSupervisor = gBooster.GetXConfigValueBoolean("Verify:ShowSubmenuOnlyInSupervisor", .gl_ShowSubmenuOnlyInSupervisor, "If true only in Supervisor the sub menus are shown", "1")
                    .gl_OverrideMenuUserAccounts = gBooster.GetXConfigValueString("Verify:ShowSubmenuToSpecialWindowsUser", .gl_OverrideMenuUserAccounts, "Separated list (separator = |) of special windows users. If OnlySupervisor is activated, then this users will see all activated submenues", "1")

                    ' Menu Activated
                    .gl_ShowAltListAutomaticIfEmpty = gBooster.GetXConfigValueBoolean("Verify:ShowFieldAlternativesIfEmpty", .gl_ShowAltListAutomaticIfEmpty, "If an empty region gets empty or is empty show alternatives (if exists)", "1")

                    .gl_Info_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_Information", True, "Show submenu information in Verify/Supervisor", "1")
                    .gl_BoosterMain_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_FinishingMain", True, "Show submenu finishing main in Verify/Supervisor", "1")
                    .gl_BoosterMaster_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_FinishingMaster", True, "Show submenu finishing master in Verify/Supervisor", "1")
                    .gl_BoosterLearn_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_FinishingLearn", True, "Show submenu finishing learn in Verify/Supervisor", "1")
                    .gl_Training_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_Training", True, "Show submenu training in Verify/Supervisor", "1")
                    .gl_Clearing_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_Clearing", True, "Show submenu clearing in Verify/Supervisor", "1")
                    .gl_Functions_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_Functions", True, "Show submenu functions in Verify/Supervisor", "1")
                    .gl_Workflow_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_Workflow", True, "Show submenu workflow in Verify/Supervisor", "1")
                    .gl_Support_CreateMenu = gBooster.GetXConfigValueBoolean("Verify_Menu_Support", True, "Show submenu support in Verify/Supervisor", "1")

                    .gl_TrainingExists_OnDocEnter = gBooster.GetXConfigValueString("Verify:Training:OnDocEnter", .gl_TrainingExists_OnDocEnter, "Pair of values like ask|0, valid value nothing,ask,automatic and 0=all 1=today 2=SinceBatch 3=LastVerify", "1")
                    .gl_TrainingExists_OnNewValidLiefId = gBooster.GetXConfigValueString("Verify:Training:OnValidCreditor", .gl_TrainingExists_OnNewValidLiefId, "Pair of values like ask|0, valid value nothing,ask,automatic and 0=all 1=today 2=SinceBatch 3=LastVerify", "1")

                    .gl_StaticAttachments = gBooster.GetXConfigValueBoolean("Static_Attachments", False, "If TRUE all pages after the first attachment page will be marked as attachment and won't be analyzed", "1")
                    .gl_ExportDisabledFields = gBooster.GetXConfigValueBoolean("Export:ExportDisabledFields", False, "Export disabled fields", "1")

                    ' ******************************************************************
                    ' ZUGFeRD
                    ' ******************************************************************
                    .gl_ZUGFeRD_Import_Activate = gBooster.GetXConfigValueBoolean("ZUGFeRD:Import:Activate", .gl_ZUGFeRD_Import_Activate, "Activate import of ZUGFeRD data", "1")
                    .gl_ZUGFeRD_Import_DoSPAPSearches = gBooster.GetXConfigValueBoolean("ZUGFeRD:Import:DoSPAPSearches", .gl_ZUGFeRD_Import_DoSPAPSearches, "Perform SP AP integrated searches on fields not filled from ZUGFeRD data; table and footer fields will not be searched, even if this parameter is activated", "1")
                    .gl_ZUGFeRD_Import_SkipVerify = gBooster.GetXConfigValueBoolean("ZUGFeRD:Import:SkipVerify", .gl_ZUGFeRD_Import_SkipVerify, "Skip Verify when ZUGFeRD data was imported", "1")

                    .gl_MarkDoctypeOtherAsDelete = gBooster.GetXConfigValueBoolean("Verify:MarkDoctypeOtherAsDelete", .gl_MarkDoctypeOtherAsDelete, "Mark Non-Invoice (""Other"") documents as delete", "1")

                    ' Table_SearchMode is read as an integer with default 1 and passed as text to
                    ' ReadConfig_ProjectLevel. The batch TableSearch property is applied to the
                    ' same object later, in SetSPAPBatchConfig, through ReadConfig_BatchLevel.
                    dummyInt = gBooster.GetXConfigValueInteger("Table_SearchMode", 1, "Table search mode", "1")
                    .TableSearchMode.ReadConfig_ProjectLevel(dummyInt.ToString())

                    ' ******************************************************************
                    ' DACTYLOGRAM
                    ' ******************************************************************
                    .gl_Dactylogram_MinCharCount = gBooster.GetXConfigValueInteger("Dactylogram:MinCharCount", .gl_Dactylogram_MinCharCount, "Minimum number of characters needed for dactylogram; deactivates check for min 7 segments", "1")
                    ' The dactylogram minimum is forwarded to gSPCore immediately, like the
                    ' receiver settings.
                    gSPCore.MinDactylogramLength = .gl_Dactylogram_MinCharCount

                    ' ******************************************************************
                    ' ANALYZE
                    ' ******************************************************************
                    If (App.Name = "AnalyzeOEM") Then
                        ' The AnalyzeOEM needs a different flow
                        .gl_ExportFuerSAPUploadUmformatieren = False
                        ' These assignments come after the XConfig reads, so for AnalyzeOEM the
                        ' splitting options stay off whatever the configuration says. That covers
                        ' fingerprint, barcode and variable-barcode document splitting, and
                        ' routing splitter pages to trash.
                        .gl_DocSplitterWithFingerprint = False
                        .gl_RouteDocSplitter2Trash = False
                        .gl_DocSplitBarcodeDetection = False
                        .gl_VariableBarcodeDocumentSplittingDetection = False
                    End If

                    ' Each queue key holds a production|preproduction pair, and EnvironmentQueue
                    ' picks the side from gl_System_Environment. With the default
                    ' "Verify1|Verify1" both sides give Verify1. A configured "Verify1|Verify5"
                    ' gives Verify5 on a machine whose registry Environment is 1.
                    .gl_Env_Verification = EnvironmentQueue(gBooster.GetXConfigValueString("Environment_Verification", "Verify1|Verify1", "Production|Preproduction Queues", "1"), "Verify1")
                    .gl_Env_DocSeparator = EnvironmentQueue(gBooster.GetXConfigValueString("Environment_DocSeparator", "Verify3|Verify3", "Production|Preproduction Queues", "1"), "Verify3")
                    ' Both wait queues share the default "Verify2|Verify2", so unless configured
                    ' separately they resolve to the same queue name.
                    .gl_Env_Wait1 = EnvironmentQueue(gBooster.GetXConfigValueString("Environment_Wait1", "Verify2|Verify2", "Production|Preproduction Queues", "1"), "Verify2")
                    .gl_Env_Wait2 = EnvironmentQueue(gBooster.GetXConfigValueString("Environment_Wait2", "Verify2|Verify2", "Production|Preproduction Queues", "1"), "Verify2")

                    ' Marks the once-only block as done. From here on, further calls of this
                    ' method only run the registry reads, the separators and the INIT 2 steps.
                    .gl_ConfigeDynamicGlobal_Fullfilled = True
                End If

                ' *******************************************************************
                ' INIT 2
                ' *******************************************************************

                'INIT 2.1
                .gl_Find_CompanyCodeViaReceiver = False
                ' The flag is reset to False on every call. It becomes True only when receiver
                ' search is on, the component role contains Analyze, Verify or Supervisor or is
                ' empty, and the Addressee field is disabled. InStr returns a 1-based position or
                ' 0, so "> 0" means the text occurs anywhere in the role; a role named "Verify2"
                ' matches, for example. Or evaluates all three InStr calls, which has no side
                ' effects here.
                If .gl_FindReceiver AndAlso ((InStr(CoreApplication.ComponentRole, "Analyze") > 0) Or (InStr(CoreApplication.ComponentRole, "Verify") > 0) Or (InStr(CoreApplication.ComponentRole, "Supervisor") > 0) Or (CoreApplication.ComponentRole = "")) Then
                    ' The value is the negation of the Addressee field's enabled state. Enabling
                    ' that field turns this flag off even while receiver search is active.
                    .gl_Find_CompanyCodeViaReceiver = Not (.EnabledFields.Addressee.isEnabled)
                End If


                ' *******************************************************************
                'INIT 2.3
                SetSPAPBatchConfig()

                ' *******************************************************************
                'INIT 2.4
                ' if nothing assigned yet assign the creditor id region also for messages
                Dim regionMessages As String
                ' The mapped messages region is used as the default only if a region template of
                ' that name exists; otherwise messages share the creditor id region. Either way,
                ' the RegionName_Messages key can still replace the choice.
                If App.Config.CID.RegionTemplates.ItemExists(gFieldMapping.RegionMessages) Then
                    regionMessages = gFieldMapping.RegionMessages
                Else
                    regionMessages = gFieldMapping.CreditorId
                End If

                ' Unlike the keys in the once-only block, this lookup runs on every call, each
                ' time with the default computed just above.
                .gl_RegionNameMessages = gBooster.GetXConfigValueString("RegionName_Messages", regionMessages, "Name of the region that stores the validation messages", "1")

                ' Training class must be initiated always
                gTraining = New SPTraining(.EnabledFields, gBooster.GetXConfigValueString("Context:TrainingReferenceField", gFieldMapping.CreditorId, "Training reference field", "1"))

                ' Set MainEntity Id to the training reference field enabled in FieldMapping
                gFieldMapping.MainEntityId = gTraining.referenceField

                ' Set region
                gBooster.RegionName_TrainingId = gTraining.referenceField

            End With

        End Sub

        ''' <summary>
        ''' Chooses one queue name from a "production|preproduction" pair using
        ''' gl_System_Environment. SupportValue is returned in four cases: an empty string, a value
        ''' without a pipe, a split that does not give exactly two parts, or an environment other
        ''' than 0 or 1. For example, "Verify1|Verify5" gives Verify1 for environment 0 and Verify5
        ''' for 1. "A|B|C" splits into three parts, UBound is 2, and the fallback comes back.
        ''' </summary>
        Private Function EnvironmentQueue(ByVal ConfigValues As String, ByVal SupportValue As String) As String
            ' Assigning to the function name first sets the result returned by Exit Function and
            ' by falling off the end when the split does not give two parts.
            EnvironmentQueue = SupportValue
            If (ConfigValues = "") Or (InStr(ConfigValues, "|") = 0) Then Exit Function
            Dim WorkArray() As String = Split(ConfigValues, "|")
            ' UBound is 1 only for exactly two parts. An empty side still counts, so "|Verify5"
            ' yields an empty string for environment 0.
            If (UBound(WorkArray) = 1) Then
                Select Case globals.SPAP.Config.gl_System_Environment
                    Case 0
                        Return WorkArray(0)
                    Case 1
                        Return WorkArray(1)
                    Case Else
                        Return SupportValue
                End Select
            End If
        End Function

        '  *******************************************************************
        ' SUBFUNC set_SPAP_batch_config
        ' KB STANDARDFUNKTION   [Analyze] [Finish] [Verify] [Supervisor]
        '       @Thema:          Konfiguration
        '         @Ziel:          Systemeinstellungen
        '   @Beschreibung:          Lesen von Common Base-Config
        '  *******************************************************************
        Friend Sub SetSPAPBatchConfig()

            ' Clears the collected batch entries first, so nothing from a previous batch remains.
            ' Every property below is added again, and each reload starts from an empty list.
            Support.Batch.Clear()

            ' ####################################################################################################################################
            ' ####################################################################################################################################
            ' Batchproperties, they can be set for each batch and must be saved in documodel of config file
            ' ####################################################################################################################################
            ' ####################################################################################################################################


            ' *******************************************************************
            ' ENVIRONMENT 
            ' *******************************************************************
            ' DOCTYPE: this property is used by Analyze to specify the doc type if it is clear (@BatchKey 0.7.2)
            globals.SPAP.Config.gl_BatchValueDocTypeClearing = gSPCore.LoadDocModelBatchProperty("DocTypeClearing", "")
            ' The doc type clearing value is stored in the config and added to Support.Batch with
            ' an empty second argument and the loaded value in both remaining slots. TableSearch
            ' and CompanyCode follow the same pattern below.
            Support.Batch.Add("DocTypeClearing", "", globals.SPAP.Config.gl_BatchValueDocTypeClearing, globals.SPAP.Config.gl_BatchValueDocTypeClearing)

            ' *******************************************************************
            ' TABLESEARCHMODE 
            ' *******************************************************************
            ' @BatchKey 0.6
            Dim batchTableSearchMode As String = gSPCore.LoadDocModelBatchProperty("TableSearch", "")
            Support.Batch.Add("TableSearch", "", batchTableSearchMode, batchTableSearchMode)

            ' The batch TableSearch value is applied after the project level set through
            ' ReadConfig_ProjectLevel in the once-only block. An empty property string is passed
            ' on as it is.
            globals.SPAP.Config.TableSearchMode.ReadConfig_BatchLevel(batchTableSearchMode)

            ' *******************************************************************
            ' BATCH PROPERTY COMPANY CODE
            ' *******************************************************************
            globals.SPAP.Config.gl_batch_Companycode = gSPCore.LoadDocModelBatchProperty("CompanyCode", "")
            Support.Batch.Add("CompanyCode", "", globals.SPAP.Config.gl_batch_Companycode, globals.SPAP.Config.gl_batch_Companycode)

            ' *******************************************************************
            ' BATCH PROPERTY LANGUAGE
            ' *******************************************************************
            ' Batchkey: LN
            ' Note: use the UILanguage of XConfig and write it full to the support and over it 
            ' PATTERN BASED LANGUAGE TRANSFORMER
            ' *******************************************************************
            Dim bl_IsoCode As String = globals.SPAP.Config.gl_LanguageIsoCode ' Batch config value
            ' Both ISO codes start from the same configured language and are handed to
            ' GetPatternLanguageSettings. A Language entry is added to Support.Batch only when
            ' that call returns True.
            Dim cl_IsoCode As String = globals.SPAP.Config.gl_LanguageIsoCode ' Client config value

            If gBooster.GetPatternLanguageSettings(cl_IsoCode, bl_IsoCode) Then _
                Support.Batch.Add("Language", bl_IsoCode, cl_IsoCode, "")

            ' *******************************************************************
            ' ##### END OF LANGUAGE TRANSLATOR

            ' *******************************************************************
            ' *******************************************************************
            ' (@BatchKey 0.10)
            ' *******************************************************************
            ' Context works only with one country at once
            ' *******************************************************************
            Dim language As String = gSPCore.LoadDocModelBatchProperty("DefaultCountry", globals.SPAP.Config.gl_Default_Country)
            ' The batch property is loaded with the project default country as its default. An
            ' empty batch value is then replaced by the project default, so the batch country is
            ' empty only when gl_Default_Country itself is empty.
            globals.SPAP.Config.gl_Batch_Default_Country = language
            If globals.SPAP.Config.gl_Batch_Default_Country = "" Then globals.SPAP.Config.gl_Batch_Default_Country = globals.SPAP.Config.gl_Default_Country
            ' Support.Batch receives the project default, the effective batch country and the
            ' unmodified loaded value. When a batch left the property empty, the last slot stays
            ' empty while the effective slot holds the fallback.
            Support.Batch.Add("DefaultCountry", globals.SPAP.Config.gl_Default_Country, globals.SPAP.Config.gl_Batch_Default_Country, language)

            ' The same local variable is reused for the raw FooterPage text. Its default is the
            ' current footer page number as text, so an absent property keeps the current value.
            language = gSPCore.LoadDocModelBatchProperty("FooterPage", globals.SPAP.Config.gl_FooterPage.ToString())
            ' Parsing uses the invariant culture and NumberStyles.Integer, which allows
            ' surrounding whitespace and a leading sign. So " 2 " gives 2 and "-1" gives -1, while
            ' "two" or "2.5" fails. On failure TryParse writes 0 into the field, and the next line
            ' replaces it with -1, which the log message describes as searching all pages.
            If Not Int32.TryParse(language, NumberStyles.Integer, NumberFormatInfo.InvariantInfo, globals.SPAP.Config.gl_FooterPage) Then
                globals.SPAP.Config.gl_FooterPage = -1
                log_error("SetSPAPBatchConfig", "Wrong number format in batch parameter 'FooterPage'. Footer search will use all pages.")
            End If

            ' Whether the current user is a submenu overrider is recomputed for every batch, and
            ' it is added to Support.Batch only when True.
            globals.SPAP.Config.gl_CurrentUserSubMenuOverrider = Utils.Verify.IsCurrentUserSubMenuOverrider()
            If globals.SPAP.Config.gl_CurrentUserSubMenuOverrider Then
                Support.Batch.Add("SubMenuOverrider", "False", CStr(globals.SPAP.Config.gl_CurrentUserSubMenuOverrider), "")
            End If

            ' The environment and the four queue names come from the registry read and the
            ' once-only block of SetSPAPSystemConfig. They are recorded for each batch with their
            ' built-in defaults in the second slot.
            Support.Batch.Add("Environment", "0", CStr(globals.SPAP.Config.gl_System_Environment), CStr(globals.SPAP.Config.gl_System_Environment))
            Support.Batch.Add("Environment_Verification", "Verify1", globals.SPAP.Config.gl_Env_Verification, globals.SPAP.Config.gl_Env_Verification)
            Support.Batch.Add("Environment_DocSeparator", "Verify3", globals.SPAP.Config.gl_Env_DocSeparator, globals.SPAP.Config.gl_Env_DocSeparator)
            Support.Batch.Add("Environment_Wait1", "Verify2", globals.SPAP.Config.gl_Env_Wait1, globals.SPAP.Config.gl_Env_Wait1)
            Support.Batch.Add("Environment_Wait2", "Verify2", globals.SPAP.Config.gl_Env_Wait2, globals.SPAP.Config.gl_Env_Wait2)


            ' Debug switches are applied last, after all batch values are in place. Because this
            ' runs on every batch config load, the switches are reapplied each time.
            SetDebug()
        End Sub

        ''' <summary>
        ''' Pushes values from globals.SPAP.Config into the given Context_AccPay and the shared
        ''' gContextEngine. It reads gl_Batch_Default_Country, so SetSPAPBatchConfig must have run
        ''' first; called earlier, it would pass whatever that field held before. Optional engine
        ''' properties are set through reflection, so an engine type that lacks them only causes a
        ''' logged error.
        ''' </summary>
        Friend Sub SetContextConfig(ByVal Ctx_AccPay As Context_AccPay)
            Ctx_AccPay.FastMatcherOptions = globals.SPAP.Config.gl_FastMatcherOptions

            ' A field that is Nothing leaves the matcher's list untouched, while an empty string
            ' produces an empty array. RemoveEmptyEntries drops the gaps from repeated or trailing
            ' spaces, so "A  B " yields two entries.
            If globals.SPAP.Config.gl_FastMatcherExtraDBFields IsNot Nothing Then _
                    Ctx_AccPay.FastMatcherExtraDBFields = globals.SPAP.Config.gl_FastMatcherExtraDBFields.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)

            If globals.SPAP.Config.gl_FastMatcherFilterDBFields IsNot Nothing Then _
                Ctx_AccPay.FastMatcherFilterDBFields = globals.SPAP.Config.gl_FastMatcherFilterDBFields.Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)

            ' The address search mode is fixed to string mode, whatever the configuration says.
            gContextEngine.AddressSearchMode = Dcontext.Context.EMode.ebmModeString

            ' The country given to the engine is the batch value, not the project default, so a
            ' batch DefaultCountry property changes what the engine uses.
            gContextEngine.ArithmeticTolerance = globals.SPAP.Config.gl_AllowedTolerance
            gContextEngine.DefaultCountryCode = globals.SPAP.Config.gl_Batch_Default_Country
            gContextEngine.DefaultCurrency = globals.SPAP.Config.gl_Default_Currency

            ' The amount decimal bounds are fixed at two to four places and do not depend on
            ' configuration.
            gContextEngine.AmountsMinimalDecimal = 2
            gContextEngine.AmountsMaximalDecimal = 4

            ' Context:Debug only ever switches diagnostics on. When it is False nothing is reset,
            ' so settings made by SetDebug or an earlier call remain.
            If (globals.SPAP.Config.gl_Context_Debug) Then
                gContextEngine.DebugMask = &H3
                gBooster.DebugModus = globals.SPAP.Config.gl_Context_Debug
            End If

            ' UseSignsInAmounts is looked up by name at runtime. GetProperty returns Nothing when
            ' the engine type has no public property of that name, and then only an error is
            ' logged. The property is written only when the setting is True, so a False setting
            ' never reaches the engine.
            If (globals.SPAP.Config.gl_UseSignsInAmounts) Then
                Dim vBoosterType As Type = gContextEngine.GetType
                Dim UseSignInAmounts As PropertyInfo = vBoosterType.GetProperty("UseSignsInAmounts")
                If Not (IsNothing(UseSignInAmounts)) Then
                    UseSignInAmounts.SetValue(gContextEngine, globals.SPAP.Config.gl_UseSignsInAmounts, Nothing)
                Else
                    log_error("SetContextConfig", "Unable to set UseSignsInAmounts. Contextengine does not support this property")
                End If
            End If

            ' Leading-zero acceptance uses the same reflection pattern. It is also written only
            ' when True and only logs when the engine has no such property.
            If (globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros) Then
                Dim vBoosterType As Type = gContextEngine.GetType
                Dim CreditorAcceptLeadingZeros As PropertyInfo = vBoosterType.GetProperty("CreditorAcceptLeadingZeros")
                If Not (IsNothing(CreditorAcceptLeadingZeros)) Then
                    CreditorAcceptLeadingZeros.SetValue(gContextEngine, globals.SPAP.Config.gl_Creditor_Accept_Leading_Zeros, Nothing)
                Else
                    log_error("SetContextConfig", "Unable to set CreditorAcceptLeadingZeros. Contextengine does not support this property")
                End If
            End If

            ' Set Docsplitting to off. It will be automatic be adjusted be SPContext befor positions are found
            gContextEngine.DocSplitMode = -1
        End Sub

        ''' <summary>
        ''' Both overloads forward directly to Utils.Table.ExecuteTableSearch with the caller's
        ''' result object, then write a debug log entry. This one starts from a whole SuperDoc.
        ''' </summary>
        Friend Sub ExecuteTableSearch(SuperDoc As Dcore.SuperDoc, Result As RID)
            Utils.Table.ExecuteTableSearch(SuperDoc, Result)
            log_debug("SPAPCore::ExecuteTableSearch", "Table search extra call")
        End Sub

        ''' <summary>
        ''' This overload takes an existing TableFinder instead of a SuperDoc. Otherwise it behaves
        ''' like the one above.
        ''' </summary>
        Friend Sub ExecuteTableSearch(tabFinder As Dcontext.TableFinder, Result As RID)
            Utils.Table.ExecuteTableSearch(tabFinder, Result)
            log_debug("SPAPCore::ExecuteTableSearch", "Table search extra call")
        End Sub

    End Class
End Namespace
