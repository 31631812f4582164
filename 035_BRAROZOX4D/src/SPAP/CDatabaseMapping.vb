' Maps logical data tables to concrete table and column names. CDatabaseMapping_AccPay owns one
' mapping object per table, creates them as fields and hands them out through read-only
' properties. Currencies, MonthNames, Quantities and ContextDatabaseMapping instead read
' AccPayGlobals.gContextEngine.DatabaseMapping on every call, so that global must be assigned
' before any of them is used. CDatabaseOldTaxData keeps a back-reference to its owning mapping and
' forwards part of its state into that shared context object. All name setters are Friend, so only
' code in this assembly, such as SetDefaultDatabaseMapping, can change them.
Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

  ''' <summary>
  ''' Column mapping for a tax-rate table with up to ten rate columns, kept in two places: the name,
  ''' the country-code column and rate columns one to four live in the context engine's TaxData
  ''' object, while rate columns five to ten are held in this instance.
  ''' </summary>
  <Global.System.CLSCompliant(True)> Public Class CDatabaseOldTaxData

  ''' <summary>
  ''' Owning mapping; every forwarded property reaches the context through it, so it must not be
  ''' Nothing when any of those properties is used.
  ''' </summary>
  Private parentMapping As CDatabaseMapping_AccPay

  ''' <summary>
  ''' Called with Me from the owner's field initializer and again from SetDefaultDatabaseMapping, so
  ''' each instance is bound back to the mapping that created it.
  ''' </summary>
  Public Sub New(ByVal parentMapping As CDatabaseMapping_AccPay)
    Me.parentMapping = parentMapping
  End Sub

  Public Property Name() As String
    Friend Set(ByVal value As String)
      ' The value goes into the shared context TaxData, not into this object, so it overwrites the
      ' name held there and is seen by every other reader of that object; the setters of
      ' ColumnCountryCode and ColumnTax1 to ColumnTax4 behave the same way.
      parentMapping.ContextDatabaseMapping.TaxData.Name = value
    End Set
    Get
      Return parentMapping.ContextDatabaseMapping.TaxData.Name
    End Get
  End Property

  Public Property ColumnCountryCode() As String
    Friend Set(ByVal value As String)
      parentMapping.ContextDatabaseMapping.TaxData.ColumnCountryCode = value
    End Set
    Get
      Return parentMapping.ContextDatabaseMapping.TaxData.ColumnCountryCode
    End Get
  End Property

  Public Property ColumnTax1() As String
    Friend Set(ByVal Value As String)
      parentMapping.ContextDatabaseMapping.TaxData.ColumnTax1 = Value
    End Set
    Get
      Return parentMapping.ContextDatabaseMapping.TaxData.ColumnTax1
    End Get
  End Property


  Public Property ColumnTax2() As String
    Friend Set(ByVal Value As String)
      parentMapping.ContextDatabaseMapping.TaxData.ColumnTax2 = Value
    End Set
    Get
      Return parentMapping.ContextDatabaseMapping.TaxData.ColumnTax2
    End Get
  End Property

  Public Property ColumnTax3() As String
    Friend Set(ByVal Value As String)
      parentMapping.ContextDatabaseMapping.TaxData.ColumnTax3 = Value
    End Set
    Get
      Return parentMapping.ContextDatabaseMapping.TaxData.ColumnTax3
    End Get
  End Property

  Public Property ColumnTax4() As String
    Friend Set(ByVal Value As String)
      parentMapping.ContextDatabaseMapping.TaxData.ColumnTax4 = Value
    End Set
    Get
      Return parentMapping.ContextDatabaseMapping.TaxData.ColumnTax4
    End Get
  End Property

    ''' <summary>
    ''' From here on, values are kept in this instance only; assigning ColumnTax5 to ColumnTax10
    ''' leaves the context TaxData untouched.
    ''' </summary>
    Public Property ColumnTax5() As String
        Friend Set(ByVal Value As String)
            m_ColumnTax5 = value
        End Set
        Get
            Return m_ColumnTax5
        End Get
    End Property

    Public Property ColumnTax6() As String
        Friend Set(ByVal Value As String)
            m_ColumnTax6 = value
        End Set
        Get
            Return m_ColumnTax6
        End Get
    End Property

    Public Property ColumnTax7() As String
        Friend Set(ByVal Value As String)
            m_ColumnTax7 = value
        End Set
        Get
            Return m_ColumnTax7
        End Get
    End Property

    Public Property ColumnTax8() As String
        Friend Set(ByVal Value As String)
            m_ColumnTax8 = value
        End Set
        Get
            Return m_ColumnTax8
        End Get
    End Property

    Public Property ColumnTax9() As String
        Friend Set(ByVal Value As String)
            m_ColumnTax9 = value
        End Set
        Get
            Return m_ColumnTax9
        End Get
    End Property

    Public Property ColumnTax10() As String
        Friend Set(ByVal Value As String)
            m_ColumnTax10 = value
        End Set
        Get
            Return m_ColumnTax10
        End Get
    End Property
    ''' <summary>
    ''' These start as empty strings and SetDefaultDatabaseMapping assigns none of them, so rate
    ''' columns five to ten read as empty until set elsewhere.
    ''' </summary>
    Private m_ColumnTax5 As String = ""
    Private m_ColumnTax6 As String = ""
    Private m_ColumnTax7 As String = ""
    Private m_ColumnTax8 As String = ""
    Private m_ColumnTax9 As String = ""
    Private m_ColumnTax10 As String = ""
End Class

  <Global.System.CLSCompliant(True)> Partial Public Class CDatabaseMapping_AccPay

    Inherits CDatabaseMapping

    ''' <summary>
    ''' Starts at 1, matching the first branch of SetDefaultDatabaseMapping, which overwrites it
    ''' with whatever mode it receives, including values neither branch handles.
    ''' </summary>
    Private _defaultDatabaseMappingMode As Integer = 1
    ''' <summary>
    ''' Each mapping object is created when the instance is built; SetDefaultDatabaseMapping
    ''' replaces several of them with new instances, so a caller that kept a reference from a getter
    ''' may hold an object that is no longer the current one.
    ''' </summary>
    Private mCreditorData As New CDatabaseCreditor_AccPay
    Private mCreditorExtensionData As New CDatabaseCreditorExtension
    Private mCreditorTableSearch As New CDatabaseCreditorTableSearch
    Private mDocType As New CDatabaseDocType
    Private mInvoicenumber As New CDatabaseInvoicenumber
    Private mOrderDate As New CDatabaseOrderDate
    Private mOrdernumber As New CDatabaseOrdernumber
    Private mOwnSalesTaxIdData As New CDatabaseOwnSalesTaxId_AccPay
    Private mPaymentTarget As New CDatabasePaymentTarget
    Private mPositionData As New CDatabasePosition
    Private mServiceDate As New CDatabaseServiceDate
    Private mTaxData As New CDatabaseTaxData
    ''' <summary>
    ''' The object only stores the reference here, and its forwarding properties do not touch it
    ''' until they are called.
    ''' </summary>
    Private mOldTaxData As New CDatabaseOldTaxData(Me)
    Private mTaxEUData As New CDatabaseEU
    Private mDueDate As New CDatabaseDueDate
    Private mPricingUnit As New CDatabasePricingUnit

    ''' <summary>
    ''' The body is empty; the table objects come from the field initializers above, and further
    ''' names are set later by SetDefaultDatabaseMapping.
    ''' </summary>
    Friend Sub New(ByVal contextEngine As Zendelor.AddIn.DContext.Context)

    End Sub

    ''' <summary>
    ''' Overloads hides the base member of the same name; the value is read from the context engine
    ''' on every call, not cached.
    ''' </summary>
    Public Overloads ReadOnly Property Currencies() As Zendelor.AddIn.DContext.CDatabaseCurrencies
        Get
            Return ContextDatabaseMapping.Currencies
        End Get
    End Property

    ''' <summary>
    ''' Reads the global gContextEngine on each access, so every property built on this one fails if
    ''' that global has not been assigned yet.
    ''' </summary>
    Public ReadOnly Property ContextDatabaseMapping() As Zendelor.AddIn.DContext.CDatabaseMapping
        Get
            Return AccPayGlobals.gContextEngine.DatabaseMapping
        End Get
    End Property

    Public ReadOnly Property CreditorData() As CDatabaseCreditor_AccPay
        Get
            Return mCreditorData
        End Get
    End Property

    Public ReadOnly Property CreditorExtensionData() As CDatabaseCreditorExtension
        Get
            Return mCreditorExtensionData
        End Get
    End Property

    Public ReadOnly Property CreditorTableSearch() As CDatabaseCreditorTableSearch
        Get
            Return mCreditorTableSearch
        End Get
    End Property

    Public ReadOnly Property TaxData() As CDatabaseTaxData
        Get
            Return mTaxData
        End Get
    End Property

    ''' <summary>
    ''' Unlike TaxData, which returns the locally held CDatabaseTaxData, this object forwards most
    ''' of its settings into ContextDatabaseMapping.TaxData.
    ''' </summary>
    Public ReadOnly Property OldTaxData() As CDatabaseOldTaxData
        Get
            Return mOldTaxData
        End Get
    End Property

    Public ReadOnly Property DocType() As CDatabaseDocType
        Get
            Return mDocType
        End Get
    End Property


    Public ReadOnly Property Invoicenumber() As CDatabaseInvoicenumber
        Get
            Return mInvoicenumber
        End Get
    End Property

    Public ReadOnly Property MonthNames() As Zendelor.AddIn.DContext.CDatabaseMonthNames
        Get
            Return ContextDatabaseMapping.MonthNames
        End Get
    End Property


    Public ReadOnly Property Orderdate() As CDatabaseOrderDate
        Get
            Return mOrderDate
        End Get
    End Property


    Public ReadOnly Property Ordernumber() As CDatabaseOrdernumber
        Get
            Return mOrdernumber
        End Get
    End Property


    Public ReadOnly Property OwnSalesTaxIdData() As CDatabaseOwnSalesTaxId_AccPay
        Get
            Return mOwnSalesTaxIdData
        End Get
    End Property


    Public ReadOnly Property PaymentTarget() As CDatabasePaymentTarget
        Get
            Return mPaymentTarget
        End Get
    End Property


    Public ReadOnly Property PositionData() As CDatabasePosition
        Get
            Return mPositionData
        End Get
    End Property

    Public Overloads ReadOnly Property Quantities() As Zendelor.AddIn.DContext.CDatabaseQuantities
        Get
            Return ContextDatabaseMapping.Quantities
        End Get
    End Property


    Public ReadOnly Property Servicedate() As CDatabaseServiceDate
        Get
            Return mServiceDate
        End Get
    End Property

    Public ReadOnly Property TaxEUData() As CDatabaseEU
        Get
            Return mTaxEUData
        End Get
    End Property


    Public ReadOnly Property DueDate() As CDatabaseDueDate
        Get
            Return mDueDate
        End Get
    End Property

    Public ReadOnly Property PricingUnit() As CDatabasePricingUnit
        Get
            Return mPricingUnit
        End Get
    End Property

    ''' <summary>
    ''' Last mode passed to SetDefaultDatabaseMapping, or 1 if it has not been called.
    ''' </summary>
    Friend ReadOnly Property DefaultDatabaseMappingMode() As Integer
        Get
            Return _defaultDatabaseMappingMode
        End Get
    End Property

  End Class

End Namespace
