' Document handler used for both invoice document names, forwarding completion, export and
' client-parameter preparation to XGlobals.SPAP. Most of the class is constraint methods. Each
' carries X4DConstraintHandlerAttribute with a name, Generating or Validating, and a number, plus
' one X4DUseFieldAttribute per field it involves. Each passes Result and Fields to the SPAP member
' named FieldConstrain_ followed by its own name. The numbers rise by 10 from 10 to 290 in
' declaration order, with EnabledFields alone at 10000. Only CheckDocTypAndOrderreference does
' work of its own, adjusting the position table's state after delegating.
Option Explicit On

Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.AddInManager
Imports Zendelor.AddIn.DRID

''' <summary>
''' Both document names map to this one class, so the same overrides and constraints serve invoices
''' with and without positions.
''' </summary>
<X4DHandlerAttribute(DCore.EDataHandlerType.Document, "InvoiceWithPositions")> _
   <X4DHandlerAttribute(DCore.EDataHandlerType.Document, "InvoiceWithoutPositions")> _
Public Class InvoiceDocumentTemplateHandler
       Inherits DocumentHandler

#Region "Public Methods"
       ''' <summary>
       ''' The third argument is passed as Nothing. True is returned whenever the delegate call
       ''' finishes without throwing, so this override never reports a failed completion by itself.
       ''' </summary>
       Public Overrides Function OnComplete(ByVal SuperDoc As SuperDoc, ByVal Result As RID) As Boolean
           XGlobals.SPAP.OnComplete_Invoice(SuperDoc, Result, Nothing)
           Return True
       End Function

       ''' <summary>
       ''' Export receives the incoming result and a separate outgoing result, and the delegate's
       ''' Boolean is returned as is.
       ''' </summary>
       Public Overrides Function OnExport(ByVal SuperDoc As SuperDoc, ByVal ResultIn As RID, ByVal ResultOut As RID) As Boolean
           Return XGlobals.SPAP.OnExport_Invoices(SuperDoc, ResultIn, ResultOut)
       End Function

       ''' <summary>
       ''' The string built by the delegate is returned unchanged, with nothing added here.
       ''' </summary>
       Public Overrides Function OnPrepareParamClientOut(ByVal SuperDoc As DCore.SuperDoc) As String
           Return XGlobals.SPAP.OnPrepareParamClientOut(SuperDoc)
       End Function

#End Region

#Region "Constraints"

#Region "Global constraints"

       ''' <summary>
       ''' Its number, 10000, sits far above the 10 to 290 used by the field constraints. DocSplitId
       ''' is the only field it declares, flagged True, False.
       ''' </summary>
       <X4DConstraintHandlerAttribute("EnabledFields", EConstraintType.Generating, 10000), _
        X4DUseFieldAttribute("DocSplitId", True, False)> _
       Public Function EnabledFields(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_EnabledFields(Result, Fields)
       End Function
#End Region

#Region "Field constraints"

       ''' <summary>
       ''' All nine creditor and company fields are declared with False, False. No other constraint
       ''' in this class declares every one of its fields with that pair.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetCreditorInformation", EConstraintType.Generating, 10), _
        X4DUseFieldAttribute("CreditorZip", False, False), _
        X4DUseFieldAttribute("CreditorCity", False, False), _
        X4DUseFieldAttribute("CreditorAccountNumber", False, False), _
        X4DUseFieldAttribute("CreditorCountry", False, False), _
        X4DUseFieldAttribute("CreditorBankNumber", False, False), _
        X4DUseFieldAttribute("CreditorIBAN", False, False), _
        X4DUseFieldAttribute("CompanyCode", False, False), _
        X4DUseFieldAttribute("CreditorId", False, False), _
        X4DUseFieldAttribute("CreditorName", False, False)> _
       Public Function SetCreditorInformation(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetCreditorInformation(Result, Fields)
       End Function

       ''' <summary>
       ''' In every constraint whose name starts with Set, the field named in the method carries
       ''' False as its first flag. Here that is CompanyCode, while CreditorId carries True, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetCreditorCompanycode", EConstraintType.Generating, 20), _
        X4DUseFieldAttribute("CreditorId", True, True), _
        X4DUseFieldAttribute("CompanyCode", False, False)> _
       Public Function SetCreditorCompanycode(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetCreditorCompanycode(Result, Fields)
       End Function

       <X4DConstraintHandlerAttribute("CheckDocTypAndOrderreference", EConstraintType.Generating, 30), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("OrderNumber", False, False), _
        X4DUseFieldAttribute("PosOrderNumber", True, False), _
        X4DUseFieldAttribute("DocumentType", False, False)> _
       Public Function CheckDocTypAndOrderreference(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           ' The delegate's result is captured first and returned at the end, so the table
           ' adjustment below never changes what the constraint reports.
           Dim RetVal As EGeneratingConstraintReturnValue
           Dim Ret_ As EGeneratingConstraintReturnValue
           Ret_ = XGlobals.SPAP.FieldConstrain_CheckDocTypAndOrderreference(Result, Fields)
           ' The table is found through the region name held in FieldMapping.TableOfPositionData.
           ' Because this runs after the delegate, the row count checked is the one the delegate
           ' left in Result.
           Dim tblPosData As Table = Result.Regions(XGlobals.SPAP.FieldMapping.TableOfPositionData).ToTable()
           ' An empty table in Present state is switched to Edit. For example, 0 rows and Present
           ' becomes Edit, 3 rows stays Present, and 0 rows in any other state is left alone. And
           ' does not short-circuit, so both sides are always evaluated.
           If tblPosData.Rows.Count = 0 And tblPosData.State = EState.Present Then tblPosData.State = EState.Edit
           Return Ret_
       End Function

       ''' <summary>
       ''' CreditorTaxId and CreditorSalesTaxId are the False, False fields here, while CreditorId
       ''' and CompanyCode carry True, True. Each tax ID field also has its own field handler for
       ''' approval.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckVatNr", EConstraintType.Generating, 40), _
        X4DUseFieldAttribute("CreditorId", True, True), _
        X4DUseFieldAttribute("CompanyCode", True, True), _
        X4DUseFieldAttribute("CreditorTaxId", False, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", False, False)> _
       Public Function CheckVatNr(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckVatNr(Result, Fields)
       End Function


       ''' <summary>
       ''' Besides PosNumber, the only declared field is ExpDateTime, flagged True, False.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetPosNumber", EConstraintType.Generating, 50), _
        X4DUseFieldAttribute("PosNumber", False, False), _
        X4DUseFieldAttribute("ExpDateTime", True, False)> _
       Public Function SetPosNumber(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetPosNumber(Result, Fields)
       End Function

       ''' <summary>
       ''' PosOrderNumber is declared False, False and OrderNumber True, False. CheckPosOrdernumber
       ''' at 70 declares PosOrderNumber again.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetPosOrdernumber", EConstraintType.Generating, 60), _
        X4DUseFieldAttribute("PosOrderNumber", False, False), _
        X4DUseFieldAttribute("OrderNumber", True, False)> _
       Public Function SetPosOrdernumber(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetPosOrdernumber(Result, Fields)
       End Function

       ''' <summary>
       ''' Unlike the earlier order constraints, this one flags CreditorId True, True. PosOrderItem
       ''' and PosOrderNumber both carry False, False.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckPosOrdernumber", EConstraintType.Generating, 70), _
        X4DUseFieldAttribute("PosOrderItem", False, False), _
        X4DUseFieldAttribute("DocumentType", True, False), _
        X4DUseFieldAttribute("PosOrderNumber", False, False), _
        X4DUseFieldAttribute("CreditorId", True, True)> _
       Public Function CheckPosOrdernumber(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckPosOrdernumber(Result, Fields)
       End Function

       ''' <summary>
       ''' Declares the same seven position fields as CheckPosQuantityPrice at 90. Here
       ''' PosPricingUnit alone has False, False, and the other six carry True, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetPosPriceUnit", EConstraintType.Generating, 80), _
        X4DUseFieldAttribute("PosPricingUnit", False, False), _
        X4DUseFieldAttribute("PosDiscount", True, True), _
        X4DUseFieldAttribute("PosExtraCharge", True, True), _
        X4DUseFieldAttribute("PosSinglePrice", True, True), _
        X4DUseFieldAttribute("PosQuantity", True, True), _
        X4DUseFieldAttribute("PosDiscountRate", True, True), _
        X4DUseFieldAttribute("PosTotalNetAmount", True, True)> _
       Public Function SetPosPriceUnit(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetPosPriceUnit(Result, Fields)
       End Function

       ''' <summary>
       ''' This is one of the four Validating constraints, so it returns
       ''' EValidatingConstraintReturnValue. Each method's return type matches the type named in its
       ''' attribute. All seven fields carry True, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckPosQuantityPrice", EConstraintType.Validating, 90), _
        X4DUseFieldAttribute("PosQuantity", True, True), _
        X4DUseFieldAttribute("PosPricingUnit", True, True), _
        X4DUseFieldAttribute("PosTotalNetAmount", True, True), _
        X4DUseFieldAttribute("PosExtraCharge", True, True), _
        X4DUseFieldAttribute("PosDiscountRate", True, True), _
        X4DUseFieldAttribute("PosSinglePrice", True, True), _
        X4DUseFieldAttribute("PosDiscount", True, True)> _
       Public Function CheckPosQuantityPrice(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckPosQuantityPrice(Result, Fields)
       End Function

       ''' <summary>
       ''' PosTaxRate and PosTaxAmount are both declared False, False. CheckPosTax at 110 covers the
       ''' same three fields plus CreditorCountry.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetPosTaxRateOrPosTaxAmount", EConstraintType.Generating, 100), _
        X4DUseFieldAttribute("PosTotalNetAmount", True, True), _
        X4DUseFieldAttribute("PosTaxRate", False, False), _
        X4DUseFieldAttribute("PosTaxAmount", False, False)> _
       Public Function SetPosTaxRateOrPosTaxAmount(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetPosTaxRateOrPosTaxAmount(Result, Fields)
       End Function

       ''' <summary>
       ''' Validating counterpart of the previous method. CreditorCountry is the one field flagged
       ''' True, False.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckPosTax", EConstraintType.Validating, 110), _
        X4DUseFieldAttribute("PosTaxRate", True, True), _
        X4DUseFieldAttribute("PosTaxAmount", True, True), _
        X4DUseFieldAttribute("PosTotalNetAmount", True, True), _
        X4DUseFieldAttribute("CreditorCountry", True, False)> _
       Public Function CheckPosTax(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckPosTax(Result, Fields)
       End Function

       ''' <summary>
       ''' PosOrderItem is the only False, False field. The two order numbers and the six price
       ''' fields all carry True, False.
       ''' </summary>
       <X4DConstraintHandlerAttribute("FindRelatedOrderpositions", EConstraintType.Generating, 120), _
        X4DUseFieldAttribute("OrderNumber", True, False), _
        X4DUseFieldAttribute("PosOrderNumber", True, False), _
        X4DUseFieldAttribute("PosOrderItem", False, False), _
        X4DUseFieldAttribute("PosDiscount", True, False), _
        X4DUseFieldAttribute("PosDiscountRate", True, False), _
        X4DUseFieldAttribute("PosSinglePrice", True, False), _
        X4DUseFieldAttribute("PosExtraCharge", True, False), _
        X4DUseFieldAttribute("PosQuantity", True, False), _
        X4DUseFieldAttribute("PosPricingUnit", True, False)> _
       Public Function FindRelatedOrderpositions(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_FindRelatedOrderpositions(Result, Fields)
       End Function

       ''' <summary>
       ''' Despite the Check prefix, this constraint is Generating. ValueOfGoods carries False, True
       ''' and PosTotalNetAmount True, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckPosSum_ValueOfGoods", EConstraintType.Generating, 130), _
        X4DUseFieldAttribute("PosTotalNetAmount", True, True), _
        X4DUseFieldAttribute("ValueOfGoods", False, True)> _
       Public Function CheckPosSum_ValueOfGoods(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckPosSum_ValueOfGoods(Result, Fields)
       End Function

       ''' <summary>
       ''' ExtraCharges is declared False, False, and ExtraCharges1 to 3 are declared True, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetExtraCharge", EConstraintType.Generating, 140), _
        X4DUseFieldAttribute("ExtraCharges1", True, True), _
        X4DUseFieldAttribute("ExtraCharges", False, False), _
        X4DUseFieldAttribute("ExtraCharges2", True, True), _
        X4DUseFieldAttribute("ExtraCharges3", True, True)> _
       Public Function SetExtraCharge(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetExtraCharge(Result, Fields)
       End Function

       ''' <summary>
       ''' Validating. All nine header amounts carry True, True, including ValueOfGoods from
       ''' CheckPosSum_ValueOfGoods and the three extra-charge fields from SetExtraCharge.
       ''' </summary>
       <X4DConstraintHandlerAttribute("NetValueOfGoodsExtraCharges", EConstraintType.Validating, 150), _
        X4DUseFieldAttribute("ValueOfGoods", True, True), _
        X4DUseFieldAttribute("Discount", True, True), _
        X4DUseFieldAttribute("NetAmount1", True, True), _
        X4DUseFieldAttribute("NetAmount2", True, True), _
        X4DUseFieldAttribute("NetAmount3", True, True), _
        X4DUseFieldAttribute("NetAmount4", True, True), _
        X4DUseFieldAttribute("ExtraCharges1", True, True), _
        X4DUseFieldAttribute("ExtraCharges2", True, True), _
        X4DUseFieldAttribute("ExtraCharges3", True, True)> _
       Public Function NetValueOfGoodsExtraCharges(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_NetValueOfGoodsExtraCharges(Result, Fields)
       End Function

       ''' <summary>
       ''' CalculateVatRate1 to 4 declare the same pattern for their index N. TaxRateN is False,
       ''' False; TaxAmountN and NetAmountN are True, True; CreditorId, CreditorSalesTaxId and
       ''' CompanyCode are True, False. Only the attribute order differs between them.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CalculateVatRate1", EConstraintType.Generating, 160), _
        X4DUseFieldAttribute("TaxAmount1", True, True), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False), _
        X4DUseFieldAttribute("TaxRate1", False, False), _
        X4DUseFieldAttribute("NetAmount1", True, True), _
        X4DUseFieldAttribute("CreditorId", True, False)> _
       Public Function CalculateVatRate1(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CalculateVatRate1(Result, Fields)
       End Function

       ''' <summary>
       ''' Same field pattern as CalculateVatRate1, applied to index 2 at number 170.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CalculateVatRate2", EConstraintType.Generating, 170), _
        X4DUseFieldAttribute("TaxAmount2", True, True), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False), _
        X4DUseFieldAttribute("TaxRate2", False, False), _
        X4DUseFieldAttribute("NetAmount2", True, True)> _
       Public Function CalculateVatRate2(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CalculateVatRate2(Result, Fields)
       End Function

       ''' <summary>
       ''' Same field pattern as CalculateVatRate1, applied to index 3 at number 180.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CalculateVatRate3", EConstraintType.Generating, 180), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False), _
        X4DUseFieldAttribute("TaxRate3", False, False), _
        X4DUseFieldAttribute("TaxAmount3", True, True), _
        X4DUseFieldAttribute("NetAmount3", True, True), _
        X4DUseFieldAttribute("CreditorId", True, False)> _
       Public Function CalculateVatRate3(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CalculateVatRate3(Result, Fields)
       End Function

       ''' <summary>
       ''' Same field pattern as CalculateVatRate1, applied to index 4 at number 190.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CalculateVatRate4", EConstraintType.Generating, 190), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False), _
        X4DUseFieldAttribute("TaxRate4", False, False), _
        X4DUseFieldAttribute("TaxAmount4", True, True), _
        X4DUseFieldAttribute("NetAmount4", True, True)> _
       Public Function CalculateVatRate4(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CalculateVatRate4(Result, Fields)
       End Function

       ''' <summary>
       ''' CheckNetVat1 to 4 are Generating despite their names. They flag TaxRateN, TaxAmountN and
       ''' NetAmountN as False, True, where the CalculateVatRate constraints used False, False and
       ''' True, True for those fields.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckNetVat1", EConstraintType.Generating, 200), _
        X4DUseFieldAttribute("TaxRate1", False, True), _
        X4DUseFieldAttribute("TaxAmount1", False, True), _
        X4DUseFieldAttribute("NetAmount1", False, True), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False)> _
       Public Function CheckNetVat1(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckNetVat1(Result, Fields)
       End Function

       ''' <summary>
       ''' Same declarations as CheckNetVat1, applied to index 2.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckNetVat2", EConstraintType.Generating, 210), _
        X4DUseFieldAttribute("TaxRate2", False, True), _
        X4DUseFieldAttribute("TaxAmount2", False, True), _
        X4DUseFieldAttribute("NetAmount2", False, True), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False)> _
       Public Function CheckNetVat2(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckNetVat2(Result, Fields)
       End Function

       ''' <summary>
       ''' Same declarations as CheckNetVat1, applied to index 3.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckNetVat3", EConstraintType.Generating, 220), _
        X4DUseFieldAttribute("TaxRate3", False, True), _
        X4DUseFieldAttribute("TaxAmount3", False, True), _
        X4DUseFieldAttribute("NetAmount3", False, True), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False)> _
       Public Function CheckNetVat3(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckNetVat3(Result, Fields)
       End Function

       ''' <summary>
       ''' Same declarations as CheckNetVat1, applied to index 4.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckNetVat4", EConstraintType.Generating, 230), _
        X4DUseFieldAttribute("TaxRate4", False, True), _
        X4DUseFieldAttribute("TaxAmount4", False, True), _
        X4DUseFieldAttribute("NetAmount4", False, True), _
        X4DUseFieldAttribute("CreditorId", True, False), _
        X4DUseFieldAttribute("CreditorSalesTaxId", True, False), _
        X4DUseFieldAttribute("CompanyCode", True, False)> _
       Public Function CheckNetVat4(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckNetVat4(Result, Fields)
       End Function

       ''' <summary>
       ''' All nine fields carry False, True: the four net amounts, the four tax amounts and
       ''' GrossAmount.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckGrossAmount", EConstraintType.Generating, 240), _
        X4DUseFieldAttribute("NetAmount1", False, True), _
        X4DUseFieldAttribute("NetAmount2", False, True), _
        X4DUseFieldAttribute("NetAmount3", False, True), _
        X4DUseFieldAttribute("NetAmount4", False, True), _
        X4DUseFieldAttribute("TaxAmount1", False, True), _
        X4DUseFieldAttribute("TaxAmount2", False, True), _
        X4DUseFieldAttribute("TaxAmount3", False, True), _
        X4DUseFieldAttribute("TaxAmount4", False, True), _
        X4DUseFieldAttribute("GrossAmount", False, True)> _
       Public Function CheckGrossAmount(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckGrossAmount(Result, Fields)
       End Function

       ''' <summary>
       ''' PosArticleNumber, PosQuantityUnit and PosArticleText carry False, False. The order number
       ''' and order item carry True, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("SetPosText", EConstraintType.Generating, 250), _
        X4DUseFieldAttribute("PosArticleNumber", False, False), _
        X4DUseFieldAttribute("PosOrderNumber", True, True), _
        X4DUseFieldAttribute("PosOrderItem", True, True), _
        X4DUseFieldAttribute("PosQuantityUnit", False, False), _
        X4DUseFieldAttribute("PosArticleText", False, False)> _
       Public Function SetPosText(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_SetPosText(Result, Fields)
       End Function

       ''' <summary>
       ''' ScanDate and DocumentDate carry True, False, and GrossAmount carries True, True. All ten
       ''' payment-target fields carry False, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckPaymentConditions", EConstraintType.Generating, 260), _
        X4DUseFieldAttribute("ScanDate", True, False), _
        X4DUseFieldAttribute("DocumentDate", True, False), _
        X4DUseFieldAttribute("PaymentTarget1Percent", False, True), _
        X4DUseFieldAttribute("PaymentTarget1Days", False, True), _
        X4DUseFieldAttribute("PaymentTarget1Amount", False, True), _
        X4DUseFieldAttribute("PaymentTarget1Date", False, True), _
        X4DUseFieldAttribute("PaymentTarget2Percent", False, True), _
        X4DUseFieldAttribute("PaymentTarget2Days", False, True), _
        X4DUseFieldAttribute("PaymentTarget2Amount", False, True), _
        X4DUseFieldAttribute("PaymentTarget2Date", False, True), _
        X4DUseFieldAttribute("PaymentTargetNetDays", False, True), _
        X4DUseFieldAttribute("PaymentTargetNetDate", False, True), _
        X4DUseFieldAttribute("GrossAmount", True, True)> _
       Public Function CheckPaymentConditions(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckPaymentConditions(Result, Fields)
       End Function

       ''' <summary>
       ''' OwnSalesTaxId is declared False, True and CompanyCode True, True. CheckOwnVatNr at 280
       ''' declares both fields again.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CompanyCodeOwnVatNo", EConstraintType.Generating, 270), _
        X4DUseFieldAttribute("CompanyCode", True, True), _
        X4DUseFieldAttribute("OwnSalesTaxId", False, True)> _
       Public Function CompanyCodeOwnVatNo(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CompanyCodeOwnVatNo(Result, Fields)
       End Function

       ''' <summary>
       ''' Adds DocumentType as True, True and the four TaxRate fields as False, True to the pair
       ''' used by CompanyCodeOwnVatNo.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckOwnVatNr", EConstraintType.Generating, 280), _
        X4DUseFieldAttribute("CompanyCode", True, True), _
        X4DUseFieldAttribute("TaxRate1", False, True), _
        X4DUseFieldAttribute("TaxRate2", False, True), _
        X4DUseFieldAttribute("TaxRate3", False, True), _
        X4DUseFieldAttribute("TaxRate4", False, True), _
        X4DUseFieldAttribute("DocumentType", True, True), _
        X4DUseFieldAttribute("OwnSalesTaxId", False, True)> _
       Public Function CheckOwnVatNr(ByVal Result As RID, ByVal Fields As FieldDictionary) As EGeneratingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckOwnVatNr(Result, Fields)
       End Function

       ''' <summary>
       ''' This is the last constraint and one of the four Validating ones. CountrySpecificCode
       ''' carries False, True.
       ''' </summary>
       <X4DConstraintHandlerAttribute("CheckCountrySpecificCode", EConstraintType.Validating, 290), _
        X4DUseFieldAttribute("CreditorCountry", True, False), _
        X4DUseFieldAttribute("CountrySpecificCode", False, True)> _
       Public Function CheckCountrySpecificCode(ByVal Result As RID, ByVal Fields As FieldDictionary) As EValidatingConstraintReturnValue
           Return XGlobals.SPAP.FieldConstrain_CheckCountrySpecificCode(Result, Fields)
       End Function

#End Region

#End Region

End Class
