' Holds the table and column names for the payment-target lookup table, with constructor defaults
' that mode 1 of SetDefaultDatabaseMapping overwrites and mode 0 keeps by only creating the
' object. Getters return the stored string and Friend setters replace it without validation.
Namespace SPAP

  <Global.System.CLSCompliant(True)> Public Class CDatabasePaymentTarget

    ''' <summary>
    ''' These defaults differ from mode 1 only in the table name (cxkValuta against
    ''' cxkPaymentTarget) and the anchor column (ANKER against ANCHOR); the other four columns
    ''' match.
    ''' </summary>
    Public Sub New()
        m_Name = "cxkValuta"
        m_ColumnAnchor = "ANKER"
        m_ColumnExample = "COMMENT"
        m_ColumnExpandRule = "EXPAND"
        m_ColumnGroups = "GROUPS"
        m_ColumnRegExp = "REGEXP"

    End Sub

    Public Property Name() As String
        Friend Set(ByVal value As String)
            m_Name = value
        End Set
        Get
            Return m_Name
        End Get
    End Property


    Public Property ColumnAnchor() As String
        Friend Set(ByVal Value As String)
            m_ColumnAnchor = Value
        End Set
        Get
            Return m_ColumnAnchor
        End Get
    End Property


    Public Property ColumnExample() As String
        Friend Set(ByVal Value As String)
            m_ColumnExample = Value
        End Set
        Get
            Return m_ColumnExample
        End Get
    End Property


    Public Property ColumnExpandRule() As String
        Friend Set(ByVal Value As String)
            m_ColumnExpandRule = Value
        End Set
        Get
            Return m_ColumnExpandRule
        End Get
    End Property


    Public Property ColumnGroups() As String
        Friend Set(ByVal Value As String)
            m_ColumnGroups = Value
        End Set
        Get
            Return m_ColumnGroups
        End Get
    End Property

    Public Property ColumnRegExp() As String
        Friend Set(ByVal Value As String)
            m_ColumnRegExp = Value
        End Set

        Get
            Return m_ColumnRegExp
        End Get
    End Property

    ''' <summary>
    ''' Declared without initializers; the constructor assigns every one.
    ''' </summary>
    Private m_Name As String
    Private m_ColumnAnchor As String
    Private m_ColumnExample As String
    Private m_ColumnExpandRule As String
    Private m_ColumnGroups As String
    Private m_ColumnRegExp As String

  End Class

End Namespace
