' Pairs an untyped Daktylogramm object with a page index. Both are plain read/write properties
' with no checks, and the index defaults to 0.
Namespace SPCore
Friend Class CDactylogram

    Private m_Daktylogramm As Object
    Private m_PageIndex As Integer

    Public Property Daktylogramm() As Object
        Get
            Return m_Daktylogramm
        End Get
        Set(ByVal value As Object)
            m_Daktylogramm = value
        End Set
    End Property


    Public Property PageIndex() As Integer
        Get
            Return m_PageIndex
        End Get
        Set(ByVal value As Integer)
            m_PageIndex = value
        End Set
    End Property
End Class
End Namespace
