' Holds the table name and column names that map the creditor extension table in the database.
' Each value starts from a fixed default in its field initialiser. Each is readable from anywhere,
' but its setter is Friend, so only code in this assembly can remap it. The class has no other
' logic.
Namespace SPAP
''' <summary>
''' Class for Database Mapping of the Creditor Extension
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> _
Public Class CDatabaseCreditorExtension

#Region "Attributes"
    ''' <summary>
    ''' Default table name, used until a Friend caller assigns Name.
    ''' </summary>
    Private mName As String = "Stamm_Lfa1Ext"
    Private mColumnEPRO1 As String = "EPRO1"
    Private mColumnEPRO2 As String = "EPRO2"
    Private mColumnEPRO3 As String = "EPRO3"
    Private mColumnEPRO4 As String = "EPRO4"
    Private mColumnEPRO5 As String = "EPRO5"


    Private mColumnId As String = "LIFNR"

    ''' <summary>
    ''' This field has no initialiser, unlike the others, so ColumnCompanyCode returns Nothing until
    ''' code in the assembly assigns it; any query built from it must allow for that.
    ''' </summary>
    Private mColumnCompanyCode As String

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The Friend constructor limits creation to this assembly, so outside code only receives
    ''' instances that are already configured.
    ''' </summary>
    Friend Sub New()
        'nothing for now
    End Sub
#End Region

#Region "Properties"
    Public Property Name() As String
        Get
            Return mName
        End Get
        Friend Set(ByVal value As String)
            mName = value
        End Set
    End Property

    Public Property ColumnEPRO1() As String
        Get
            Return mColumnEPRO1
        End Get
        Friend Set(ByVal value As String)
            mColumnEPRO1 = value
        End Set
    End Property

    Public Property ColumnEPRO2() As String
        Get
            Return mColumnEPRO2
        End Get
        Friend Set(ByVal value As String)
            mColumnEPRO2 = value
        End Set
    End Property

    Public Property ColumnEPRO3() As String
        Get
            Return mColumnEPRO3
        End Get
        Friend Set(ByVal value As String)
            mColumnEPRO3 = value
        End Set
    End Property

    Public Property ColumnEPRO4() As String
        Get
            Return mColumnEPRO4
        End Get
        Friend Set(ByVal value As String)
            mColumnEPRO4 = value
        End Set
    End Property

    Public Property ColumnEPRO5() As String
        Get
            Return mColumnEPRO5
        End Get
        Friend Set(ByVal value As String)
            mColumnEPRO5 = value
        End Set
    End Property


    Public Property ColumnId() As String
        Get
            Return mColumnId
        End Get
        Friend Set(ByVal value As String)
            mColumnId = value
        End Set
    End Property

    Public Property ColumnCompanyCode() As String
        Get
            Return mColumnCompanyCode
        End Get
        Friend Set(ByVal value As String)
            mColumnCompanyCode = value
        End Set
    End Property


#End Region
End Class
End Namespace
