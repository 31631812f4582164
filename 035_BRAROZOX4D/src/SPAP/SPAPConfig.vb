' Holds the settings that steer SPAP processing and fills them with defaults before any external
' configuration is read. CFingerprintMapping is a set of fixed page-type names. SPAPConfig is a
' bag of public fields that its constructor fills through Reset; Reset also writes receiver-search
' values into the shared AccPayGlobals.gSPCore and reads a field name from
' AccPayGlobals.gFieldMapping, so both globals must exist before an SPAPConfig is built.
' SPAPConfigReader can only be created by readSPAPConfig, which builds a default SPAPConfig and
' lets its EnabledFields read XConfig values through the reader's typed getters, bound to the
' given CBoost.
Imports BRAROZO.X4D.AccPay
Imports BRAROZO.X4D.Framework.Tools

Namespace SPAP
    ''' <summary>
    ''' Page-type names kept as public fields with initializers and no constructor, so each new
    ''' instance starts with these literals and callers may overwrite them per instance. Several
    ''' names come in pairs, a base name and the same name with a "_1" suffix.
    ''' </summary>
    <CLSCompliant(True)>
    Friend Class CFingerprintMapping
        ''' <summary>
        ''' The initializer runs per instance, so each object gets its own three-element array and
        ''' changing one instance's entries leaves other instances untouched.
        ''' </summary>
        Public AttachmentSourcePagetyps As String() = {"AttachmentPage", "Trennblatt_1", "Anhangtrenner"}
        Public Attachment_Target_PageType As String = "*"
        Public ConTextWithPositions_Pagetype As String = "ConText_With_Positions_1"
        Public ContextWithoutPositions_Pagetype As String = "ConText_Without_Positions_1"
        Public DocSplitterBasePagetype As String = "DocSplitter"
        Public DocSplitter_PageType As String = "DocSplitter_1"
        Public Other_BasePageType As String = "Other"
        Public Other_PageType As String = "Other_1"
        Public SubSet1 As String = "Vorgetrennt"
        Public SubSet2 As String = "Separated"
        Public VideoCoding_Barcode_BasePageType As String = "VideoCoding_Barcode"
        Public VideoCoding_Barcode_PageType As String = "VideoCoding_Barcode_1"
        Public VideoCoding_BasePageType As String = "VideoCoding"
        Public VideoCoding_PageType As String = "VideoCoding_1"
    End Class

    ''' <summary>
    ''' Konfiguration für SPAP
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class SPAPConfig

        ''' <summary>
        ''' Konfiguration für SPAP
        ''' </summary>
        ''' <remarks></remarks>
        Public gl_ConfigeDynamicGlobal_Fullfilled As Boolean
        'ATTENTION: This is triggered by SPAPCore! 
        'Do not configure with XConfigs! This is a ugly hotfix for an already full configured environment.... do not get people mad!
        Public gl_XBoosterExecution As Boolean = True ' wenn False, Dispatch ist zugelassen. Wenn true -> kein dispatch!.
        ''' <summary>
        ''' Reset sets this to 0.
        ''' </summary>
        Public gl_System_Environment As Integer
        Public gl_SPAPDebugMask As Integer = 0 ' 0 - turn off all debugging, 1 - turn on debugging

        ''' <summary>
        ''' Reset sets this to "." and sets gl_AmountSeparator2 to an empty string, so only the
        ''' first separator has a value by default.
        ''' </summary>
        Public gl_AmountSeparator1 As String ' Punkt oder Komma für Amount1
        Public gl_AmountSeparator2 As String ' Punkt oder Komma für Amount2
        Public gl_Batch_Default_Country As String

        ''' <summary>
        ''' Reset sets this to False.
        ''' </summary>
        Public gl_CurrentUserSubMenuOverrider As Boolean

        ''' <summary>
        ''' Several fields in this block (gl_StaticAttachments, gl_DeleteAttachmentSeparator) are
        ''' not assigned by Reset, so they start as False and keep any later value across a Reset
        ''' call.
        ''' </summary>
        Public gl_AttachmentBarcodeDetection As Boolean
        Public gl_BarcodeAttachmentvalue As String
        Public gl_BarcodeAttachmentUsePropertyBarcodesFound As Boolean
        Public gl_StaticAttachments As Boolean
        Public gl_DeleteAttachmentSeparator As Boolean
        Public gl_VariableBarcodeDocumentSplittingDetection As Boolean
        Public gl_VariableBarcodeSameValueIsValid As Boolean
        Public gl_ValidVariableBarcodeRE As String ' z.b. "[0-9]{6,12}"
        Public gl_RouteDocSplitter2Trash As Boolean
        Public gl_DocSplitBarcodeDetection As Boolean
        ''' <summary>
        ''' Reset puts a single barcode value here, not the bracketed form in the trailing comment.
        ''' </summary>
        Public gl_DocSplitterBarcodes As String '"<barcode1/007075188><barcode2/007075188>"
        Public gl_DocSplitterWithFingerprint As Boolean
        ''' <summary>
        ''' Reset sets -1, the "not configured" value described in the trailing comment.
        ''' </summary>
        Public gl_FooterPage As Integer ' - 1 = Page not configured, larger then 0 the page to compare (in fact: "Not First Page")
        ''' <summary>
        ''' Reset picks mode 1 by default.
        ''' </summary>
        Public gl_OrderNumberSearchMode As Integer ' 0 - shortest (same functionality as before introduction of child search), 1 - highest cost at most (finds smaller table), 2 - highest cost at least (vs. cost at most)
        ''' <summary>
        ''' Reset sets 15 and leaves both field lists as empty strings.
        ''' </summary>
        Public gl_FastMatcherOptions As Integer
        Public gl_FastMatcherExtraDBFields As String
        Public gl_FastMatcherFilterDBFields As String
        Public gl_Context_Debug As Boolean
        Public gl_UseSignsInAmounts As Boolean
        Public gl_Default_Country As String
        Public gl_Default_Currency As String
        Public gl_Default_PosQuantityUnit As String
        ''' <summary>
        ''' Not assigned by Reset, so it stays False unless set elsewhere.
        ''' </summary>
        Public gl_Databaseless As Boolean
        ''' <summary>
        ''' Pipe-separated list; Reset fills in "DACTYLOGRAM|DEFAULT|XPRO", i.e. three entries.
        ''' </summary>
        Public gl_Context_CreditorSearch As String '"DACTYLOGRAM|DEFAULT|XPRO", /DCS|FMC|DCSX|REG/
        ''' <summary>
        ''' This flag and the next two are not touched by Reset and keep their Boolean default of
        ''' False or any value set later.
        ''' </summary>
        Public gl_Creditor_Accept_Leading_Zeros As Boolean
        Public gl_Add_CompanyCode_To_CreditorId As Boolean
        Public gl_FilterOnCompanyCode As Boolean

        Public gl_Context_CreditorSearch_NationalAccounts As String
        Public gl_VatID_RE_Search As Boolean
        Public gl_VatId_CheckIDFormat As Boolean
        Public gl_OnlyVatIdCheck As Boolean
        Public gl_VatID_ApproveNotCheckableVatIDs As Boolean
        ''' <summary>
        ''' Reset leaves the search-country list empty and fills the optional-country-code list with
        ''' four space-separated codes.
        ''' </summary>
        Public gl_VatID_SearchCountries As String
        Public gl_VatID_CountryCodeOptional As String

        Public gl_Tax_VatRegNo_Search As Boolean
        Public gl_Tax_TaxNumber_Search As Boolean
        Public gl_Tax_OwnVatRegNo_Search As Boolean
        Public gl_UseExtendedTaxSet As Boolean
        Public gl_UseOnlyZeroTax As Boolean
        ''' <summary>
        ''' The initializer gives False, but the constructor calls Reset afterwards, which sets
        ''' True, so a new instance ends up with True.
        ''' </summary>
        Public gl_ExpandCreditorAlternatives As Boolean = False
        Public gl_Find_CompanyCodeViaReceiver As Boolean
        Public gl_IfNoTableSearch_OrderNumberMustBeEmpty As Boolean
        Public gl_SetCreditorInformationOnlyNameZipCityCountry As Boolean
        Public gl_CheckPosSum_TableAlso As Boolean
        Public gl_CheckCreditorOdernumber As Boolean


        Public gl_UseSmallAmountFinder As Boolean
        ''' <summary>
        ''' Decimal limit; Reset sets 5000.
        ''' </summary>
        Public gl_SmallAmountFinderMaxAmount As Decimal
        Public gl_SmallAmountCheckForZeroRate As Boolean

        ' SPAP Interface 2 UNI ----------------------------->
        Public gl_SF2Conf_CreditorXPRO As String
        Public gl_SF2Conf_CreditorEPRO As String
        Public gl_SF2Conf_DebitorDPRO As String
        Public gl_SF2Conf_OrderNoMode0 As String
        Public gl_SF2Conf_OrderNoMode1or2 As String
        Public gl_SF2Conf_InvNo As String
        Public gl_SF2Conf_ServiceDate As String
        Public gl_SF2Conf_DueDate As String
        Public gl_SF2Conf_InvNoKey As String
        Public gl_SF2Conf_InvNoValue As String
        Public gl_SF2Conf_OrderNoMode0Key As String
        Public gl_SF2Conf_OrderNoMode0Value As String
        ' <------------------------------------------------- SPAP Interface 2 UNI

        ' <------------------------------------------------- SPAP STANDARD 3 POS
        Public gl_InvoiceNumberRegExp As String
        ''' <summary>
        ''' Reset uses "([0-9]{6,12})", so "4500123456" (10 digits) matches while "12345" (5 digits)
        ''' does not.
        ''' </summary>
        Public gl_OrderNumberRegExp As String
        ''' <summary>
        ''' Reset sets this to 0.02 (Double), unlike the discount-rate tolerance below, which is a
        ''' Decimal.
        ''' </summary>
        Public gl_AllowedTolerance As Double
        ''' <summary>
        ''' Set only by this initializer; Reset never assigns it, so a reused instance keeps any
        ''' value written after construction.
        ''' </summary>
        Public gl_DiscountRateTolerance As Decimal = 0.01D
        Public gl_RechnungsdatumSetzenWennLeer As Boolean
        ''' <summary>
        ''' Reset sets -1.
        ''' </summary>
        Public gl_ErlaubteRechnungsdatumAbweichung As Integer
        Public gl_AllowEmptyTableIfOrderRef As Boolean
        Public gl_AllowEmptyTableWithoutOrderRef As Boolean
        Public gl_ErlaubeLeereBestPos As Boolean
        Public gl_ApproveDocTypeIfNoOrderRef As Boolean
        'für Rechnung ohne Bezug (RoB)
        Public gl_BatchValueDocTypeClearing As String
        ''' <summary>
        ''' Neither company-code field is assigned by Reset; both start as Nothing.
        ''' </summary>
        Public gl_batch_Companycode As String ' Batch Company Code
        Public gl_doc_Companycode As String ' - nur für ausführliches Logging (vor der Umsetzung)
        ' <------------------------------------------------- SPAP STANDARD 3 POS

        ' <------------------------------------------------- Export ----------------------------------
        Public gl_ExportFuerSAPUploadUmformatieren As Boolean
        ''' <summary>
        ''' Reset sets 2.
        ''' </summary>
        Public gl_ExportSAPDecimals As Integer
        Public gl_ExportNoTableIfROB As Boolean ' - Tabellen sollen bei ROB nicht exportiert werden (Default)
        Public gl_ExportFulltext As Boolean
        Public gl_ExportExtractPositionText As Boolean
        Public gl_ExportWriteCreditorIdToPDB As Boolean

        Public gl_LoadPosTextFromTransaction As Boolean ' Lageposition Tex, Menge und Artikelnummer 
        Public gl_LoadPosArticleNumberFromTransaction As Boolean ' übernehmen, falls in der Neuinterpretation  keine 
        Public gl_LoadPosQuantityUnitFromTransaction As Boolean
        Public gl_RouteApprovedDocumentsToExport As Boolean

        Public gl_SplitEveryDocumentToSingleBatch As Boolean
        Public gl_DoNotSplitAfterAnalyze As Boolean
        ' <------------------------------------------------- Export ----------------------------------

        Public gl_SplitedDocumentToWebflow As Boolean = False '<xconfig configname="SPAP_SplitedDocumentToWebflow" value="0"></xconfig>
        Public gl_SplitedDocumentToExport As Boolean = True '<xconfig configname="SPAP_SplitedDocumentToExport" value="1"></xconfig>

        Public gl_AllowAnyUstId As Boolean
        Public gl_WeakTaxRules As Boolean
        Public gl_LFA1_Germany As String
        Public gl_CheckOwnTaxId As Boolean
        Public gl_TaxRules As Boolean
        Public gl_ClearingOfInvoiceNumber As Boolean
        Public gl_NoClearingOfInvoiceNumberIfIsTrainedAndFilled As Boolean
        Public gl_SimpleVerifyIfNoTableSearch As Boolean
        Public gl_BarcodeMustBeFound As Boolean
        Public gl_LanguageIsoCode As String
        Public gl_LanguageUseDynamic As Boolean

        ' BRAROZO booster X Import    ---------------------------------------------------------------------------
        Public gl_XValutaFinderAndVerification As Boolean
        Public gl_XValuta_ScanDateAsReference As Boolean

        ' BRAROZO booster X Voucher - Publishing    ---------------------------------------------------------------------------
        Public gl_Default_Tax_Rate1 As String
        Public gl_Default_Tax_Rate2 As String
        Public gl_Default_Tax_Rate3 As String
        Public gl_Default_Tax_Rate4 As String
        Public gl_CheckBankCountryCode As Boolean


        Public gl_FindReceiver As Boolean
        ''' <summary>
        ''' Pipe-separated search order; Reset sets "DPRO|DRE" and copies it to the shared core
        ''' object.
        ''' </summary>
        Public gl_ReceiverSearchOrder As String
        Public gl_ReceiverSearch_SimpleValue As String

        Public gl_Invoice_RMB As String '       ' Rechnung mit Bezug
        Public gl_Invoice_ROB As String '        ' Rechnung ohne Bezug
        Public gl_Invoice_GMB As String ' 13.07.2006 für Reisekosten und pos 3 '   ' Gutschrift mit Bezug
        Public gl_Invoice_GOB As String ' 13.07.2006 für Reisekosten und pos 3 '    ' Gutschrift ohne Bezug

        'Set from External Configuration via BRAROZO booster X Import (Extension_xxx_SetParam*())  
        'Only SPAPEnabledFieldSet also has XConfig!
        Public gl_ConfigeDynamic_Routing As String
        Public gl_ConfigeDynamic_Attachment As String

        'Set from Configuration via XConfig booster    (XBoosterConfigurationPhase)
        Public gl_ShowOrderNumbers As Boolean = True

        'Set from Configuration via XConfig booster    (XComponentDBSearchPrepareAndVerify
        Public gl_PrepareDBSearch_Copy_VatNo As Boolean = True
        ''' <summary>
        ''' The three copy flags and the hide flag below are True both from their initializers and
        ''' from Reset.
        ''' </summary>
        Public gl_PrepareDBSearch_Copy_CompanyCode As Boolean = True
        Public gl_PrepareDBSearch_Copy_CreditorId As Boolean = True

        Public gl_PrepareDBSearch_HideBankAccount As Boolean = True ' Hide BankAccount on UI without Database

        'Transaction Search params. This should be configured in future via Dynamic UI!
        Public gl_TrainingExists_OnDocEnter As String = "ask|3" 'ask|do|1|4
        Public gl_TrainingExists_OnNewValidLiefId As String = "ask|0" 'auf Aufragen bei neuer LiefId


        ''' <summary>
        ''' False both from the initializer and from Reset.
        ''' </summary>
        Public gl_ShowCreditorSpecificaOnlyInSupervisor As Boolean = False
        Public gl_ShowSubmenuOnlyInSupervisor As Boolean = False

        'V3.2.0
        Public gl_ShowAltListAutomaticIfEmpty As Boolean = True

        'Override the menubooster user account to check is a registered region has been turned on in ADM.
        'Eg brarozo_support|brarozo_master|brarozo_reduced|etc
        Public gl_OverrideMenuUserAccounts As String = ""

        ''' <summary>
        ''' None of the menu flags in this block is assigned by Reset; each stays False unless set
        ''' elsewhere.
        ''' </summary>
        Public gl_Info_CreateMenu As Boolean
        Public gl_BoosterMain_CreateMenu As Boolean
        Public gl_BoosterMaster_CreateMenu As Boolean
        Public gl_BoosterLearn_CreateMenu As Boolean
        Public gl_Training_CreateMenu As Boolean
        Public gl_Clearing_CreateMenu As Boolean
        Public gl_Functions_CreateMenu As Boolean
        Public gl_Workflow_CreateMenu As Boolean
        Public gl_Support_CreateMenu As Boolean


        ''' <summary>
        ''' Reset maps these to "Verify1", "Verify3", "Verify2" and "Verify2", so both wait
        ''' environments share one value.
        ''' </summary>
        Public gl_Env_Verification As String 'SP_AP
        Public gl_Env_DocSeparator As String 'SP_AP_TRENNER
        Public gl_Env_Wait1 As String 'SP_AP_ZURUECKSTELLEN1
        Public gl_Env_Wait2 As String

        Public gl_ExportDisabledFields As Boolean

        'ZUGFeRD Besondere ConText leicht manipuliert übernehmen
        Public gl_ZUGFeRD_Import_Activate As Boolean
        'ZUGFeRD Suchen nach Auftragsnummer und Plausibilisieren ob Auftrag passt
        Public gl_ZUGFeRD_Import_DoSPAPSearches As Boolean
        'Skip Verifikation
        Public gl_ZUGFeRD_Import_SkipVerify As Boolean
        'Leerzeichen separierte Regionenames fuer die Messages
        Public gl_RegionNameMessages As String

        'Setzen von Final2 bei DocTypeOther
        Public gl_MarkDoctypeOtherAsDelete As Boolean

#Region " new lowercase values "
        ''' <summary>
        ''' Reset fills this from AccPayGlobals.gFieldMapping.PosTotalNetAmount rather than from a
        ''' literal.
        ''' </summary>
        Public gl_Training_TableReferenceField As String
        'Mindestanzahl an Zeichen für DocSearch per Dactylogramm; -1 Wert ist nicht gesetzt, nimmt Standardeinstellung; Angabe in Booster Mastervariables
        Public gl_Dactylogram_MinCharCount As Integer
#End Region
        ''' <summary>
        ''' Returns the one SPAPEnabledFields object created with the instance; Reset does not
        ''' replace it, and readSPAPConfig fills it through ReadConfig.
        ''' </summary>
        Public ReadOnly Property EnabledFields() As SPAPEnabledFields
            Get
                Return _enabledFields
            End Get
        End Property
        ''' <summary>
        ''' Returns the one SPAPTableSarchMode object created with the instance; readSPAPConfig does
        ''' not configure it.
        ''' </summary>
        Public ReadOnly Property TableSearchMode() As SPAPTableSarchMode
            Get
                Return _tableSearchMode
            End Get
        End Property

        ''' <summary>
        ''' Field initializers run before the constructor body, so both objects exist by the time
        ''' Reset runs.
        ''' </summary>
        Private _enabledFields As New SPAPEnabledFields
        Private _tableSearchMode As New SPAPTableSarchMode

        ''' <summary>
        ''' Applying Reset here makes every new instance start from the defaults below, overriding
        ''' any different field initializer.
        ''' </summary>
        Public Sub New()
            [Reset]()
        End Sub
        ''' <summary>
        ''' Restores defaults for most fields but not all; fields it skips keep their current value.
        ''' It also writes to the shared AccPayGlobals.gSPCore, so each call changes state that
        ''' other code reads.
        ''' </summary>
        Public Sub [Reset]()
            Me.gl_ConfigeDynamicGlobal_Fullfilled = False
            Me.gl_XBoosterExecution = True
            Me.gl_System_Environment = 0
            Me.gl_SPAPDebugMask = 0
            Me.gl_AmountSeparator1 = "."
            Me.gl_AmountSeparator2 = ""
            Me.gl_Batch_Default_Country = ""
            ' Overrides the False given by the field initializer.
            Me.gl_ExpandCreditorAlternatives = True
            Me.gl_AllowedTolerance = 0.02
            Me.gl_RechnungsdatumSetzenWennLeer = False
            Me.gl_ErlaubteRechnungsdatumAbweichung = -1
            Me.gl_AllowEmptyTableIfOrderRef = False
            Me.gl_AllowEmptyTableWithoutOrderRef = True
            Me.gl_ErlaubeLeereBestPos = False
            Me.gl_ApproveDocTypeIfNoOrderRef = True
            Me.gl_BatchValueDocTypeClearing = ""
            Me.gl_LoadPosArticleNumberFromTransaction = False
            Me.gl_LoadPosQuantityUnitFromTransaction = False
            Me.gl_ExportExtractPositionText = False
            Me.gl_LoadPosTextFromTransaction = False
            Me.gl_ExportFuerSAPUploadUmformatieren = False
            Me.gl_ExportNoTableIfROB = False
            Me.gl_ExportFulltext = True
            Me.gl_ExportSAPDecimals = 2
            Me.gl_ExportDisabledFields = False
            Me.gl_ExportWriteCreditorIdToPDB = False
            Me.gl_RouteApprovedDocumentsToExport = False
            Me.gl_SplitEveryDocumentToSingleBatch = False
            Me.gl_DoNotSplitAfterAnalyze = True
            Me.gl_SplitedDocumentToWebflow = False
            Me.gl_SplitedDocumentToExport = True
            Me.gl_ClearingOfInvoiceNumber = True
            Me.gl_NoClearingOfInvoiceNumberIfIsTrainedAndFilled = True
            Me.gl_SimpleVerifyIfNoTableSearch = True
            Me.gl_LanguageIsoCode = "DE"
            Me.gl_LanguageUseDynamic = True
            Me.gl_XValuta_ScanDateAsReference = True


            Me.gl_Default_Tax_Rate1 = "19.00"
            Me.gl_Default_Tax_Rate2 = "16.00"
            Me.gl_Default_Tax_Rate3 = "7.00"
            Me.gl_Default_Tax_Rate4 = "0.00"
            Me.gl_CheckBankCountryCode = False

            Me.gl_UseExtendedTaxSet = True
            Me.gl_UseOnlyZeroTax = False

            Me.gl_FindReceiver = True
            ' Mirrors the flag into the shared core object, so constructing any SPAPConfig resets
            ' this global value too.
            AccPayGlobals.gSPCore.FindReceiver = True

            Me.gl_ReceiverSearchOrder = "DPRO|DRE"
            ' Copied after the field is assigned so both hold "DPRO|DRE"; simple mode is set only
            ' on the core object and has no field here.
            AccPayGlobals.gSPCore.ReceiverSearchOrder = Me.gl_ReceiverSearchOrder
            AccPayGlobals.gSPCore.ReceiverSearchSimpleMode = False
            Me.gl_ReceiverSearch_SimpleValue = "J"
            ' Uses its own "J" literal instead of the field, so later changes to
            ' gl_ReceiverSearch_SimpleValue do not reach the core object.
            AccPayGlobals.gSPCore.ReceiverSearchSimpleValue = "J"

            Me.gl_Invoice_RMB = "RMB" '       ' Rechnung mit Bezug
            Me.gl_Invoice_ROB = "ROB" '        ' Rechnung ohne Bezug
            Me.gl_Invoice_GMB = "GMB" ' 13.07.2006 für Reisekosten und pos 3 '   ' Gutschrift mit Bezug
            Me.gl_Invoice_GOB = "GOB" ' 13.07.2006 für Reisekosten und pos 3 '    ' Gutschrift ohne Bezug

            Me.gl_ConfigeDynamic_Routing = "3"
            Me.gl_ConfigeDynamic_Attachment = "7"

            Me.gl_OrderNumberSearchMode = 1

            Me.gl_FastMatcherOptions = 15
            Me.gl_FastMatcherExtraDBFields = ""
            Me.gl_FastMatcherFilterDBFields = ""
            Me.gl_Context_Debug = False
            Me.gl_UseSignsInAmounts = False
            Me.gl_Default_Country = "DE"
            Me.gl_Default_Currency = "EUR"
            Me.gl_Default_PosQuantityUnit = "ST"
            Me.gl_Context_CreditorSearch = "DACTYLOGRAM|DEFAULT|XPRO"
            ' Inside a VB string a doubled quote is one quote character, so the set ends with a
            ' single double-quote.
            Me.gl_Context_CreditorSearch_NationalAccounts = "&., /'°|-+;:*#()[]""" '(&amp;., )  notwendig für #d[|]#

            Me.gl_AllowAnyUstId = True
            Me.gl_WeakTaxRules = True
            Me.gl_LFA1_Germany = "DE"
            Me.gl_CheckOwnTaxId = True
            Me.gl_TaxRules = True

            Me.gl_OnlyVatIdCheck = False
            Me.gl_VatID_RE_Search = True
            Me.gl_VatId_CheckIDFormat = True
            Me.gl_VatID_ApproveNotCheckableVatIDs = True
            Me.gl_VatID_SearchCountries = ""
            ' Space-separated list of four country codes.
            Me.gl_VatID_CountryCodeOptional = "BE ES GB IT"

            Me.gl_Tax_VatRegNo_Search = True
            Me.gl_Tax_TaxNumber_Search = False
            Me.gl_Tax_OwnVatRegNo_Search = True

            Me.gl_Find_CompanyCodeViaReceiver = False
            Me.gl_IfNoTableSearch_OrderNumberMustBeEmpty = False
            Me.gl_SetCreditorInformationOnlyNameZipCityCountry = False
            Me.gl_CheckPosSum_TableAlso = False
            Me.gl_CheckCreditorOdernumber = True

            Me.gl_UseSmallAmountFinder = True
            Me.gl_SmallAmountFinderMaxAmount = 5000
            Me.gl_SmallAmountCheckForZeroRate = True

            ' SPAP Interface 2 UNI ----------------------------->
            Me.gl_SF2Conf_CreditorEPRO = "SPAPintCreditorEPRO"
            Me.gl_SF2Conf_CreditorXPRO = "SPAPintCreditorXPRO"
            Me.gl_SF2Conf_DebitorDPRO = "SPAPintDebitorCompanyCode"

            Me.gl_SF2Conf_InvNo = "SPAPIntInvNo"
            Me.gl_SF2Conf_OrderNoMode0 = "SPAPIntOrderNoMode0"
            Me.gl_SF2Conf_OrderNoMode1or2 = "SPAPintOrderNoMode1or2"
            Me.gl_SF2Conf_ServiceDate = "SPAPIntServiceDate"
            Me.gl_SF2Conf_DueDate = "SPAPIntDueDate"
            Me.gl_SF2Conf_InvNoKey = "SPAPintInvNoKey"
            Me.gl_SF2Conf_InvNoValue = "SPAPintInvNoValue"
            Me.gl_SF2Conf_OrderNoMode0Key = "SPAPintOrderNoMode0Key"
            Me.gl_SF2Conf_OrderNoMode0Value = "SPAPintOrderNoMode0Value"
            ' <------------------------------------------------- SPAP Interface 2 UNI

            ' <------------------------------------------------- SPAP STANDARD 3 POS
            Me.gl_InvoiceNumberRegExp = "([a-z]{0,2}[0-9]{2,12}[a-z]{0,3})|([0-9a-z]{1,3}[0-9]{2,12}([./-][0-9a-z]{1,8})?)|([0-9a-z]{1,3}[0-9]{2,12}[/-][0-9]{1,2}[./-][0-9]{1,4})|([0-9a-z]{1,6}[./-][0-9a-z]{0,3}[0-9]{3,10}([./-][0-9a-z]{1,5})?)|([0-9]{1,2}/[0-9]{2,4}-[a-z]{0,2})[0-9]{4,12}"
            Me.gl_OrderNumberRegExp = "([0-9]{6,12})"
            ' <------------------------------------------------- SPAP STANDARD 3 POS

            ' <------------------------------------------------- SPAP STANDARD Barcodes ----------------------------->
            Me.gl_DocSplitBarcodeDetection = True
            Me.gl_BarcodeAttachmentUsePropertyBarcodesFound = True
            ' One barcode value; the bracketed list in the trailing comment is not the form set
            ' here.
            Me.gl_DocSplitterBarcodes = "012345678905" '"<barcode1/007075188><barcode2/007075188>"
            Me.gl_AttachmentBarcodeDetection = True
            ' Doubled quotes yield literal quote characters, so the stored value is two quoted
            ' values separated by a semicolon.
            Me.gl_BarcodeAttachmentvalue = """00000000"";""009876543215""" '"<barcode1/007075188><barcode2/007075188>"
            Me.gl_VariableBarcodeDocumentSplittingDetection = True
            ' Six to twelve digits, so "1234567" matches and "12345" does not.
            Me.gl_ValidVariableBarcodeRE = "[0-9]{6,12}" ' z.b. "[0-9]{6,12}" "[A-Z][0-9]{6}[A-Z]" 
            ' With False, a variable barcode repeating the previous value is not taken as valid.
            Me.gl_VariableBarcodeSameValueIsValid = False
            Me.gl_DocSplitterWithFingerprint = True
            Me.gl_BarcodeMustBeFound = False
            Me.gl_RouteDocSplitter2Trash = True
            ' <------------------------------------------------- SPAP STANDARD Barcodes -----------------------------< 

            Me.gl_ShowCreditorSpecificaOnlyInSupervisor = False
            Me.gl_ShowSubmenuOnlyInSupervisor = False
            Me.gl_ShowAltListAutomaticIfEmpty = True
            Me.gl_OverrideMenuUserAccounts = ""

            Me.gl_CurrentUserSubMenuOverrider = False

            Me.gl_PrepareDBSearch_Copy_VatNo = True
            Me.gl_PrepareDBSearch_Copy_CreditorId = True
            Me.gl_PrepareDBSearch_Copy_CompanyCode = True
            Me.gl_PrepareDBSearch_HideBankAccount = True

            Me.gl_ShowOrderNumbers = True

            Me.gl_TrainingExists_OnDocEnter = "ask|3"
            Me.gl_TrainingExists_OnNewValidLiefId = "ask|0"

            Me.gl_Env_Verification = "Verify1"
            Me.gl_Env_DocSeparator = "Verify3"
            Me.gl_Env_Wait1 = "Verify2"
            Me.gl_Env_Wait2 = "Verify2"

            Me.gl_ZUGFeRD_Import_Activate = False
            Me.gl_ZUGFeRD_Import_DoSPAPSearches = False
            Me.gl_ZUGFeRD_Import_SkipVerify = False

            Me.gl_RegionNameMessages = ""

            Me.gl_MarkDoctypeOtherAsDelete = False

#Region " new lowercase values "
            ' Reads the global field mapping, so AccPayGlobals.gFieldMapping must already be set
            ' or constructing the config fails.
            Me.gl_Training_TableReferenceField = AccPayGlobals.gFieldMapping.PosTotalNetAmount
            ' -1 is the "not configured" value stated at the field.
            Me.gl_FooterPage = -1
            'Mindestanzahl an Zeichen für DocSearch per Dactylogramm; -1 Wert ist nicht gesetzt, nimmt Standardeinstellung; Angabe in Booster Mastervariables
            Me.gl_Dactylogram_MinCharCount = -1
#End Region

        End Sub
    End Class
    ''' <summary>
    ''' Thin adapter that turns XConfig lookups on a CBoost into typed getters with fallback
    ''' defaults.
    ''' </summary>
    Friend Class SPAPConfigReader
        ''' <summary>
        ''' Assigned only by readSPAPConfig; the getters rely on it being set.
        ''' </summary>
        Private _booster As CBoost
        ''' <summary>
        ''' Private, so readSPAPConfig is the only path to an instance, and it always assigns
        ''' _booster right away.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Each getter passes the name and default through unchanged; all four add the same two
        ''' trailing arguments ("" and "1").
        ''' </summary>
        Public Function GetConfigParamBoolean(ByVal paramName As String, ByVal defaultValue As Boolean) As Boolean
            Dim outPutValue As Boolean
            outPutValue = _booster.GetXConfigValueBoolean(paramName, defaultValue, "", "1")
            Return outPutValue
        End Function
        Public Function GetConfigParamString(ByVal paramName As String, ByVal defaultValue As String) As String
            Dim outPutValue As String
            outPutValue = _booster.GetXConfigValueString(paramName, defaultValue, "", "1")
            Return outPutValue
        End Function
        Public Function GetConfigParamInteger(ByVal paramName As String, ByVal defaultValue As Integer) As Integer
            Dim outPutValue As Integer
            outPutValue = _booster.GetXConfigValueInteger(paramName, defaultValue, "", "1")
            Return outPutValue
        End Function
        Public Function GetConfigParamDouble(ByVal paramName As String, ByVal defaultValue As Double) As Double
            Dim outPutValue As Double
            outPutValue = _booster.GetXConfigValueDouble(paramName, defaultValue, "", "1")
            Return outPutValue
        End Function
        ''' <summary>
        ''' Checks whether the key exists, so callers can tell a configured value from a fallback
        ''' default.
        ''' </summary>
        Public Function ExistsParam(ByVal key As String) As Boolean
            Return _booster.ExistsXConfigValue(key)
        End Function
        ''' <summary>
        ''' Builds a fresh SPAPConfig with Reset defaults, so its constructor side effects on
        ''' AccPayGlobals.gSPCore happen here too.
        ''' </summary>
        Public Shared Function readSPAPConfig(ByVal booster As CBoost, ByVal fieldMapping As CFieldMapping_AccPay) As SPAPConfig
            Dim cfgReader As New SPAPConfigReader
            cfgReader._booster = booster
            Dim SPAPConfig As New SPAPConfig
            ' Only the enabled fields are read from configuration here; the reader is passed so
            ' ReadConfig can call back into the typed getters.
            SPAPConfig.EnabledFields.ReadConfig(fieldMapping, cfgReader)
            Return SPAPConfig
        End Function
    End Class
End Namespace
