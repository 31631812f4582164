Imports BRAROZO.X4D.SPCore.DatabaseMapping

Namespace SPAP

    ''' <summary>
    ''' Unlike CDatabaseOldTaxData, this mapping has one rate column. The compact layout assigns the
    ''' same three names the constructor sets.
    ''' </summary>
    <Global.System.CLSCompliant(True)> Public Class CDatabaseTaxData

        Public Property Name() As String
            Friend Set(ByVal Value As String)
                mName = Value
            End Set
            Get
                Return mName
            End Get
        End Property

        Public Property ColumnCountryCode() As String
            Friend Set(ByVal Value As String)
                mColumnCountryCode = Value
            End Set
            Get
                Return mColumnCountryCode
            End Get
        End Property

        ''' <summary>
        ''' The property is named ColumnTax but reads and writes mColumnTaxRate, so a search for
        ''' either name must include the other.
        ''' </summary>
        Public Property ColumnTax() As String
            Friend Set(ByVal Value As String)
                mColumnTaxRate = Value
            End Set
            Get
                Return mColumnTaxRate
            End Get
        End Property

        ''' <summary>
        ''' These fields have no initialisers and would start as Nothing, but the constructor
        ''' assigns all three before any caller can read them.
        ''' </summary>
        Private mName As String
        Private mColumnCountryCode As String
        Private mColumnTaxRate As String

        ''' <summary>
        ''' This constructor is Public, so code outside the assembly can create an instance. It then
        ''' sees these names but cannot change them, because the setters are Friend.
        ''' </summary>
        Public Sub New()
            mName = "cxkTaxRates"
            mColumnCountryCode = "COUNTRYCODE"
            mColumnTaxRate = "TAXRATE"
        End Sub


    End Class

End Namespace
