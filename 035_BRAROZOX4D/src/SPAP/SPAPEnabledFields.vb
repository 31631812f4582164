' Turns configuration parameters into on/off states for extraction fields, organised into groups
' whose state can gate or force other fields. ReadConfig builds each EnabledField through AddField
' with a hard-coded default and registers it in _enabledFields (config name to state) and
' _mapFieldName2Config (mapped name to config name). It then overlays configured values with
' ReadGroup and ReadField. Dependent sub-groups take their defaults from a parent field's final
' state and are not read from configuration, so the order of blocks in ReadConfig matters.
' IsEnabled answers lookups by mapped name; before ReadConfig both dictionaries are empty and any
' non-empty name reports enabled.
Imports System.Collections.Generic
Imports BRAROZO.X4D.SPAP.Utils

Namespace SPAP
Friend Class SPAPEnabledFields
    ''' <summary>
    ''' One configurable field: the name used by the field mapping, the name used to build its
    ''' parameter key, and its current state; state changes go through UpdateState so the owning
    ''' class's dictionary and this object stay in step.
    ''' </summary>
    Friend Class EnabledField
        Public Sub New(mappedName As String, configName As String, isEnabled As Boolean)
            Me.MappedName = mappedName
            Me.ConfigName = configName
            _isEnabled = isEnabled
        End Sub

        Public MappedName As String
        Public ConfigName As String
        Private _isEnabled As Boolean
        Public ReadOnly Property isEnabled() As Boolean
            Get
                Return _isEnabled
            End Get
        End Property

        ''' <summary>
        ''' Writes the new state both into the given dictionary under ConfigName and into the field,
        ''' so callers must pass the owner's _enabledFields for IsEnabled lookups to see the change.
        ''' </summary>
        Public Sub UpdateState(enabledFields As StringDictionaryNoEmptyKeys(Of Boolean), isEnabled As Boolean)
            enabledFields(Me.ConfigName) = isEnabled
            _isEnabled = isEnabled
        End Sub

    End Class

    ''' <summary>
    ''' Fields of one group keyed by config name; IsEnabled is set once by ReadConfig, either to
    ''' whether any member ended up enabled or to a parent field's state, and does not follow later
    ''' UpdateState calls on members.
    ''' </summary>
    Friend Class EnabledGroup
        Inherits StringDictionaryNoEmptyKeys(Of EnabledField)
        Public IsEnabled As Boolean
    End Class

    ''' <summary>
    ''' Config name to legacy full parameter name; an entry exists only when the current
    ''' Fields:Enable_ parameter is absent, so the current name wins when both are present.
    ''' </summary>
    Private _deprecatedParams As New Dictionary(Of String, String)

    ''' <summary>
    ''' Config name to current state; IsEnabled returns from here, so every state change must pass
    ''' through AddField or UpdateState.
    ''' </summary>
    Private _enabledFields As New StringDictionaryNoEmptyKeys(Of Boolean)
    Private _mapFieldName2Config As New StringDictionaryNoEmptyKeys(Of String) ' mappedname:configname

    ''' <summary>
    ''' These groups and the fields below stay Nothing until ReadConfig creates them.
    ''' </summary>
    Friend GroupCreditor As EnabledGroup
    Friend GroupFooter As EnabledGroup
    Friend GroupHeader As EnabledGroup
    Friend GroupLineItems As EnabledGroup
    Friend GroupNetAmount1 As EnabledGroup
    Friend GroupNetAmount2 As EnabledGroup
    Friend GroupNetAmount3 As EnabledGroup
    Friend GroupNetAmount4 As EnabledGroup
    Friend GroupPaymentTarget As EnabledGroup
    Friend GroupPosSinglePrice As EnabledGroup
    Friend GroupPosTax As EnabledGroup

    ''' <summary>
    ''' Each field is assigned by AddField through its ByRef parameter, so every ReadConfig run
    ''' replaces the object.
    ''' </summary>
    Friend Addressee As EnabledField
    Friend Barcode As EnabledField
    Friend CompanyCode As EnabledField
    Friend CountrySpecificCode As EnabledField
    Friend CreditorAccountNumber As EnabledField
    Friend CreditorBankNumber As EnabledField
    Friend CreditorCity As EnabledField
    Friend CreditorCountry As EnabledField
    Friend CreditorIBAN As EnabledField
    Friend CreditorId As EnabledField
    Friend CreditorName As EnabledField
    Friend CreditorSalesTaxId As EnabledField
    Friend CreditorTaxId As EnabledField
    Friend CreditorZip As EnabledField
    Friend Currency1 As EnabledField
    Friend Dactylogram As EnabledField
    Friend DactylogramSafeguard As EnabledField
    Friend Discount As EnabledField
    Friend DocumentDate As EnabledField
    Friend DocumentType As EnabledField
    Friend DueDate As EnabledField
    Friend ExtraCharges1 As EnabledField
    Friend ExtraCharges2 As EnabledField
    Friend ExtraCharges3 As EnabledField
    Friend GrossAmount As EnabledField
    Friend InvoiceNumber As EnabledField
    Friend NetAmount1 As EnabledField
    Friend NetAmount2 As EnabledField
    Friend NetAmount3 As EnabledField
    Friend NetAmount4 As EnabledField
    Friend OrderNumber As EnabledField
    Friend OwnSalesTaxId As EnabledField
    Friend PaymentTarget1Amount As EnabledField
    Friend PaymentTarget1Date As EnabledField
    Friend PaymentTarget1Days As EnabledField
    Friend PaymentTarget1Percent As EnabledField
    Friend PaymentTarget2Amount As EnabledField
    Friend PaymentTarget2Date As EnabledField
    Friend PaymentTarget2Days As EnabledField
    Friend PaymentTarget2Percent As EnabledField
    Friend PaymentTargetNetDate As EnabledField
    Friend PaymentTargetNetDays As EnabledField
    Friend PosArticleNumber As EnabledField
    Friend PosArticleText As EnabledField
    Friend PosCostCenter As EnabledField
    Friend PosDiscount As EnabledField
    Friend PosDiscountRate As EnabledField
    Friend PosExtraCharge As EnabledField
    Friend PosGLAccount As EnabledField
    Friend PosNumber As EnabledField
    Friend PosOrderItem As EnabledField
    Friend PosOrderNumber As EnabledField
    Friend PosPricingUnit As EnabledField
    Friend PosQuantity As EnabledField
    Friend PosQuantityUnit As EnabledField
    Friend PosSinglePrice As EnabledField
    Friend PosTaxAmount As EnabledField
    Friend PosTaxRate As EnabledField
    Friend PosTotalNetAmount As EnabledField
    Friend ScanDate As EnabledField
    Friend Search1 As EnabledField
    Friend Search2 As EnabledField
    Friend ServiceDate As EnabledField
    Friend TableOfPositionData As EnabledField
    Friend TaxAmount1 As EnabledField
    Friend TaxAmount2 As EnabledField
    Friend TaxAmount3 As EnabledField
    Friend TaxAmount4 As EnabledField
    Friend TaxRate1 As EnabledField
    Friend TaxRate2 As EnabledField
    Friend TaxRate3 As EnabledField
    Friend TaxRate4 As EnabledField
    Friend ValueOfGoods As EnabledField

    ''' <summary>
    ''' Registers the legacy parameter name only when Fields:Enable_&lt;configName&gt; is absent;
    ''' Dictionary.Add throws on a repeated key, so a second ReadConfig on the same instance fails
    ''' if a legacy entry gets added again.
    ''' </summary>
    Private Sub CheckForDeprecatedParam(ByVal configReader As SPAPConfigReader, configName As String, oldParamName As String)
        Dim paramname As String = "Fields:Enable_" & configName
        If Not configReader.ExistsParam(paramname) Then
            _deprecatedParams.Add(configName, oldParamName)
        End If
    End Sub

    ''' <summary>
    ''' Reads one field, preferring a registered legacy parameter name, and passes the field's
    ''' current state as the default. Example: with no Fields:Enable_Barcode parameter,
    ''' Barcode_Extraction is read, and if that is missing too Barcode keeps its default of True.
    ''' </summary>
    Private Function ReadField(ByVal configReader As SPAPConfigReader, field As EnabledField) As Boolean
        Dim paramname As String
        If _deprecatedParams.ContainsKey(field.ConfigName) Then
            paramname = _deprecatedParams(field.ConfigName)
        Else
            paramname = "Fields:Enable_" & field.ConfigName
        End If
        field.UpdateState(_enabledFields, configReader.GetConfigParamBoolean(paramname, field.isEnabled))
        Return field.isEnabled
    End Function

    ''' <summary>
    ''' Creates the field with its default and stores it in the caller's variable through ByRef,
    ''' then registers it in both dictionaries so IsEnabled sees the default even for fields never
    ''' read from configuration; a Nothing group leaves the field ungrouped, as for
    ''' TableOfPositionData.
    ''' </summary>
    Private Sub AddField(group As EnabledGroup, ByRef field As EnabledField, mappedName As String, configName As String, defaultValue As Boolean)
        field = New EnabledField(mappedName, configName, defaultValue)
        If group IsNot Nothing Then
            group.Add(field.ConfigName, field)
        End If
        _enabledFields(field.ConfigName) = field.isEnabled
        _mapFieldName2Config(field.MappedName) = field.ConfigName
    End Sub

    ''' <summary>
    ''' When the group is switched off every member is forced to False without reading any
    ''' parameter; otherwise each member is read and the result tells whether at least one ended up
    ''' enabled. Example: header group on but all fourteen header parameters False returns False. An
    ''' empty group returns False.
    ''' </summary>
    Private Function ReadGroup(ByVal configReader As SPAPConfigReader, enableGroup As Boolean, group As EnabledGroup) As Boolean
        Dim anyFieldEnabled As Boolean = False
        For Each fieldName As String In group.Keys
            If Not enableGroup Then
                group(fieldName).UpdateState(_enabledFields, False)
            Else
                ReadField(configReader, group(fieldName))
                ' Every member is still read after the first enabled one is found; the flag only
                ' records that a hit occurred.
                If Not anyFieldEnabled AndAlso group(fieldName).isEnabled Then
                    anyFieldEnabled = True
                End If
            End If
        Next
        Return anyFieldEnabled
    End Function


    ''' <summary>
    ''' Null or empty gives False; a name under which no field was registered gives True, so fields
    ''' not managed here count as enabled; otherwise the stored state of the mapped config name is
    ''' returned.
    ''' </summary>
    Friend Function IsEnabled(mappedFieldName As String) As Boolean
        If String.IsNullOrEmpty(mappedFieldName) Then Return False

        Dim config As String = ""
        If Not _mapFieldName2Config.ContainsKey(mappedFieldName) Then
            Return True
        Else
            config = _mapFieldName2Config(mappedFieldName)
        End If

        ' AddField writes both dictionaries together, so this check only guards the lookup.
        Return If(Not _enabledFields.ContainsKey(config), True, _enabledFields(config))
    End Function

    ''' <summary>
    ''' Legacy names must be registered before any ReadField call, and each later block relies on
    ''' the final state of fields settled above it.
    ''' </summary>
    Friend Sub ReadConfig(ByVal fieldMapping As CFieldMapping_AccPay, configReader As SPAPConfigReader)
        CheckForDeprecatedParam(configReader, "Addressee", "Receiver_Search:SimpleMode")
        CheckForDeprecatedParam(configReader, "CountrySpecificCode", "SearchCountrySpecificCode")
        CheckForDeprecatedParam(configReader, "DueDate", "SearchDueDate")
        CheckForDeprecatedParam(configReader, "PaymentTarget1Amount", "PaymentTarget:Active")
        CheckForDeprecatedParam(configReader, "ServiceDate", "ServiceDate_activate")
        CheckForDeprecatedParam(configReader, "Barcode", "Barcode_Extraction")

        '------------------------------------------------------------------------
        ' Group Header
        '------------------------------------------------------------------------
        Dim enableGroupHeader As Boolean = configReader.GetConfigParamBoolean("Fields:Enable_Group_Header", True)
        GroupHeader = New EnabledGroup

        AddField(GroupHeader, [Addressee], fieldMapping.Addressee, NameOf([Addressee]), False)
        AddField(GroupHeader, [Barcode], fieldMapping.Barcode, NameOf([Barcode]), True)
        AddField(GroupHeader, [CompanyCode], fieldMapping.CompanyCode, NameOf([CompanyCode]), True)
        AddField(GroupHeader, [CountrySpecificCode], fieldMapping.CountrySpecificCode, NameOf([CountrySpecificCode]), True)
        AddField(GroupHeader, [DocumentDate], fieldMapping.[DocumentDate], NameOf([DocumentDate]), True)
        AddField(GroupHeader, [DocumentType], fieldMapping.DocumentType, NameOf([DocumentType]), True)
        AddField(GroupHeader, [DueDate], fieldMapping.DueDate, NameOf([DueDate]), True)
        AddField(GroupHeader, [InvoiceNumber], fieldMapping.[InvoiceNumber], NameOf([InvoiceNumber]), True)
        AddField(GroupHeader, [OrderNumber], fieldMapping.[OrderNumber], NameOf([OrderNumber]), True)
        AddField(GroupHeader, [OwnSalesTaxId], fieldMapping.OwnSalesTaxId, NameOf([OwnSalesTaxId]), True)
        AddField(GroupHeader, [ScanDate], fieldMapping.[ScanDate], NameOf([ScanDate]), True)
        AddField(GroupHeader, [Search1], fieldMapping.[Search1], NameOf([Search1]), True)
        AddField(GroupHeader, [Search2], fieldMapping.[Search2], NameOf([Search2]), True)
        AddField(GroupHeader, [ServiceDate], fieldMapping.ServiceDate, NameOf([ServiceDate]), True)

        ' The override on the next line runs after ReadGroup, so a configured False for
        ' DocumentDate cannot undo it.
        GroupHeader.IsEnabled = ReadGroup(configReader, enableGroupHeader, GroupHeader)
        If [ServiceDate].isEnabled Then [DocumentDate].UpdateState(_enabledFields, True) ' Activation of Servicedate enables DocumentDate without a parameter

        '------------------------------------------------------------------------
        ' Creditor
        '------------------------------------------------------------------------
        Dim enableGroupCreditor As Boolean = configReader.GetConfigParamBoolean("Fields:Enable_Group_Creditor", True)
        ' A disabled header group also disables the creditor group, whatever
        ' Fields:Enable_Group_Creditor says.
        If Not enableGroupHeader Then enableGroupCreditor = False

        GroupCreditor = New EnabledGroup
        AddField(GroupCreditor, [CreditorAccountNumber], fieldMapping.[CreditorAccountNumber], NameOf([CreditorAccountNumber]), False)
        AddField(GroupCreditor, [CreditorBankNumber], fieldMapping.[CreditorBankNumber], NameOf([CreditorBankNumber]), False)
        AddField(GroupCreditor, [CreditorCity], fieldMapping.[CreditorCity], NameOf([CreditorCity]), True)
        AddField(GroupCreditor, [CreditorCountry], fieldMapping.[CreditorCountry], NameOf([CreditorCountry]), True)
        AddField(GroupCreditor, [CreditorIBAN], fieldMapping.[CreditorIBAN], NameOf([CreditorIBAN]), True)
        AddField(GroupCreditor, [CreditorId], fieldMapping.[CreditorId], NameOf([CreditorId]), True)
        AddField(GroupCreditor, [CreditorName], fieldMapping.[CreditorName], NameOf([CreditorName]), True)
        AddField(GroupCreditor, [CreditorSalesTaxId], fieldMapping.[CreditorSalesTaxId], NameOf([CreditorSalesTaxId]), True)
        AddField(GroupCreditor, [CreditorTaxId], fieldMapping.[CreditorTaxId], NameOf([CreditorTaxId]), True)
        AddField(GroupCreditor, [CreditorZip], fieldMapping.[CreditorZip], NameOf([CreditorZip]), True)
        AddField(GroupCreditor, [Dactylogram], fieldMapping.[Dactylogram], NameOf([Dactylogram]), True)
        AddField(GroupCreditor, [DactylogramSafeguard], fieldMapping.DactylogramSafeguard, NameOf([DactylogramSafeguard]), True)

        GroupCreditor.IsEnabled = ReadGroup(configReader, enableGroupCreditor, GroupCreditor)
        ' If every header field ended up off but some creditor field is on, the header group is
        ' still marked enabled. And and AndAlso share one precedence level and evaluate left to
        ' right, so this is a plain conjunction of the three values.
        If enableGroupCreditor AndAlso Not GroupHeader.IsEnabled And GroupCreditor.IsEnabled Then GroupHeader.IsEnabled = True

        ' DactylogramSafeguard keeps its read state only if CreditorId is off or Dactylogram is
        ' on; with CreditorId on and Dactylogram off it is forced off.
        If Not [CreditorId].isEnabled Then
            'if CreditorID is disabled, CreditorName is used as identifier => everything OK
        ElseIf Not [Dactylogram].isEnabled Then
            DactylogramSafeguard.UpdateState(_enabledFields, False)
        End If

        ' Line Items
        '------------------------------------------------------------------------
        AddField(Nothing, [TableOfPositionData], fieldMapping.[TableOfPositionData], NameOf([TableOfPositionData]), True)
        ' TableOfPositionData belongs to no group and is read on its own; its configured state
        ' only decides whether the line-item group is read.
        ReadField(configReader, [TableOfPositionData])

        GroupLineItems = New EnabledGroup

        AddField(GroupLineItems, [PosArticleNumber], fieldMapping.PosArticleNumber, NameOf([PosArticleNumber]), True)
        AddField(GroupLineItems, [PosArticleText], fieldMapping.PosArticleText, NameOf([PosArticleText]), True)
        AddField(GroupLineItems, [PosCostCenter], fieldMapping.PosCostCenter, NameOf([PosCostCenter]), False)
        AddField(GroupLineItems, [PosGLAccount], fieldMapping.PosGLAccount, NameOf([PosGLAccount]), False)
        AddField(GroupLineItems, [PosNumber], fieldMapping.PosNumber, NameOf([PosNumber]), True)
        AddField(GroupLineItems, [PosOrderItem], fieldMapping.PosOrderItem, NameOf([PosOrderItem]), True)
        AddField(GroupLineItems, [PosOrderNumber], fieldMapping.PosOrderNumber, NameOf([PosOrderNumber]), True)
        AddField(GroupLineItems, [PosQuantityUnit], fieldMapping.PosQuantityUnit, NameOf([PosQuantityUnit]), True)
        AddField(GroupLineItems, [PosSinglePrice], fieldMapping.[PosSinglePrice], NameOf([PosSinglePrice]), True)
        AddField(GroupLineItems, [PosTaxAmount], fieldMapping.[PosTaxAmount], NameOf([PosTaxAmount]), False)

        ' Line items are read only when the table field is on; otherwise all ten are forced off.
        GroupLineItems.IsEnabled = ReadGroup(configReader, [TableOfPositionData].isEnabled, GroupLineItems)
        ' The table field is then overwritten with whether any line item stayed on. Example: table
        ' parameter True but all ten line-item parameters False leaves TableOfPositionData False.
        TableOfPositionData.UpdateState(_enabledFields, GroupLineItems.IsEnabled)
        ' PosOrderItem can stay on only while PosOrderNumber is on.
        If Not PosOrderNumber.isEnabled Then PosOrderItem.UpdateState(_enabledFields, False)

        ' POS / Tax
        '------------------------------------------------------------------------
        GroupPosTax = New EnabledGroup
        ' The tax sub-group has no parameters of its own: PosTaxRate starts from PosTaxAmount's
        ' final state and is never read from configuration here.
        GroupPosTax.IsEnabled = PosTaxAmount.isEnabled
        AddField(GroupPosTax, [PosTaxRate], fieldMapping.[PosTaxRate], NameOf([PosTaxRate]), GroupPosTax.IsEnabled)

        ' POS / Single Price
        '------------------------------------------------------------------------
        GroupPosSinglePrice = New EnabledGroup
        ' Likewise the six single-price detail fields copy PosSinglePrice's final state and are
        ' not read from configuration.
        GroupPosSinglePrice.IsEnabled = PosSinglePrice.isEnabled

        AddField(GroupPosSinglePrice, [PosQuantity], fieldMapping.PosQuantity, NameOf([PosQuantity]), GroupPosSinglePrice.IsEnabled)
        AddField(GroupPosSinglePrice, [PosPricingUnit], fieldMapping.PosPricingUnit, NameOf([PosPricingUnit]), GroupPosSinglePrice.IsEnabled)
        AddField(GroupPosSinglePrice, [PosDiscount], fieldMapping.[PosDiscount], NameOf([PosDiscount]), GroupPosSinglePrice.IsEnabled)
        AddField(GroupPosSinglePrice, [PosDiscountRate], fieldMapping.PosDiscountRate, NameOf([PosDiscountRate]), GroupPosSinglePrice.IsEnabled)
        AddField(GroupPosSinglePrice, [PosExtraCharge], fieldMapping.PosExtraCharge, NameOf([PosExtraCharge]), GroupPosSinglePrice.IsEnabled)
        AddField(GroupPosSinglePrice, [PosTotalNetAmount], fieldMapping.[PosTotalNetAmount], NameOf([PosTotalNetAmount]), GroupPosSinglePrice.IsEnabled)

        '------------------------------------------------------------------------
        ' Group Footer
        '------------------------------------------------------------------------
        Dim enableGroupFooter As Boolean = configReader.GetConfigParamBoolean("Fields:Enable_Group_Footer", True)

        ' NetAmount
        GroupFooter = New EnabledGroup

        AddField(GroupFooter, [Currency1], fieldMapping.[Currency1], NameOf([Currency1]), True)
        AddField(GroupFooter, [Discount], fieldMapping.[Discount], NameOf([Discount]), True)
        AddField(GroupFooter, [ExtraCharges1], fieldMapping.[ExtraCharges1], NameOf([ExtraCharges1]), True)
        AddField(GroupFooter, [ExtraCharges2], fieldMapping.[ExtraCharges2], NameOf([ExtraCharges2]), True)
        AddField(GroupFooter, [ExtraCharges3], fieldMapping.[ExtraCharges3], NameOf([ExtraCharges3]), True)
        AddField(GroupFooter, [GrossAmount], fieldMapping.[GrossAmount], NameOf([GrossAmount]), True)
        AddField(GroupFooter, [NetAmount1], fieldMapping.[NetAmount1], NameOf([NetAmount1]), True)
        AddField(GroupFooter, [NetAmount2], fieldMapping.[NetAmount2], NameOf([NetAmount2]), True)
        AddField(GroupFooter, [NetAmount3], fieldMapping.[NetAmount3], NameOf([NetAmount3]), False)
        AddField(GroupFooter, [NetAmount4], fieldMapping.[NetAmount4], NameOf([NetAmount4]), False)
        AddField(GroupFooter, [PaymentTarget1Amount], fieldMapping.[PaymentTarget1Amount], NameOf([PaymentTarget1Amount]), False)
        AddField(GroupFooter, [ValueOfGoods], fieldMapping.[ValueOfGoods], NameOf([ValueOfGoods]), True)

        ' A disabled footer forces all twelve footer fields off, which also leaves every
        ' net-amount and payment-target sub-group below disabled.
        GroupFooter.IsEnabled = ReadGroup(configReader, enableGroupFooter, GroupFooter)
        ' Extra charges fill from slot 1 upward: slot 3 enables slot 2, and these two lines must
        ' stay in this order so that slot 3 also reaches slot 1.
        If ExtraCharges3.isEnabled Then ExtraCharges2.UpdateState(_enabledFields, True)
        If ExtraCharges2.isEnabled Then ExtraCharges1.UpdateState(_enabledFields, True)

        ' NetAmount / 4
        GroupNetAmount4 = New EnabledGroup
        ' Net-amount slots cascade downward from 4 to 1: each block gives its tax fields the
        ' slot's state and, when on, forces the next lower net amount on before that block reads
        ' it. Example: only NetAmount4 on enables TaxAmount4 and TaxRate4, then NetAmount3,
        ' TaxAmount3, TaxRate3, and so on down to TaxAmount1 and TaxRate1.
        GroupNetAmount4.IsEnabled = NetAmount4.isEnabled
        AddField(GroupNetAmount4, [TaxAmount4], fieldMapping.[TaxAmount4], NameOf([TaxAmount4]), GroupNetAmount4.IsEnabled)
        AddField(GroupNetAmount4, [TaxRate4], fieldMapping.[TaxRate4], NameOf([TaxRate4]), GroupNetAmount4.IsEnabled)
        If GroupNetAmount4.IsEnabled Then NetAmount3.UpdateState(_enabledFields, True)

        ' NetAmount / 3
        GroupNetAmount3 = New EnabledGroup
        GroupNetAmount3.IsEnabled = NetAmount3.isEnabled
        AddField(GroupNetAmount3, [TaxAmount3], fieldMapping.[TaxAmount3], NameOf([TaxAmount3]), GroupNetAmount3.IsEnabled)
        AddField(GroupNetAmount3, [TaxRate3], fieldMapping.[TaxRate3], NameOf([TaxRate3]), GroupNetAmount3.IsEnabled)
        If GroupNetAmount3.IsEnabled Then NetAmount2.UpdateState(_enabledFields, True)

        ' NetAmount / 2
        GroupNetAmount2 = New EnabledGroup
        GroupNetAmount2.IsEnabled = NetAmount2.isEnabled
        AddField(GroupNetAmount2, [TaxAmount2], fieldMapping.[TaxAmount2], NameOf([TaxAmount2]), GroupNetAmount2.IsEnabled)
        AddField(GroupNetAmount2, [TaxRate2], fieldMapping.[TaxRate2], NameOf([TaxRate2]), GroupNetAmount2.IsEnabled)
        If GroupNetAmount2.IsEnabled Then NetAmount1.UpdateState(_enabledFields, True)

        ' NetAmount / 1
        GroupNetAmount1 = New EnabledGroup
        ' Slot 1 ends the cascade and forces nothing further.
        GroupNetAmount1.IsEnabled = NetAmount1.isEnabled
        AddField(GroupNetAmount1, [TaxAmount1], fieldMapping.[TaxAmount1], NameOf([TaxAmount1]), GroupNetAmount1.IsEnabled)
        AddField(GroupNetAmount1, [TaxRate1], fieldMapping.[TaxRate1], NameOf([TaxRate1]), GroupNetAmount1.IsEnabled)

        ' Payment Target
        GroupPaymentTarget = New EnabledGroup
        ' PaymentTarget1Amount, which falls back to the legacy PaymentTarget:Active parameter,
        ' sets the default of the nine other payment-target fields; none of them is read from
        ' configuration.
        GroupPaymentTarget.IsEnabled = PaymentTarget1Amount.isEnabled
        AddField(GroupPaymentTarget, [PaymentTarget1Date], fieldMapping.PaymentTarget1Date, NameOf([PaymentTarget1Date]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTarget1Days], fieldMapping.PaymentTarget1Days, NameOf([PaymentTarget1Days]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTarget1Percent], fieldMapping.PaymentTarget1Percent, NameOf([PaymentTarget1Percent]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTarget2Amount], fieldMapping.PaymentTarget2Amount, NameOf([PaymentTarget2Amount]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTarget2Date], fieldMapping.PaymentTarget2Date, NameOf([PaymentTarget2Date]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTarget2Days], fieldMapping.PaymentTarget2Days, NameOf([PaymentTarget2Days]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTarget2Percent], fieldMapping.PaymentTarget2Percent, NameOf([PaymentTarget2Percent]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTargetNetDate], fieldMapping.PaymentTargetNetDate, NameOf([PaymentTargetNetDate]), GroupPaymentTarget.IsEnabled)
        AddField(GroupPaymentTarget, [PaymentTargetNetDays], fieldMapping.PaymentTargetNetDays, NameOf([PaymentTargetNetDays]), GroupPaymentTarget.IsEnabled)
        ' With payment targets on, DocumentDate, GrossAmount and ScanDate are forced on even if
        ' their group or own parameter turned them off; GroupHeader.IsEnabled and
        ' GroupFooter.IsEnabled are not recalculated.
        If GroupPaymentTarget.IsEnabled Then
            [DocumentDate].UpdateState(_enabledFields, True)
            [GrossAmount].UpdateState(_enabledFields, True)
            [ScanDate].UpdateState(_enabledFields, True)
        End If
    End Sub

End Class
End Namespace
