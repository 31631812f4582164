' Defines named string constants for field identifiers, and each value is exactly the text of its
' own name, so Fields.InvoiceNumber yields "InvoiceNumber". Callers share one spelling per field
' instead of repeating literals. Const values are substituted into referencing code at compile
' time, so editing a value changes the key every caller uses, while renaming an identifier alone
' leaves the text unchanged. The class is Friend, so these names are visible only inside their own
' assembly.
Namespace SPAP.Constants
    ''' <summary>
    ''' SAP_AP Systemfelder
    ''' </summary>
    Friend Class Fields
        ''' <summary>
        ''' Entries run in alphabetical order by identifier, and each value repeats its identifier
        ''' exactly, including case.
        ''' </summary>
        Public Const Addressee As String = "Addressee"
        Public Const ArchivId As String = "ArchivId"
        Public Const Barcode As String = "Barcode"
        Public Const Client As String = "Client"
        Public Const CompanyCode As String = "CompanyCode"
        Public Const CountrySpecificCode As String = "CountrySpecificCode"
        ''' <summary>
        ''' The ten Creditor-prefixed names, from CreditorAccountNumber to CreditorZip, form one
        ''' group, and CreditorTaxId and CreditorSalesTaxId are separate keys.
        ''' </summary>
        Public Const CreditorAccountNumber As String = "CreditorAccountNumber"
        Public Const CreditorBankNumber As String = "CreditorBankNumber"
        Public Const CreditorCity As String = "CreditorCity"
        Public Const CreditorCountry As String = "CreditorCountry"
        Public Const CreditorIBAN As String = "CreditorIBAN"
        Public Const CreditorId As String = "CreditorId"
        Public Const CreditorName As String = "CreditorName"
        Public Const CreditorSalesTaxId As String = "CreditorSalesTaxId"
        Public Const CreditorTaxId As String = "CreditorTaxId"
        Public Const CreditorZip As String = "CreditorZip"
        Public Const Currency1 As String = "Currency1"
        Public Const Dactylogram As String = "Dactylogram"
        Public Const DactylogramSafeguard As String = "DactylogramSafeguard"
        Public Const Discount As String = "Discount"
        Public Const DocId As String = "DocId"
        Public Const DocSplitId As String = "DocSplitId"
        Public Const DocumentDate As String = "DocumentDate"
        Public Const DocumentType As String = "DocumentType"
        Public Const DueDate As String = "DueDate"
        Public Const ExportFullText As String = "ExportFullText"
        ''' <summary>
        ''' The unnumbered ExtraCharges is a distinct key from ExtraCharges1 to ExtraCharges3,
        ''' giving four names in all.
        ''' </summary>
        Public Const ExtraCharges As String = "ExtraCharges"
        Public Const ExtraCharges1 As String = "ExtraCharges1"
        Public Const ExtraCharges2 As String = "ExtraCharges2"
        Public Const ExtraCharges3 As String = "ExtraCharges3"
        Public Const GrossAmount As String = "GrossAmount"
        Public Const InvoiceNumber As String = "InvoiceNumber"
        Public Const LastUser As String = "LastUser"
        Public Const LockIndicator As String = "LockIndicator"
        Public Const MainEntityId As String = "MainEntityId"
        ''' <summary>
        ''' NetAmount1 to NetAmount4 run parallel to TaxAmount1 to TaxAmount4 and TaxRate1 to
        ''' TaxRate4, each set numbered 1 through 4.
        ''' </summary>
        Public Const NetAmount1 As String = "NetAmount1"
        Public Const NetAmount2 As String = "NetAmount2"
        Public Const NetAmount3 As String = "NetAmount3"
        Public Const NetAmount4 As String = "NetAmount4"
        Public Const OrderNumber As String = "OrderNumber"
        Public Const OwnSalesTaxId As String = "OwnSalesTaxId"
        ''' <summary>
        ''' PaymentTarget1 and PaymentTarget2 each have Amount, Date, Days and Percent names,
        ''' whereas PaymentTargetNet has only Date and Days.
        ''' </summary>
        Public Const PaymentTarget1Amount As String = "PaymentTarget1Amount"
        Public Const PaymentTarget1Date As String = "PaymentTarget1Date"
        Public Const PaymentTarget1Days As String = "PaymentTarget1Days"
        Public Const PaymentTarget1Percent As String = "PaymentTarget1Percent"
        Public Const PaymentTarget2Amount As String = "PaymentTarget2Amount"
        Public Const PaymentTarget2Date As String = "PaymentTarget2Date"
        Public Const PaymentTarget2Days As String = "PaymentTarget2Days"
        Public Const PaymentTarget2Percent As String = "PaymentTarget2Percent"
        Public Const PaymentTargetNetDate As String = "PaymentTargetNetDate"
        Public Const PaymentTargetNetDays As String = "PaymentTargetNetDays"
        ''' <summary>
        ''' There are seventeen Pos-prefixed names. PosDiscount and PosExtraCharge differ from
        ''' Discount and ExtraCharges, singular against plural, so they never collide.
        ''' </summary>
        Public Const PosArticleNumber As String = "PosArticleNumber"
        Public Const PosArticleText As String = "PosArticleText"
        Public Const PosCostCenter As String = "PosCostCenter"
        Public Const PosDiscount As String = "PosDiscount"
        Public Const PosDiscountRate As String = "PosDiscountRate"
        Public Const PosExtraCharge As String = "PosExtraCharge"
        Public Const PosGLAccount As String = "PosGLAccount"
        Public Const PosNumber As String = "PosNumber"
        Public Const PosOrderItem As String = "PosOrderItem"
        Public Const PosOrderNumber As String = "PosOrderNumber"
        Public Const PosPricingUnit As String = "PosPricingUnit"
        Public Const PosQuantity As String = "PosQuantity"
        Public Const PosQuantityUnit As String = "PosQuantityUnit"
        Public Const PosSinglePrice As String = "PosSinglePrice"
        Public Const PosTaxAmount As String = "PosTaxAmount"
        Public Const PosTaxRate As String = "PosTaxRate"
        Public Const PosTotalNetAmount As String = "PosTotalNetAmount"
        Public Const ReceiverSimple As String = "ReceiverSimple"
        Public Const RegionMessages As String = "RegionMessages"
        ''' <summary>
        ''' The SAP_ names keep the underscore in both identifier and value, and Client is a
        ''' separate key from SAP_R3Client.
        ''' </summary>
        Public Const SAP_Project As String = "SAP_Project"
        Public Const SAP_R3Client As String = "SAP_R3Client"
        Public Const SAP_SysId As String = "SAP_SysId"
        Public Const ScanDate As String = "ScanDate"
        Public Const Search1 As String = "Search1"
        Public Const Search2 As String = "Search2"
        Public Const ServiceDate As String = "ServiceDate"
        ''' <summary>
        ''' TableOfPositionData carries no Pos prefix, unlike the other position names.
        ''' </summary>
        Public Const TableOfPositionData As String = "TableOfPositionData"
        Public Const TaxAmount1 As String = "TaxAmount1"
        Public Const TaxAmount2 As String = "TaxAmount2"
        Public Const TaxAmount3 As String = "TaxAmount3"
        Public Const TaxAmount4 As String = "TaxAmount4"
        Public Const TaxRate1 As String = "TaxRate1"
        Public Const TaxRate2 As String = "TaxRate2"
        Public Const TaxRate3 As String = "TaxRate3"
        Public Const TaxRate4 As String = "TaxRate4"
        Public Const ValueOfGoods As String = "ValueOfGoods"
    End Class
End Namespace
