Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

    ''' <summary>
    ''' These are purchase-order item lines. The initialisers give the standard layout, and the
    ''' compact layout switches to Master_Transaction with English column names.
    ''' </summary>
    <Global.System.CLSCompliant(True)> Public Class CDatabasePosition

        ''' <summary>
        ''' Only code inside this assembly can create an instance. Before this empty body runs, the
        ''' initialisers at the end of the class fill every field except mColumnArticleNumber.
        ''' </summary>
        Friend Sub New()

        End Sub

        Public Property Name() As String
            Friend Set(ByVal Value As String)
                ' Like every setter in this class, this one is Friend and stores the value
                ' unchecked. Outside the assembly all names are read-only, while code inside can
                ' overwrite them one at a time.
                mName = Value
            End Set
            Get
                Return mName
            End Get
        End Property

        ''' <summary>
        ''' Each column getter returns only the stored name. Nothing in this class checks that the
        ''' column names fit the name held in Name, so code that overrides either must keep them
        ''' consistent.
        ''' </summary>
        Public Property ColumnCreditorId() As String
            Friend Set(ByVal Value As String)
                mColumnCreditorId = Value
            End Set
            Get
                Return mColumnCreditorId
            End Get
        End Property

        Public Property ColumnOrderNumber() As String
            Friend Set(ByVal Value As String)
                mColumnOrderNumber = Value
            End Set
            Get
                Return mColumnOrderNumber
            End Get
        End Property

        Public Property ColumnOrderItem() As String
            Friend Set(ByVal Value As String)
                mColumnOrderItem = Value
            End Set
            Get
                Return mColumnOrderItem
            End Get
        End Property

        Public Property ColumnQuantity() As String
            Friend Set(ByVal Value As String)
                mColumnQuantity = Value
            End Set
            Get
                Return mColumnQuantity
            End Get
        End Property

        Public Property ColumnQuantityUnit() As String
            Friend Set(ByVal Value As String)
                mColumnQuantityUnit = Value
            End Set
            Get
                Return mColumnQuantityUnit
            End Get
        End Property

        Public Property ColumnPricingUnit() As String
            Friend Set(ByVal Value As String)
                mColumnPricingUnit = Value
            End Set
            Get
                Return mColumnPricingUnit
            End Get
        End Property

        Public Property ColumnSinglePrice() As String
            Friend Set(ByVal Value As String)
                mColumnSinglePrice = Value
            End Set
            Get
                Return mColumnSinglePrice
            End Get
        End Property

        Public Property ColumnText() As String
            Friend Set(ByVal Value As String)
                mColumnText = Value
            End Set
            Get
                Return mColumnText
            End Get
        End Property

        Public Property ColumnArticleNumber() As String
            Friend Set(ByVal Value As String)
                mColumnArticleNumber = Value
            End Set
            Get
                ' This getter hands back the stored value as it is. Until the field is assigned,
                ' callers get Nothing and must check for it before calling string methods on the
                ' result.
                Return mColumnArticleNumber
            End Get
        End Property

        ''' <summary>
        ''' Neither layout in SetDefaultDatabaseMappingMode assigns this column, so it stays empty
        ''' text unless set through the Friend setter.
        ''' </summary>
        Public Property ColumnTotalNetAmount() As String
            Friend Set(ByVal Value As String)
                ' Assigning Nothing here would replace the empty-text default, so this getter
                ' would then return Nothing, the same as ColumnArticleNumber on a fresh instance.
                mColumnTotalNetAmount = Value
            End Set
            Get
                Return mColumnTotalNetAmount
            End Get
        End Property
        ''' <summary>
        ''' These initialisers run again on every construction, so each new instance starts from
        ''' these names whatever a setter did to an earlier instance.
        ''' </summary>
        Private mName As String = "Stamm_Ekpo"
        Private mColumnCreditorId As String = "LIFNR"
        Private mColumnOrderNumber As String = "EBELN"
        Private mColumnOrderItem As String = "EBELP"
        Private mColumnQuantity As String = "MENGE"
        Private mColumnQuantityUnit As String = "MEINS"
        Private mColumnPricingUnit As String = "PEINS"
        Private mColumnSinglePrice As String = "NETPR"
        Private mColumnText As String = "TXZ01"
        ''' <summary>
        ''' This field has no initialiser, so a fresh instance returns Nothing rather than empty
        ''' text. Only the compact layout assigns ARTICLENUMBER.
        ''' </summary>
        Private mColumnArticleNumber As String
        ''' <summary>
        ''' Empty text, unlike Nothing, can be passed to string members such as Length, which
        ''' returns 0 here.
        ''' </summary>
        Private mColumnTotalNetAmount As String = ""

    End Class

End Namespace
