' Maps accounts-payable document fields to target field names: each String property holds a name,
' such as the ones SetDefaultFieldMapping assigns, rather than a document value. Some properties
' keep their name in a private backing field. Many of the creditor, amount, tax and position
' properties read and write straight through to a DContext.CFieldMapping object supplied through
' ContextFieldMapping. CompanyCode is resolved by reflection against that object, with the base
' class as fallback. The expected order of calls is: construct, set ContextFieldMapping, call
' SetDefaultFieldMapping for mode 1 or 0, then ConsiderEnabledFields to blank the names of fields
' the configuration disables. Fieldlist takes a one-time snapshot of the names the first time it
' is read.
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports BRAROZO.X4D.SPCore.FieldMapping
Imports Zendelor.AddIn

Namespace SPAP

''' <summary>
''' Exposed to COM through ComClass, using the three GUID constants below and the ProgId. The class
''' inherits CFieldMapping, whose CompanyCode, Dactylogram and DactylogramSafeguard members the code
''' here reads and writes alongside its own properties.
''' </summary>
<ComClass(CFieldMapping_AccPay.ClassId, _
          CFieldMapping_AccPay.InterfaceId, _
          CFieldMapping_AccPay.EventsId)> _
<CLSCompliant(True)> _
<ProgId("CFieldMapping_AccPay.CFieldMapping_AccPay")> _
Public Class CFieldMapping_AccPay
    Inherits CFieldMapping

    ''' <summary>
    ''' ComClass takes these three strings as the COM class, interface and events identifiers.
    ''' Changing any of them gives the class a new COM identity, so clients registered against the
    ''' old identifiers no longer resolve to it.
    ''' </summary>
    Public Const ClassId As String = "A9544A4B-978E-476d-80C7-D3C0A883981E"
    Public Const InterfaceId As String = "B2360F41-6000-4c8c-A32D-18B273F1BAF2"
    Public Const EventsId As String = "E42C1539-A8CD-40b6-8E77-651EB177A3AF"

    ''' <summary>
    ''' Starts at 1, the value that selects the first branch of SetDefaultFieldMapping, but no names
    ''' are filled until that method runs. Afterwards it holds whatever mode was last passed in,
    ''' recognised or not.
    ''' </summary>
    Private _DefaultFieldMappingMode As Integer = 1 'Datev
    ''' <summary>
    ''' Target of every pass-through property below. It stays Nothing until ContextFieldMapping is
    ''' set. Until then, reading or writing any pass-through property, CompanyCode, Fieldlist or
    ''' SetDefaultFieldMapping raises a NullReferenceException.
    ''' </summary>
    Private _ContextFieldMapping As DContext.CFieldMapping

    ''' <summary>
    ''' Local backing fields for the properties that do not pass through to the context. All of them
    ''' start as the empty string except _RegionMessages.
    ''' </summary>
    Private _ArchivId As String = ""
    Private _Addressee As String = ""
    Private _Barcode As String = ""
    Private _Client As String = ""
    Private _CountrySpecificCode As String = ""
    Private _CreditorCity As String = ""
    Private _CreditorCountry As String = ""
    Private _CreditorName As String = ""
    Private _CreditorZip As String = ""
    Private _DocId As String = ""
    Private _DocumentType As String = ""
    Private _DueDate As String = ""
    Private _ExportFullText As String = ""
    Private _ExtraCharges As String = ""
    Private _InvoiceNumber As String = ""
    Private _LastUser As String = ""
    Private _LockIndicator As String = ""
    Private _OrderNumber As String = ""
    Private _OwnSalesTaxId As String = ""
    Private _PaymentTarget1Amount As String = ""
    Private _PaymentTarget1Date As String = ""
    Private _PaymentTarget1Days As String = ""
    Private _PaymentTarget1Percent As String = ""
    Private _PaymentTarget2Amount As String = ""
    Private _PaymentTarget2Date As String = ""
    Private _PaymentTarget2Days As String = ""
    Private _PaymentTarget2Percent As String = ""
    Private _PaymentTargetNetDate As String = ""
    Private _PaymentTargetNetDays As String = ""
    Private _PosCostCenter As String = ""
    Private _PosGLAccount As String = ""
    Private _PosNumber As String = ""
    Private _PosOrderItem As String = ""
    Private _PosOrderNumber As String = ""
    Private _PosTaxAmount As String = ""
    Private _PosTaxRate As String = ""
    ''' <summary>
    ''' Has no initializer, so RegionMessages returns Nothing rather than "" until it is assigned.
    ''' If Fieldlist is read before that, the list contains a Nothing entry.
    ''' </summary>
    Private _RegionMessages As String
    Private _SAP_Project As String = ""
    Private _SAP_R3Client As String = ""
    Private _SAP_SysId As String = ""
    Private _ScanDate As String = ""
    Private _Search1 As String = ""
    Private _Search2 As String = ""
    Private _ServiceDate As String = ""

    ''' <summary>
    ''' Being Friend, the constructor can only be called from inside this assembly. It sets the
    ''' context reference to Nothing explicitly, so every instance starts without a host object.
    ''' </summary>
    Friend Sub New()
        _ContextFieldMapping = Nothing
    End Sub

    ''' <summary>
    ''' Cache behind Fieldlist. It is filled on first read and never rebuilt or cleared.
    ''' </summary>
    Private _fieldList As List(Of String)
    ''' <summary>
    ''' Built lazily from the current values of the mapping properties, so the entries are mapped
    ''' names, not property names. Example: after SetDefaultFieldMapping(0) the NetAmount3,
    ''' NetAmount4, TaxAmount3, TaxAmount4, TaxRate3 and TaxRate4 entries are all "", so entries can
    ''' repeat. LastUser and Client are not included. Because of the cache, a later
    ''' SetDefaultFieldMapping or ConsiderEnabledFields call does not change a list that was already
    ''' read.
    ''' </summary>
    Friend ReadOnly Property Fieldlist() As List(Of String)
        Get
            If _fieldList Is Nothing Then
                _fieldList = New List(Of String)
                ' Each element runs its property getter at this moment. Pass-through entries come
                ' from the context object, and CompanyCode goes through its reflection lookup. The
                ' order of this array is the order callers see.
                _fieldList.AddRange(New String() {ArchivId, Addressee, Barcode, _
                                                  CompanyCode, CountrySpecificCode, _
                                                  CreditorAccountNumber, CreditorBankNumber, _
                                                  CreditorCity, CreditorCountry, CreditorIBAN, _
                                                  CreditorId, CreditorName, _
                                                  CreditorSalesTaxId, CreditorTaxId, _
                                                  CreditorZip, Currency1, Dactylogram, _
                                                  DactylogramSafeguard, Discount, DocId, _
                                                  DocSplitId, DocumentDate, DocumentType, DueDate, _
                                                  ExportFullText, ExtraCharges, _
                                                  ExtraCharges1, ExtraCharges2, ExtraCharges3, _
                                                  GrossAmount, InvoiceNumber, LockIndicator, _
                                                  NetAmount1, NetAmount2, NetAmount3, NetAmount4, _
                                                  OrderNumber, OwnSalesTaxId, _
                                                  PaymentTarget1Amount, PaymentTarget1Date, _
                                                  PaymentTarget1Days, PaymentTarget1Percent, _
                                                  PaymentTarget2Amount, PaymentTarget2Date, _
                                                  PaymentTarget2Days, PaymentTarget2Percent, _
                                                  PaymentTargetNetDate, PaymentTargetNetDays, _
                                                  PosArticleNumber, PosArticleText, PosCostCenter, _
                                                  PosDiscount, PosDiscountRate, PosExtraCharge, _
                                                  PosGLAccount, PosNumber, PosOrderItem, _
                                                  PosOrderNumber, PosPricingUnit, PosQuantity, _
                                                  PosQuantityUnit, PosSinglePrice, PosTaxAmount, _
                                                  PosTaxRate, PosTotalNetAmount, RegionMessages, _
                                                  SAP_Project, SAP_R3Client, SAP_SysId, ScanDate, _
                                                  Search1, Search2, ServiceDate, _
                                                  TableOfPositionData, TaxAmount1, TaxAmount2, _
                                                  TaxAmount3, TaxAmount4, TaxRate1, TaxRate2, _
                                                  TaxRate3, TaxRate4, ValueOfGoods})
            End If
            ' Later calls return the same List instance, so a caller that adds or removes entries
            ' changes what every other caller sees.
            Return _fieldList
        End Get
    End Property

    ''' <summary>
    ''' Returns the mode last given to SetDefaultFieldMapping, or 1 if that method was never called.
    ''' A mode other than 0 or 1 is still reported, even though it changed no names.
    ''' </summary>
    Friend ReadOnly Property DefaultFieldMappingMode() As Integer
        Get
            Return _DefaultFieldMappingMode
        End Get
    End Property

    ''' <summary>
    ''' Write-only, so callers hand the host object over but cannot read it back here. Assigning a
    ''' different object redirects all pass-through properties to it; the names then seen are
    ''' whatever that object holds, not what was written through this class earlier.
    ''' </summary>
    Friend WriteOnly Property ContextFieldMapping() As DContext.CFieldMapping
        Set(ByVal value As DContext.CFieldMapping)
            _ContextFieldMapping = value
        End Set
    End Property

#Region "Fields adjusted"

    ''' <summary>
    ''' The five properties in this group store their name only in this object; writing them never
    ''' touches the context object.
    ''' </summary>
    Public Property DocumentType() As String
        Get
            Return _DocumentType
        End Get
        Set(ByVal value As String)
            _DocumentType = value
        End Set
    End Property
    Public Property InvoiceNumber() As String
        Get
            Return _InvoiceNumber
        End Get
        Set(ByVal value As String)
            _InvoiceNumber = value
        End Set
    End Property
    Public Property OrderNumber() As String
        Get
            Return _OrderNumber
        End Get
        Set(ByVal value As String)
            _OrderNumber = value
        End Set
    End Property
    Public Property PosOrderNumber() As String
        Get
            Return _PosOrderNumber
        End Get
        Set(ByVal value As String)
            _PosOrderNumber = value
        End Set
    End Property
    Public Property PosOrderItem() As String
        Get
            Return _PosOrderItem
        End Get
        Set(ByVal value As String)
            _PosOrderItem = value
        End Set
    End Property

#End Region

#Region "Fields used internally from host"

    ''' <summary>
    ''' The properties from here store nothing themselves. The getter returns, and the setter
    ''' overwrites, the same-named property of the context object. Any other code holding that
    ''' object therefore sees each change, and this class sees theirs.
    ''' </summary>
    Public Property CreditorId() As String
        Get
            Return _ContextFieldMapping.CreditorId
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.CreditorId = value
        End Set
    End Property
    Public Property CreditorBankNumber() As String
        Get
            Return _ContextFieldMapping.CreditorBankNumber
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.CreditorBankNumber = value
        End Set
    End Property
    Public Property CreditorAccountNumber() As String
        Get
            Return _ContextFieldMapping.CreditorAccountNumber
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.CreditorAccountNumber = value
        End Set
    End Property
    Public Property CreditorIBAN() As String
        Get
            Return _ContextFieldMapping.CreditorIBAN
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.CreditorIBAN = value
        End Set
    End Property
    Public Property CreditorSalesTaxId() As String
        Get
            Return _ContextFieldMapping.CreditorSalesTaxId
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.CreditorSalesTaxId = value
        End Set
    End Property
    Public Property CreditorTaxId() As String
        Get
            Return _ContextFieldMapping.CreditorTaxId
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.CreditorTaxId = value
        End Set
    End Property
    ''' <summary>
    ''' DocumentDate and Currency1 are stored in the context like the creditor properties above.
    ''' ConsiderEnabledFields therefore blanks them in the context object itself.
    ''' </summary>
    Public Property DocumentDate() As String
        Get
            Return _ContextFieldMapping.DocumentDate
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.DocumentDate = value
        End Set
    End Property
    Public Property Currency1() As String
        Get
            Return _ContextFieldMapping.Currency1
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.Currency1 = value
        End Set
    End Property
    ''' <summary>
    ''' Net amount, tax amount and tax rate come in four numbered slots. Mode 1 of
    ''' SetDefaultFieldMapping names all four, while mode 0 names only slots 1 and 2 and sets slots
    ''' 3 and 4 to "".
    ''' </summary>
    Public Property NetAmount1() As String
        Get
            Return _ContextFieldMapping.NetAmount1
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.NetAmount1 = value
        End Set
    End Property
    Public Property TaxAmount1() As String
        Get
            Return _ContextFieldMapping.TaxAmount1
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxAmount1 = value
        End Set
    End Property
    Public Property TaxRate1() As String
        Get
            Return _ContextFieldMapping.TaxRate1
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxRate1 = value
        End Set
    End Property
    Public Property NetAmount2() As String
        Get
            Return _ContextFieldMapping.NetAmount2
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.NetAmount2 = value
        End Set
    End Property
    Public Property TaxAmount2() As String
        Get
            Return _ContextFieldMapping.TaxAmount2
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxAmount2 = value
        End Set
    End Property
    Public Property TaxRate2() As String
        Get
            Return _ContextFieldMapping.TaxRate2
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxRate2 = value
        End Set
    End Property
    Public Property NetAmount3() As String
        Get
            Return _ContextFieldMapping.NetAmount3
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.NetAmount3 = value
        End Set
    End Property
    Public Property TaxAmount3() As String
        Get
            Return _ContextFieldMapping.TaxAmount3
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxAmount3 = value
        End Set
    End Property
    Public Property TaxRate3() As String
        Get
            Return _ContextFieldMapping.TaxRate3
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxRate3 = value
        End Set
    End Property
    Public Property NetAmount4() As String
        Get
            Return _ContextFieldMapping.NetAmount4
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.NetAmount4 = value
        End Set
    End Property
    Public Property TaxAmount4() As String
        Get
            Return _ContextFieldMapping.TaxAmount4
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxAmount4 = value
        End Set
    End Property
    Public Property TaxRate4() As String
        Get
            Return _ContextFieldMapping.TaxRate4
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TaxRate4 = value
        End Set
    End Property
    ''' <summary>
    ''' GrossAmount, ValueOfGoods and Discount pass through to the context; each has its own check
    ''' in ConsiderEnabledFields.
    ''' </summary>
    Public Property GrossAmount() As String
        Get
            Return _ContextFieldMapping.GrossAmount
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.GrossAmount = value
        End Set
    End Property
    Public Property ValueOfGoods() As String
        Get
            Return _ContextFieldMapping.ValueOfGoods
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.ValueOfGoods = value
        End Set
    End Property
    Public Property Discount() As String
        Get
            Return _ContextFieldMapping.Discount
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.Discount = value
        End Set
    End Property
    ''' <summary>
    ''' ExtraCharges1 to ExtraCharges3 pass through to the context. The unnumbered ExtraCharges
    ''' further down keeps its name in a local field, and ConsiderEnabledFields clears only the
    ''' numbered ones.
    ''' </summary>
    Public Property ExtraCharges1() As String
        Get
            Return _ContextFieldMapping.ExtraCharges1
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.ExtraCharges1 = value
        End Set
    End Property
    Public Property ExtraCharges2() As String
        Get
            Return _ContextFieldMapping.ExtraCharges2
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.ExtraCharges2 = value
        End Set
    End Property
    Public Property ExtraCharges3() As String
        Get
            Return _ContextFieldMapping.ExtraCharges3
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.ExtraCharges3 = value
        End Set
    End Property
    ''' <summary>
    ''' ConsiderEnabledFields has no check for DocSplitId, so its name survives any configuration.
    ''' Mode 0 gives it "DocSplitID", which differs from the mode 1 name only in letter case.
    ''' </summary>
    Public Property DocSplitId() As String
        Get
            Return _ContextFieldMapping.DocSplitId
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.DocSplitId = value
        End Set
    End Property
    ''' <summary>
    ''' ServiceDate, CountrySpecificCode and DueDate sit among the pass-through properties but use
    ''' local backing fields. Names set on them stay in this object and never reach the context.
    ''' </summary>
    Public Property ServiceDate() As String
        Get
            Return _ServiceDate
        End Get
        Set(ByVal value As String)
            _ServiceDate = value
        End Set
    End Property
    Public Property CountrySpecificCode() As String
        Get
            Return _CountrySpecificCode
        End Get
        Set(ByVal value As String)
            _CountrySpecificCode = value
        End Set
    End Property
    Public Property DueDate() As String
        Get
            Return _DueDate
        End Get
        Set(ByVal value As String)
            _DueDate = value
        End Set
    End Property
    ''' <summary>
    ''' Passes through to the context, but ConsiderEnabledFields never clears it, so disabling
    ''' fields leaves this name in place.
    ''' </summary>
    Public Property TableOfPositionData() As String
        Get
            Return _ContextFieldMapping.TableOfPositionData
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.TableOfPositionData = value
        End Set
    End Property
    ''' <summary>
    ''' The Pos properties from here to PosPricingUnit all pass through to the context object.
    ''' </summary>
    Public Property PosQuantity() As String
        Get
            Return _ContextFieldMapping.PosQuantity
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosQuantity = value
        End Set
    End Property
    Public Property PosQuantityUnit() As String
        Get
            Return _ContextFieldMapping.PosQuantityUnit
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosQuantityUnit = value
        End Set
    End Property
    Public Property PosSinglePrice() As String
        Get
            Return _ContextFieldMapping.PosSinglePrice
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosSinglePrice = value
        End Set
    End Property
    Public Property PosDiscount() As String
        Get
            Return _ContextFieldMapping.PosDiscount
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosDiscount = value
        End Set
    End Property
    Public Property PosDiscountRate() As String
        Get
            Return _ContextFieldMapping.PosDiscountRate
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosDiscountRate = value
        End Set
    End Property
    Public Property PosExtraCharge() As String
        Get
            Return _ContextFieldMapping.PosExtraCharge
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosExtraCharge = value
        End Set
    End Property
    Public Property PosPricingUnit() As String
        Get
            Return _ContextFieldMapping.PosPricingUnit
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosPricingUnit = value
        End Set
    End Property
    ''' <summary>
    ''' PosTaxAmount and PosTaxRate are local, unlike the neighbouring Pos properties. Both modes of
    ''' SetDefaultFieldMapping give them the same names.
    ''' </summary>
    Public Property PosTaxAmount() As String
        Get
            Return _PosTaxAmount
        End Get
        Set(ByVal value As String)
            _PosTaxAmount = value
        End Set
    End Property
    Public Property PosTaxRate() As String
        Get
            Return _PosTaxRate
        End Get
        Set(ByVal value As String)
            _PosTaxRate = value
        End Set
    End Property
    ''' <summary>
    ''' PosTotalNetAmount, PosArticleNumber and PosArticleText go back to passing through to the
    ''' context object.
    ''' </summary>
    Public Property PosTotalNetAmount() As String
        Get
            Return _ContextFieldMapping.PosTotalNetAmount
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosTotalNetAmount = value
        End Set
    End Property
    Public Property PosArticleNumber() As String
        Get
            Return _ContextFieldMapping.PosArticleNumber
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosArticleNumber = value
        End Set
    End Property
    Public Property PosArticleText() As String
        Get
            Return _ContextFieldMapping.PosArticleText
        End Get
        Set(ByVal value As String)
            _ContextFieldMapping.PosArticleText = value
        End Set
    End Property

#End Region

#Region "Fields delivered from host"

    ''' <summary>
    ''' Setting Addressee also assigns the same value to ReceiverSimple, so SetDefaultFieldMapping
    ''' and ConsiderEnabledFields change ReceiverSimple as well. The getter returns only the local
    ''' copy, so assigning ReceiverSimple on its own leaves Addressee unchanged.
    ''' </summary>
    Public Property Addressee() As String
        Get
            Return _Addressee
        End Get
        Set(ByVal value As String)
            'Auto-Assignments
            _Addressee = value
            ReceiverSimple = value
        End Set
    End Property
    Public Property Barcode() As String
        Get
            Return _Barcode
        End Get
        Set(ByVal value As String)
            _Barcode = value
        End Set
    End Property
    ''' <summary>
    ''' The runtime type of the context object is inspected on every read and write. The same code
    ''' therefore serves context types that do and do not declare a CompanyCode property.
    ''' </summary>
    Public Property CompanyCode() As String
        Get
            'If property is supported by _ContextFieldMapping get and return value
            '(at BRAROZOPlusAddIn 77875 CompanyCode is a readonly property, because it has to be set by the GuideuserConfigurator)
            Dim objType As Type = _ContextFieldMapping.GetType
            ' GetProperty matches a public property by exact name on that runtime type. A Nothing
            ' result means the context has no such property, and the base class value is used
            ' instead.
            Dim objPropertyInfo As PropertyInfo = objType.GetProperty("CompanyCode")
            If Not IsNothing(objPropertyInfo) Then
                ' When the context has the property, its value wins even if the property is
                ' read-only. Example: with a read-only context property, SetDefaultFieldMapping(0)
                ' stores "Bukrs" only in the base class, yet this getter keeps returning the
                ' context's own value.
                Return CStr(objPropertyInfo.GetValue(_ContextFieldMapping, Nothing))
            End If

            ' Reached only for context types without a CompanyCode property. The base then holds
            ' the single copy of this name.
            Return MyBase.CompanyCode
        End Get
        Set(ByVal value As String)
            'If property is supported by _ContextFieldMapping set the property
            '(at BRAROZOPlusAddIn 77875 CompanyCode is a readonly property, because it has to be set by the GuideuserConfigurator)
            Dim objType As Type = _ContextFieldMapping.GetType
            ' The setter mirrors the getter: it writes to the context when that type has a writable
            ' property, and it writes to the base class in every case.
            Dim objPropertyInfo As PropertyInfo = objType.GetProperty("CompanyCode")
            ' Checking CanWrite keeps SetValue from throwing on a read-only context property. In
            ' that case the value lands only in the base class, where the getter above will not
            ' look as long as the context exposes the property.
            If Not IsNothing(objPropertyInfo) AndAlso objPropertyInfo.CanWrite Then
                objPropertyInfo.SetValue(_ContextFieldMapping, value, Nothing)
            End If

            MyBase.CompanyCode = value
        End Set
    End Property
    ''' <summary>
    ''' From here to the end of this group every property is plain local storage, and none of them
    ''' affects the context object.
    ''' </summary>
    Public Property OwnSalesTaxId() As String
        Get
            Return _OwnSalesTaxId
        End Get
        Set(ByVal value As String)
            _OwnSalesTaxId = value
        End Set
    End Property
    Public Property ExportFullText() As String
        Get
            Return _ExportFullText
        End Get
        Set(ByVal value As String)
            _ExportFullText = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other creditor address fields, CreditorCountry has no check in
    ''' ConsiderEnabledFields, so configuration cannot blank it.
    ''' </summary>
    Public Property CreditorCountry() As String
        Get
            Return _CreditorCountry
        End Get
        Set(ByVal value As String)
            _CreditorCountry = value
        End Set
    End Property
    Public Property CreditorName() As String
        Get
            Return _CreditorName
        End Get
        Set(ByVal value As String)
            _CreditorName = value
        End Set
    End Property
    Public Property CreditorCity() As String
        Get
            Return _CreditorCity
        End Get
        Set(ByVal value As String)
            _CreditorCity = value
        End Set
    End Property
    Public Property CreditorZip() As String
        Get
            Return _CreditorZip
        End Get
        Set(ByVal value As String)
            _CreditorZip = value
        End Set
    End Property
    ''' <summary>
    ''' Named by SetDefaultFieldMapping and listed in Fieldlist, but ConsiderEnabledFields leaves it
    ''' alone.
    ''' </summary>
    Public Property ExtraCharges() As String
        Get
            Return _ExtraCharges
        End Get
        Set(ByVal value As String)
            _ExtraCharges = value
        End Set
    End Property
    Public Property ScanDate() As String
        Get
            Return _ScanDate
        End Get
        Set(ByVal value As String)
            _ScanDate = value
        End Set
    End Property
    Public Property Search1() As String
        Get
            Return _Search1
        End Get
        Set(ByVal value As String)
            _Search1 = value
        End Set
    End Property
    Public Property Search2() As String
        Get
            Return _Search2
        End Get
        Set(ByVal value As String)
            _Search2 = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing until first assigned, because its backing field has no initializer. Both
    ''' modes of SetDefaultFieldMapping give it the same name, and ConsiderEnabledFields never
    ''' clears it.
    ''' </summary>
    Public Property RegionMessages() As String
        Get
            Return _RegionMessages
        End Get
        Set(ByVal value As String)
            _RegionMessages = value
        End Set
    End Property
    ''' <summary>
    ''' Two numbered payment targets plus a net target each have their own names. All are stored
    ''' locally, and ConsiderEnabledFields checks each one on its own.
    ''' </summary>
    Public Property PaymentTarget1Amount() As String
        Get
            Return _PaymentTarget1Amount
        End Get
        Set(ByVal value As String)
            _PaymentTarget1Amount = value
        End Set
    End Property
    Public Property PaymentTarget1Date() As String
        Get
            Return _PaymentTarget1Date
        End Get
        Set(ByVal value As String)
            _PaymentTarget1Date = value
        End Set
    End Property
    Public Property PaymentTarget1Percent() As String
        Get
            Return _PaymentTarget1Percent
        End Get
        Set(ByVal value As String)
            _PaymentTarget1Percent = value
        End Set
    End Property
    Public Property PaymentTarget1Days() As String
        Get
            Return _PaymentTarget1Days
        End Get
        Set(ByVal value As String)
            _PaymentTarget1Days = value
        End Set
    End Property
    Public Property PaymentTarget2Amount() As String
        Get
            Return _PaymentTarget2Amount
        End Get
        Set(ByVal value As String)
            _PaymentTarget2Amount = value
        End Set
    End Property
    Public Property PaymentTarget2Date() As String
        Get
            Return _PaymentTarget2Date
        End Get
        Set(ByVal value As String)
            _PaymentTarget2Date = value
        End Set
    End Property
    Public Property PaymentTarget2Percent() As String
        Get
            Return _PaymentTarget2Percent
        End Get
        Set(ByVal value As String)
            _PaymentTarget2Percent = value
        End Set
    End Property
    Public Property PaymentTarget2Days() As String
        Get
            Return _PaymentTarget2Days
        End Get
        Set(ByVal value As String)
            _PaymentTarget2Days = value
        End Set
    End Property
    Public Property PaymentTargetNetDate() As String
        Get
            Return _PaymentTargetNetDate
        End Get
        Set(ByVal value As String)
            _PaymentTargetNetDate = value
        End Set
    End Property
    Public Property PaymentTargetNetDays() As String
        Get
            Return _PaymentTargetNetDays
        End Get
        Set(ByVal value As String)
            _PaymentTargetNetDays = value
        End Set
    End Property
    ''' <summary>
    ''' PosNumber, PosCostCenter and PosGLAccount are local, although the other position properties
    ''' mostly pass through to the context.
    ''' </summary>
    Public Property PosNumber() As String
        Get
            Return _PosNumber
        End Get
        Set(ByVal value As String)
            _PosNumber = value
        End Set
    End Property
    Public Property PosCostCenter() As String
        Get
            Return _PosCostCenter
        End Get
        Set(ByVal value As String)
            _PosCostCenter = value
        End Set
    End Property
    Public Property PosGLAccount() As String
        Get
            Return _PosGLAccount
        End Get
        Set(ByVal value As String)
            _PosGLAccount = value
        End Set
    End Property

#End Region

#Region "Fields not mapped here"

    ''' <summary>
    ''' ConsiderEnabledFields blanks no property in this group, so their names come only from
    ''' SetDefaultFieldMapping or direct assignment. ArchivId, DocId, LockIndicator, SAP_Project,
    ''' SAP_R3Client and SAP_SysId appear in Fieldlist.
    ''' </summary>
    Public Property ArchivId() As String
        Get
            Return _ArchivId
        End Get
        Set(ByVal value As String)
            _ArchivId = value
        End Set
    End Property
    Public Property DocId() As String
        Get
            Return _DocId
        End Get
        Set(ByVal value As String)
            _DocId = value
        End Set
    End Property
    Public Property LockIndicator() As String
        Get
            Return _LockIndicator
        End Get
        Set(ByVal value As String)
            _LockIndicator = value
        End Set
    End Property
    ''' <summary>
    ''' LastUser and Client are set by neither mode of SetDefaultFieldMapping and are absent from
    ''' Fieldlist. They stay "" until assigned directly.
    ''' </summary>
    Public Property LastUser() As String
        Get
            Return _LastUser
        End Get
        Set(ByVal value As String)
            _LastUser = value
        End Set
    End Property
    Public Property Client() As String
        Get
            Return _Client
        End Get
        Set(ByVal value As String)
            _Client = value
        End Set
    End Property
    Public Property SAP_Project() As String
        Get
            Return _SAP_Project
        End Get
        Set(ByVal value As String)
            _SAP_Project = value
        End Set
    End Property
    Public Property SAP_SysId() As String
        Get
            Return _SAP_SysId
        End Get
        Set(ByVal value As String)
            _SAP_SysId = value
        End Set
    End Property
    Public Property SAP_R3Client() As String
        Get
            Return _SAP_R3Client
        End Get
        Set(ByVal value As String)
            _SAP_R3Client = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Blanks the name of each field whose EnabledFields entry is not enabled and leaves enabled
    ''' fields untouched. It never restores a name, so a blanked field stays empty until
    ''' SetDefaultFieldMapping or a direct assignment refills it. Call it after
    ''' SetDefaultFieldMapping, because a later default call brings the names back. Pass-through
    ''' fields are blanked in the shared context object, not just here.
    ''' </summary>
    Friend Sub ConsiderEnabledFields(ByVal config As SPAPConfig)

        ' Example: after SetDefaultFieldMapping(1), with Addressee disabled and CreditorId
        ' enabled, Addressee and ReceiverSimple become "" while CreditorId keeps "CreditorId" in
        ' the context.
        If Not config.EnabledFields.Addressee.isEnabled Then Me.Addressee = ""
        If Not config.EnabledFields.Barcode.isEnabled Then Me.Barcode = ""
        ' Goes through the CompanyCode setter, so "" reaches the base class and, if writable, the
        ' context property. With a read-only context property, reading CompanyCode afterwards
        ' still returns the context's unchanged name.
        If Not config.EnabledFields.CompanyCode.isEnabled Then Me.CompanyCode = ""
        If Not config.EnabledFields.CountrySpecificCode.isEnabled Then Me.CountrySpecificCode = ""
        If Not config.EnabledFields.CreditorAccountNumber.isEnabled Then Me.CreditorAccountNumber = ""
        If Not config.EnabledFields.CreditorBankNumber.isEnabled Then Me.CreditorBankNumber = ""
        If Not config.EnabledFields.CreditorCity.isEnabled Then Me.CreditorCity = ""
        If Not config.EnabledFields.CreditorIBAN.isEnabled Then Me.CreditorIBAN = ""
        If Not config.EnabledFields.CreditorId.isEnabled Then Me.CreditorId = ""
        If Not config.EnabledFields.CreditorName.isEnabled Then Me.CreditorName = ""
        If Not config.EnabledFields.CreditorSalesTaxId.isEnabled Then Me.CreditorSalesTaxId = ""
        If Not config.EnabledFields.CreditorSalesTaxId.isEnabled Then Me.CreditorSalesTaxId = ""
        If Not config.EnabledFields.CreditorTaxId.isEnabled Then Me.CreditorTaxId = ""
        If Not config.EnabledFields.CreditorZip.isEnabled Then Me.CreditorZip = ""
        If Not config.EnabledFields.Currency1.isEnabled Then Me.Currency1 = ""
        ' Dactylogram and DactylogramSafeguard are inherited members, not declared in this class.
        ' They are cleared the same way as the fields around them.
        If Not config.EnabledFields.Dactylogram.isEnabled Then Me.Dactylogram = ""
        If Not config.EnabledFields.DactylogramSafeguard.isEnabled Then Me.DactylogramSafeguard = ""
        If Not config.EnabledFields.Discount.isEnabled Then Me.Discount = ""
        If Not config.EnabledFields.DocumentDate.isEnabled Then Me.DocumentDate = ""
        If Not config.EnabledFields.DocumentType.isEnabled Then Me.DocumentType = ""
        If Not config.EnabledFields.DueDate.isEnabled Then Me.DueDate = ""
        If Not config.EnabledFields.ExtraCharges1.isEnabled Then Me.ExtraCharges1 = ""
        If Not config.EnabledFields.ExtraCharges2.isEnabled Then Me.ExtraCharges2 = ""
        If Not config.EnabledFields.ExtraCharges3.isEnabled Then Me.ExtraCharges3 = ""
        If Not config.EnabledFields.GrossAmount.isEnabled Then Me.GrossAmount = ""
        If Not config.EnabledFields.InvoiceNumber.isEnabled Then Me.InvoiceNumber = ""
        ' Each numbered amount and tax slot has its own check, so slots 1 and 2 can stay named
        ' while 3 and 4 are cleared.
        If Not config.EnabledFields.NetAmount1.isEnabled Then Me.NetAmount1 = ""
        If Not config.EnabledFields.NetAmount2.isEnabled Then Me.NetAmount2 = ""
        If Not config.EnabledFields.NetAmount3.isEnabled Then Me.NetAmount3 = ""
        If Not config.EnabledFields.NetAmount4.isEnabled Then Me.NetAmount4 = ""
        If Not config.EnabledFields.OrderNumber.isEnabled Then Me.OrderNumber = ""
        If Not config.EnabledFields.OwnSalesTaxId.isEnabled Then Me.OwnSalesTaxId = ""
        If Not config.EnabledFields.PaymentTarget1Amount.isEnabled Then Me.PaymentTarget1Amount = ""
        If Not config.EnabledFields.PaymentTarget1Date.isEnabled Then Me.PaymentTarget1Date = ""
        If Not config.EnabledFields.PaymentTarget1Days.isEnabled Then Me.PaymentTarget1Days = ""
        If Not config.EnabledFields.PaymentTarget1Percent.isEnabled Then Me.PaymentTarget1Percent = ""
        If Not config.EnabledFields.PaymentTarget2Amount.isEnabled Then Me.PaymentTarget2Amount = ""
        If Not config.EnabledFields.PaymentTarget2Date.isEnabled Then Me.PaymentTarget2Date = ""
        If Not config.EnabledFields.PaymentTarget2Days.isEnabled Then Me.PaymentTarget2Days = ""
        If Not config.EnabledFields.PaymentTarget2Percent.isEnabled Then Me.PaymentTarget2Percent = ""
        If Not config.EnabledFields.PaymentTargetNetDate.isEnabled Then Me.PaymentTargetNetDate = ""
        If Not config.EnabledFields.PaymentTargetNetDays.isEnabled Then Me.PaymentTargetNetDays = ""
        If Not config.EnabledFields.PosArticleNumber.isEnabled Then Me.PosArticleNumber = ""
        If Not config.EnabledFields.PosArticleText.isEnabled Then Me.PosArticleText = ""
        If Not config.EnabledFields.PosCostCenter.isEnabled Then Me.PosCostCenter = ""
        If Not config.EnabledFields.PosDiscount.isEnabled Then Me.PosDiscount = ""
        If Not config.EnabledFields.PosDiscountRate.isEnabled Then Me.PosDiscountRate = ""
        If Not config.EnabledFields.PosExtraCharge.isEnabled Then Me.PosExtraCharge = ""
        If Not config.EnabledFields.PosGLAccount.isEnabled Then Me.PosGLAccount = ""
        If Not config.EnabledFields.PosNumber.isEnabled Then Me.PosNumber = ""
        If Not config.EnabledFields.PosOrderItem.isEnabled Then Me.PosOrderItem = ""
        If Not config.EnabledFields.PosOrderNumber.isEnabled Then Me.PosOrderNumber = ""
        If Not config.EnabledFields.PosPricingUnit.isEnabled Then Me.PosPricingUnit = ""
        If Not config.EnabledFields.PosQuantity.isEnabled Then Me.PosQuantity = ""
        If Not config.EnabledFields.PosQuantityUnit.isEnabled Then Me.PosQuantityUnit = ""
        If Not config.EnabledFields.PosSinglePrice.isEnabled Then Me.PosSinglePrice = ""
        ' Clears only the local names of PosTaxAmount and PosTaxRate. The context object is not
        ' touched by these two lines.
        If Not config.EnabledFields.PosTaxAmount.isEnabled Then Me.PosTaxAmount = ""
        If Not config.EnabledFields.PosTaxRate.isEnabled Then Me.PosTaxRate = ""
        If Not config.EnabledFields.PosTotalNetAmount.isEnabled Then Me.PosTotalNetAmount = ""
        If Not config.EnabledFields.ScanDate.isEnabled Then Me.ScanDate = ""
        If Not config.EnabledFields.Search1.isEnabled Then Me.Search1 = ""
        If Not config.EnabledFields.Search2.isEnabled Then Me.Search2 = ""
        If Not config.EnabledFields.ServiceDate.isEnabled Then Me.ServiceDate = ""
        If Not config.EnabledFields.TaxAmount1.isEnabled Then Me.TaxAmount1 = ""
        If Not config.EnabledFields.TaxAmount2.isEnabled Then Me.TaxAmount2 = ""
        If Not config.EnabledFields.TaxAmount3.isEnabled Then Me.TaxAmount3 = ""
        If Not config.EnabledFields.TaxAmount4.isEnabled Then Me.TaxAmount4 = ""
        If Not config.EnabledFields.TaxRate1.isEnabled Then Me.TaxRate1 = ""
        If Not config.EnabledFields.TaxRate2.isEnabled Then Me.TaxRate2 = ""
        If Not config.EnabledFields.TaxRate3.isEnabled Then Me.TaxRate3 = ""
        If Not config.EnabledFields.TaxRate4.isEnabled Then Me.TaxRate4 = ""
        ' Fields with no check in this method keep their names whatever the configuration says:
        ' ArchivId, CreditorCountry, DocId, DocSplitId, ExportFullText, ExtraCharges,
        ' LockIndicator, RegionMessages, TableOfPositionData, SAP_Project, SAP_R3Client,
        ' SAP_SysId, LastUser and Client.
        If Not config.EnabledFields.ValueOfGoods.isEnabled Then Me.ValueOfGoods = ""

    End Sub

    ''' <summary>
    ''' Records the mode and, for mode 1 or 0, overwrites every name it lists. Mode 1 uses each
    ''' property's own name; mode 0 uses a second naming scheme. Any other mode only updates
    ''' DefaultFieldMappingMode and leaves all names as they were. Because pass-through properties
    ''' are assigned here, the context must already be set, and those names land in the context
    ''' object.
    ''' </summary>
    Friend Sub SetDefaultFieldMapping(ByVal mode As Integer)

        ' Stored before the branch, so even an unrecognised mode is afterwards reported by
        ' DefaultFieldMappingMode.
        _DefaultFieldMappingMode = mode

        ' Mode 1 example: afterwards CreditorId returns "CreditorId" from the context, and
        ' Addressee and ReceiverSimple both hold "Addressee". If Fieldlist is first read now, it
        ' mostly lists the property names, except where a read-only context CompanyCode keeps its
        ' own value.
        If mode = 1 Then

            'default: Datev interface

            Addressee = "Addressee"
            ArchivId = "ArchivId"
            Barcode = "Barcode"
            ' Routed through the CompanyCode setter, so the name reaches the base class and, if
            ' writable, the context's own property.
            CompanyCode = "CompanyCode"
            CountrySpecificCode = "CountrySpecificCode"
            CreditorAccountNumber = "CreditorAccountNumber"
            CreditorBankNumber = "CreditorBankNumber"
            CreditorCity = "CreditorCity"
            CreditorCountry = "CreditorCountry"
            CreditorIBAN = "CreditorIBAN"
            CreditorId = "CreditorId"
            CreditorName = "CreditorName"
            CreditorSalesTaxId = "CreditorSalesTaxId"
            CreditorSalesTaxId = "CreditorSalesTaxId"
            CreditorTaxId = "CreditorTaxId"
            CreditorZip = "CreditorZip"
            Currency1 = "Currency1"
            ' Dactylogram and DactylogramSafeguard get the same names in both modes.
            Dactylogram = "Dactylogram"
            DactylogramSafeguard = "DactylogramSafeguard"
            Discount = "Discount"
            DocId = "DocId"
            DocSplitId = "DocSplitId"
            DocumentDate = "DocumentDate"
            DocumentType = "DocumentType"
            DueDate = "DueDate"
            ExportFullText = "ExportFullText"
            ExtraCharges = "ExtraCharges"
            ExtraCharges1 = "ExtraCharges1"
            ExtraCharges2 = "ExtraCharges2"
            ExtraCharges3 = "ExtraCharges3"
            GrossAmount = "GrossAmount"
            InvoiceNumber = "InvoiceNumber"
            LockIndicator = "LockIndicator"
            NetAmount1 = "NetAmount1"
            NetAmount2 = "NetAmount2"
            NetAmount3 = "NetAmount3"
            NetAmount4 = "NetAmount4"
            OrderNumber = "OrderNumber"
            OwnSalesTaxId = "OwnSalesTaxId"
            PaymentTarget1Amount = "PaymentTarget1Amount"
            PaymentTarget1Date = "PaymentTarget1Date"
            PaymentTarget1Days = "PaymentTarget1Days"
            PaymentTarget1Percent = "PaymentTarget1Percent"
            PaymentTarget2Amount = "PaymentTarget2Amount"
            PaymentTarget2Date = "PaymentTarget2Date"
            PaymentTarget2Days = "PaymentTarget2Days"
            PaymentTarget2Percent = "PaymentTarget2Percent"
            PaymentTargetNetDate = "PaymentTargetNetDate"
            PaymentTargetNetDays = "PaymentTargetNetDays"
            PosArticleNumber = "PosArticleNumber"
            PosArticleText = "PosArticleText"
            PosCostCenter = "PosCostCenter"
            PosDiscount = "PosDiscount"
            PosDiscountRate = "PosDiscountRate"
            PosExtraCharge = "PosExtraCharge"
            PosGLAccount = "PosGLAccount"
            PosNumber = "PosNumber"
            PosOrderItem = "PosOrderItem"
            PosOrderNumber = "PosOrderNumber"
            PosPricingUnit = "PosPricingUnit"
            PosQuantity = "PosQuantity"
            PosQuantityUnit = "PosQuantityUnit"
            PosSinglePrice = "PosSinglePrice"
            PosTaxAmount = "PosTaxAmount"
            PosTaxRate = "PosTaxRate"
            PosTotalNetAmount = "PosTotalNetAmount"
            RegionMessages = "RegionMessages"
            SAP_Project = "SAP_Project"
            SAP_R3Client = "SAP_R3Client"
            SAP_SysId = "SAP_SysId"
            ScanDate = "ScanDate"
            Search1 = "Search1"
            Search2 = "Search2"
            ServiceDate = "ServiceDate"
            ' Written into the context object, where it replaces any name the host had put there
            ' before this call.
            TableOfPositionData = "TableOfPositionData"
            TaxAmount1 = "TaxAmount1"
            TaxAmount2 = "TaxAmount2"
            TaxAmount3 = "TaxAmount3"
            TaxAmount4 = "TaxAmount4"
            TaxRate1 = "TaxRate1"
            TaxRate2 = "TaxRate2"
            TaxRate3 = "TaxRate3"
            TaxRate4 = "TaxRate4"
            ValueOfGoods = "ValueOfGoods"

        ElseIf mode = 0 Then

            'default: BRAROZO Original

            Addressee = "Adressat"
            ' Mode 0 keeps several names identical to mode 1, for example ArchivId, Barcode,
            ' CountrySpecificCode, DocId, DueDate, ServiceDate, Search1, Search2 and
            ' RegionMessages. Switching between the modes changes only the differing names.
            ArchivId = "ArchivId"
            Barcode = "Barcode"
            ' Same CompanyCode setter path as in mode 1. With a read-only context property, this
            ' name is kept only by the base class.
            CompanyCode = "Bukrs"
            CountrySpecificCode = "CountrySpecificCode"
            CreditorAccountNumber = "LieferantenKto"
            CreditorBankNumber = "LieferantenBlz"
            CreditorCity = "LieferantenOrt"
            CreditorCountry = "LieferantenLand"
            CreditorIBAN = "LieferantenIBAN"
            CreditorId = "LieferantenId"
            CreditorName = "LieferantenName"
            CreditorSalesTaxId = "LieferantenUstId"
            CreditorTaxId = "LieferantenSteuernummer"
            CreditorZip = "LieferantenPlz"
            Currency1 = "Waehrung"
            Dactylogram = "Dactylogram"
            DactylogramSafeguard = "DactylogramSafeguard"
            Discount = "Rabatt"
            DocId = "DocId"
            DocSplitId = "DocSplitID"
            DocumentDate = "RechnungsDatum"
            DocumentType = "BelegArt"
            DueDate = "DueDate"
            ExportFullText = "Fulltext"
            ExtraCharges = "Nebenkosten"
            ExtraCharges1 = "Nebenkosten1"
            ExtraCharges2 = "Nebenkosten2"
            ExtraCharges3 = "Nebenkosten3"
            GrossAmount = "Bruttobetrag"
            InvoiceNumber = "RechnungsNummer"
            LockIndicator = "Sperrkennzeichen"
            NetAmount1 = "Nettobetrag1"
            NetAmount2 = "Nettobetrag2"
            ' Slots 3 and 4 of net amount, tax amount and tax rate get empty names in this mode. A
            ' Fieldlist built afterwards therefore holds at least six "" entries, and
            ' ConsiderEnabledFields has nothing left to clear for those slots.
            NetAmount3 = ""
            NetAmount4 = ""
            OrderNumber = "Bestellnummer"
            OwnSalesTaxId = "EigeneUStId"
            PaymentTarget1Amount = "Valuta1Betrag"
            PaymentTarget1Date = "Valuta1Datum"
            PaymentTarget1Days = "Valuta1Tage"
            PaymentTarget1Percent = "Valuta1Prozent"
            PaymentTarget2Amount = "Valuta2Betrag"
            PaymentTarget2Date = "Valuta2Datum"
            PaymentTarget2Days = "Valuta2Tage"
            PaymentTarget2Percent = "Valuta2Prozent"
            PaymentTargetNetDate = "ValutaNettoDatum"
            PaymentTargetNetDays = "ValutaNettoTage"
            PosArticleNumber = "PosArtikelnummer"
            PosArticleText = "PosArtikeltext"
            PosCostCenter = "PosKostenstelle"
            PosDiscount = "PosRabattbetrag"
            PosDiscountRate = "PosRabattSatz"
            PosExtraCharge = "PosZuschlag"
            PosGLAccount = "PosSachkonto"
            PosNumber = "PosNummer"
            PosOrderItem = "PosBestellposition"
            PosOrderNumber = "PosBestellnummer"
            PosPricingUnit = "PosPreisEinheit"
            PosQuantity = "PosMenge"
            PosQuantityUnit = "PosMengenEinheit"
            PosSinglePrice = "PosEinzelNettobetrag"
            PosTaxAmount = "PosTaxAmount"
            PosTaxRate = "PosTaxRate"
            PosTotalNetAmount = "PosGesamtNettobetrag"
            RegionMessages = "RegionMessages"
            SAP_Project = "Projekt"
            SAP_R3Client = "R3Client"
            SAP_SysId = "SapSysId"
            ScanDate = "RechnungsScanDatum"
            Search1 = "Search1"
            Search2 = "Search2"
            ServiceDate = "ServiceDate"
            ' Passes through to the context, so the host's own position data name is replaced as
            ' well.
            TableOfPositionData = "Positionsdaten"
            TaxAmount1 = "Mehrwertsteuer1"
            TaxAmount2 = "Mehrwertsteuer2"
            TaxAmount3 = ""
            TaxAmount4 = ""
            TaxRate1 = "MehrwertsteuerSatz1"
            TaxRate2 = "MehrwertsteuerSatz2"
            TaxRate3 = ""
            TaxRate4 = ""
            ValueOfGoods = "Warenwert"

        End If

    End Sub

End Class

End Namespace
