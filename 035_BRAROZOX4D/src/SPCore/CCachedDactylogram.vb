' Holds one cached record: an untyped Daktylogramm object, a user-table index, a credential ID and
' two parallel text/region pairs, one plain and one SG_-prefixed. Each region is stored as its raw
' string and, when that string splits on semicolons into exactly four parts, also as four integers
' exposed through the read-only x1..y2 and SG_x1..SG_y2 properties. Those integers change only
' inside the ROI and SG_ROI setters.
Namespace SPCore
Friend Class CCachedDactylogram


    Private m_Daktylogramm As Object
    Private m_UserTableIndex As Integer
    Private m_ROI As String
    Private m_Text As String
    Private g_Text As String
    Private g_roi As String
    Private m_CredID As String
    ''' <summary>
    ''' The plain fields come from ROI and the g_ fields from SG_ROI. The string order is
    ''' x1;x2;y1;y2, not x1;y1;x2;y2.
    ''' </summary>
    Private m_x1, m_x2, m_y1, m_y2 As Integer
    Private g_x1, g_x2, g_y1, g_y2 As Integer

    ''' <summary>
    ''' All coordinates read 0 until a four-part region string is assigned.
    ''' </summary>
    Public Sub New()
        m_x1 = 0
        m_x2 = 0
        m_y1 = 0
        m_y2 = 0
        g_x1 = 0
        g_x2 = 0
        g_y1 = 0
        g_y2 = 0
    End Sub

    Public Property Daktylogramm() As Object
        Get
            Return m_Daktylogramm
        End Get
        Set(ByVal value As Object)
            m_Daktylogramm = value
        End Set
    End Property

    Public Property UserTableIndex() As Integer
        Get
            Return m_UserTableIndex
        End Get
        Set(ByVal value As Integer)
            m_UserTableIndex = value
        End Set
    End Property

    Public Property ROI() As String
        Get
            Return m_ROI
        End Get
        Set(ByVal value As String)
            ' The raw string is stored before parsing, so ROI returns exactly what was assigned
            ' even when the coordinates are left unchanged.
            m_ROI = value

            Dim a() As String = value.Split(";"c)

            ' UBound = 3 means exactly four parts, so "10;200;5;80" gives x1=10, x2=200, y1=5,
            ' y2=80. With three or five parts the previous coordinates stay. CInt throws on a
            ' non-numeric part, after the earlier parts in this block have already been stored.
            If UBound(a) = 3 Then
                m_x1 = CInt(a(0))
                m_x2 = CInt(a(1))
                m_y1 = CInt(a(2))
                m_y2 = CInt(a(3))
            End If
        End Set
    End Property
    Public Property SG_ROI() As String
        Get
            Return g_roi
        End Get
        Set(ByVal value As String)
            g_roi = value

            ' Same parsing as ROI but into the g_ fields. The two regions never affect each other.
            Dim a() As String = value.Split(";"c)

            If UBound(a) = 3 Then
                g_x1 = CInt(a(0))
                g_x2 = CInt(a(1))
                g_y1 = CInt(a(2))
                g_y2 = CInt(a(3))
            End If
        End Set
    End Property
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

    Public Property SG_Text() As String
        Get
            Return g_Text
        End Get
        Set(ByVal value As String)
            g_Text = value
        End Set
    End Property

    Public Property CredID() As String
        Get
            Return m_CredID
        End Get
        Set(ByVal value As String)
            m_CredID = value
        End Set
    End Property

    ''' <summary>
    ''' Changes only when ROI is assigned a four-part string.
    ''' </summary>
    Public ReadOnly Property x1() As Integer
        Get
            Return m_x1
        End Get
    End Property
    Public ReadOnly Property x2() As Integer
        Get
            Return m_x2
        End Get
    End Property
    Public ReadOnly Property y1() As Integer
        Get
            Return m_y1
        End Get
    End Property
    Public ReadOnly Property y2() As Integer
        Get
            Return m_y2
        End Get
    End Property
    Public ReadOnly Property SG_x1() As Integer
        Get
            Return g_x1
        End Get
    End Property
    Public ReadOnly Property SG_x2() As Integer
        Get
            Return g_x2
        End Get
    End Property
    Public ReadOnly Property SG_y1() As Integer
        Get
            Return g_y1
        End Get
    End Property
    Public ReadOnly Property SG_y2() As Integer
        Get
            Return g_y2
        End Get
    End Property
End Class
End Namespace
