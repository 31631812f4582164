' Fills the mapping with one of two built-in layouts chosen by an integer mode. Mode 1 names the
' tables reached through TableAddressee, Currencies, MonthNames and Quantities and configures most
' locally owned mapping objects explicitly. Mode 0 gives those four a second set of table names
' and otherwise replaces each local object with a fresh instance, leaving it at whatever its
' constructor sets. Any other mode only records the value. Callers that cached a mapping object
' before the call may keep using a replaced instance.
Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

  Partial Public Class CDatabaseMapping_AccPay

    ''' <summary>
    ''' The mode is stored first, so DefaultDatabaseMappingMode reports it even when no branch
    ''' matches; for example mode 2 sets the field and changes no table name.
    ''' </summary>
    Friend Sub SetDefaultDatabaseMapping(ByVal mode As Integer)
      _defaultDatabaseMappingMode = mode

      If mode = 1 Then
        With TableAddressee
          .Name = "Master_Debitor"
          .ColumnCompanyCode = "COMPANYCODE"
          .ColumnDPRO1 = "DPRO1"
          .ColumnDPRO2 = "DPRO2"
          .ColumnDPRO3 = "DPRO3"
          .ColumnDPRO4 = "DPRO4"
          .ColumnDPRO5 = "DPRO5"
          .ColumnDRE = "DRE"
          .ColumnSimple = "SIMPLE"
        End With

        ' Currencies resolves to the context engine's object, so these names are written into
        ' shared context state, not into this class.
        With Currencies
          .Name = "cxkCurrency"
          .ColumnKey = "KEY"
          .ColumnNList = "NLIST"
          .ColumnValue = "VALUE"
        End With


        ' mCreditorData is configured in place, unlike mCreditorTableSearch below, which is
        ' replaced.
        mCreditorData.Name = "Master_Creditor"
        mCreditorData.ColumnId = "CREDITORID"
        mCreditorData.ColumnName = "NAME1"
        mCreditorData.ColumnCountryCode = "COUNTRYCODE"
        mCreditorData.ColumnCompanyCode = "COMPANYCODE"
        mCreditorData.ColumnZip = "ZIP"
        mCreditorData.ColumnCity = "CITY"
        mCreditorData.ColumnAccountNumber = "BANKACCOUNT"
        mCreditorData.ColumnBankNumber = "BANKSORTCODE"
        mCreditorData.ColumnBankAccountCountry = "BANKCOUNTRY"

        mCreditorData.ColumnSalesTaxId = "VATREGNO"
        mCreditorData.ColumnTaxId = "NATIONALTAX"
        mCreditorData.ColumnIBAN = "IBAN"
        mCreditorData.ColumnXPRO1 = "XPRO1"
        mCreditorData.ColumnXPRO2 = "XPRO2"
        mCreditorData.ColumnXPRO3 = "XPRO3"
        mCreditorData.ColumnXPRO4 = "XPRO4"
        mCreditorData.ColumnXPRO5 = "XPRO5"

        ' The extension table name depends on which spelling the configured master-data tables
        ' contain: if Master_CreditorExtension exists it is used, otherwise the other spelling is
        ' taken without any check.
        If modBooster.App.Config.CID.BaseConfiguration.DBLayout.MasterDataTables.ItemExists("Master_CreditorExtension") Then
          mCreditorExtensionData.Name = "Master_CreditorExtension"
        Else
          mCreditorExtensionData.Name = "Master_CreditorExtention"
        End If
        mCreditorExtensionData.ColumnId = "CREDITORID"
        mCreditorExtensionData.ColumnEPRO1 = "EPRO1"
        mCreditorExtensionData.ColumnEPRO2 = "EPRO2"
        mCreditorExtensionData.ColumnEPRO3 = "EPRO3"
        mCreditorExtensionData.ColumnEPRO4 = "EPRO4"
        mCreditorExtensionData.ColumnEPRO5 = "EPRO5"

        ' Replaced rather than configured, so the search mapping returns to its constructor state
        ' on every mode-1 call.
        mCreditorTableSearch = New CDatabaseCreditorTableSearch


        With mDocType
          .Name = "cxkDocType"
          .ColumnKey = "KEY"
          .ColumnNList = "NLIST"
          .ColumnValue = "VALUE"
        End With

        With mInvoicenumber
          .Name = "cxkInvoiceNumber"
          .ColumnKey = "KEY"
          .ColumnNList = "NLIST"
        End With

        With MonthNames
          .Name = "cxkMonthNames"
          .ColumnMonthID = "MONTHID"
          .ColumnName = "NAME"
        End With

        mOrderDate = New CDatabaseOrderDate
        ' Required fields are initialised in the constructor of CDatabaseOrderDate

        With mOrdernumber
          .Name = "cxkOrderNumber"
          .ColumnKey = "KEY"
          .ColumnNList = "NLIST"
        End With

        ' Name and ColumnSalesTaxId of this object forward to the context engine's
        ' OwnSalesTaxIdData, so only ColumnCompanyCode stays local; the other two assignments
        ' change shared state.
        With mOwnSalesTaxIdData
          .Name = "Master_OwnVatRegNo"
          .ColumnCompanyCode = "COMPANYCODE"
          .ColumnSalesTaxId = "VATREGNO"
        End With

        ' These values overwrite the defaults from CDatabasePaymentTarget's constructor; for
        ' example the anchor column becomes ANCHOR instead of ANKER and the table name becomes
        ' cxkPaymentTarget instead of cxkValuta.
        With mPaymentTarget
          .Name = "cxkPaymentTarget"
          .ColumnAnchor = "ANCHOR"
          .ColumnExample = "COMMENT"
          .ColumnExpandRule = "EXPAND"
          .ColumnGroups = "GROUPS"
          .ColumnRegExp = "REGEXP"
        End With

        With mPositionData
          .Name = "Master_Transaction"
          .ColumnCreditorId = "CREDITORID"
          .ColumnOrderNumber = "ORDERNUMBER"
          .ColumnOrderItem = "ORDERITEM"
          .ColumnPricingUnit = "PRICINGUNIT"
          .ColumnQuantity = "QUANTITY"
          .ColumnQuantityUnit = "QUANTITYUNIT"
          .ColumnSinglePrice = "SINGLEPRICE"
          .ColumnText = "SHORTTEXT"
          .ColumnArticleNumber = "ARTICLENUMBER"
        End With

        With Quantities
          .Name = "cxkQuantityUnits"
          .ColumnKey = "KEY"
          .ColumnValue = "VALUE"
        End With

        mServiceDate = New CDatabaseServiceDate
        ' Required fields are initialised in the constructor of CDatabaseServiceDate


        mTaxData.Name = "cxkTaxRates"
        mTaxData.ColumnCountryCode = "COUNTRYCODE"
        mTaxData.ColumnTax = "TAXRATE"

        ' Goes through CDatabaseOldTaxData, so these six assignments write into the context
        ' engine's TaxData; rate columns five to ten stay empty.
        mOldTaxData.Name = "Master_TaxRates"
        mOldTaxData.ColumnCountryCode = "COUNTRYCODE"
        mOldTaxData.ColumnTax1 = "TAXRATE1"
        mOldTaxData.ColumnTax2 = "TAXRATE2"
        mOldTaxData.ColumnTax3 = "TAXRATE3"
        mOldTaxData.ColumnTax4 = "TAXRATE4"

        mTaxEUData.Name = "Master_EU"
        mTaxEUData.ColumnCountryCode = "KEY"
        mTaxEUData.ColumnCountryText = "COUNTRY"

        ' Due-date and pricing-unit mappings are reset to their constructor state in both modes.
        mDueDate = New CDatabaseDueDate

        mPricingUnit = New CDatabasePricingUnit

      ElseIf mode = 0 Then


        ' initialise mapping to standard mapping
        With TableAddressee
          ' Mode 0 keeps every column name of mode 1 for these four tables and changes only table
          ' names, e.g. Currencies becomes cxkWaehrung instead of cxkCurrency.
          .Name = "Stamm_Adressat"
          .ColumnCompanyCode = "COMPANYCODE"
          .ColumnDPRO1 = "DPRO1"
          .ColumnDPRO2 = "DPRO2"
          .ColumnDPRO3 = "DPRO3"
          .ColumnDPRO4 = "DPRO4"
          .ColumnDPRO5 = "DPRO5"
          .ColumnDRE = "DRE"
          .ColumnSimple = "SIMPLE"
        End With

        With Currencies
          .Name = "cxkWaehrung"
          .ColumnKey = "KEY"
          .ColumnNList = "NLIST"
          .ColumnValue = "VALUE"
        End With


        ' From here each locally owned object is replaced and not configured further, so its names
        ' are its constructor or field defaults, e.g. the payment target gets cxkValuta and ANKER.
        mCreditorData = New CDatabaseCreditor_AccPay
        mCreditorExtensionData = New CDatabaseCreditorExtension

        mCreditorTableSearch = New CDatabaseCreditorTableSearch

        mDocType = New CDatabaseDocType

        mInvoicenumber = New CDatabaseInvoicenumber

        With MonthNames
          .Name = "cxkMonatsnamen"
          .ColumnMonthID = "MONTHID"
          .ColumnName = "NAME"
        End With

        mOrderDate = New CDatabaseOrderDate
        ' Required fields are initialised in the constructor of CDatabaseOrderDate

        mOrdernumber = New CDatabaseOrdernumber

        mOwnSalesTaxIdData = New CDatabaseOwnSalesTaxId_AccPay

        mPaymentTarget = New CDatabasePaymentTarget

        mPositionData = New CDatabasePosition

        With Quantities
          .Name = "cxkMengeneinheiten"
          .ColumnKey = "KEY"
          .ColumnValue = "VALUE"
        End With

        mServiceDate = New CDatabaseServiceDate
        ' Required fields are initialised in the constructor of CDatabaseServiceDate

        mTaxData = New CDatabaseTaxData

        ' The new objects for old tax data and own sales-tax id read their forwarded names from
        ' context objects this branch never resets, so names set by an earlier mode-1 call stay
        ' visible through them.
        mOldTaxData = New CDatabaseOldTaxData(Me)

        mTaxEUData = New CDatabaseEU

        mDueDate = New CDatabaseDueDate

        mPricingUnit = New CDatabasePricingUnit

      End If
    End Sub

  End Class

End Namespace
