Namespace SPAP
''' <summary>
''' Class for Database Mapping of the EU countries
''' </summary>
''' <remarks></remarks>
<CLSCompliant(True)> _
Public Class CDatabaseEU

#Region "Attributes"
    ''' <summary>
    ''' Defaults for the EU country table; each can be overwritten through its Friend setter.
    ''' </summary>
    Private mName As String = "Stamm_EU"

    Private mKEY As String = "KEY"
    Private mLand As String = "LAND"


#End Region

#Region "Constructor"
    Friend Sub New()
        'nothing for now
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' The name of EU countries list
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Name() As String
        Get
            Return mName
        End Get
        Friend Set(ByVal Value As String)
            mName = Value
        End Set
    End Property 'Name

    ''' <summary>
    ''' The property names differ from the fields: ColumnCountryCode reads mKEY and
    ''' ColumnCountryText reads mLand.
    ''' </summary>
    Public Property ColumnCountryCode() As String
        Get
            Return mKEY
        End Get
        Friend Set(ByVal value As String)
            mKEY = value
        End Set
    End Property

    Public Property ColumnCountryText() As String
        Get
            Return mLand
        End Get
        Friend Set(ByVal value As String)
            mLand = value
        End Set
    End Property

#End Region
End Class
End Namespace
