' Packs one verify-menu entry for later creation. It holds a map from menu ids to function ids, a
' parent position, a parent menu group index, a splitter function name and a flag for whether the
' menu is created. SetEntry fills the map and rejects a menu id that is already present.
' GetFunctionsID reads an entry back, giving an empty string for an unknown id. Every member wraps
' its body in the same handler, which rethrows any exception as an ApplicationException. It
' appends the stack trace to the message only when the caught exception has an inner exception.
Namespace SPAP
''' <summary>
''' Class in which one VerifyMenu Entry is packed and configured for creation in Zendelor
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ComVisible(False)> Friend Class CVerifyMenuWrapper


#Region "Attributes"
    ''' <summary>
    ''' Keyed by menu id, so each menu id maps to exactly one function id, while one function id may
    ''' appear under several menu ids.
    ''' </summary>
    Private m_Entries As Dictionary(Of Integer, String)
    Private m_ParentPos As Integer
    Private m_ParentMenuGroup As Integer
    Private m_SplitterFunction As String
    ''' <summary>
    ''' Defaults to True, so a menu is created unless a caller clears CreateMenu.
    ''' </summary>
    Private m_CreateMenue As Boolean = True

#End Region 'Attributes




#Region "Constructor"
    ''' <summary>
    ''' Internal Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
        Try

            m_Entries = New Dictionary(Of Integer, String)

            ' m_ParentPos keeps its Integer default of 0 and m_SplitterFunction stays Nothing
            ' until their setters run.
            m_ParentMenuGroup = 0
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Sub 'New()
#End Region 'Constructor


#Region "Methods"

    ''' <summary>
    ''' Argument order is function id first, then menu id, while the map is keyed by the menu id. A
    ''' duplicate id throws here, and the catch below wraps that exception again, so callers receive
    ''' an ApplicationException whose inner exception carries the "already exists" message.
    ''' </summary>
    Public Sub SetEntry(ByVal FunctionsID As String, ByVal VerifyMenueID As Integer)
        Try
            If m_Entries.ContainsKey(VerifyMenueID) Then
                Throw New ApplicationException("VerifyMenueID allready exists")
            End If
            m_Entries.Add(VerifyMenueID, FunctionsID)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Sub


    Public Function GetFunctionsID(ByVal VerifyMenueID As Integer) As String
        Try
            ' An unknown id returns "" instead of throwing, so an entry stored with an empty
            ' function id cannot be told apart from a missing one.
            If m_Entries.ContainsKey(VerifyMenueID) Then
                Return CStr(m_Entries(VerifyMenueID))
            End If
            Return ""
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New ApplicationException(ex.Message, ex)
            Else
                Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
            End If
        End Try
    End Function
#End Region

#Region "Properties"
    Public Property ParentPosition() As Integer
        Get
            Try
                Return m_ParentPos
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' -1 is the only rejected value; other values, including other negatives, are
                ' stored as given. Exit Property keeps m_ParentPos unchanged even if
                ' modBase.ThrowException returns.
                If value = -1 Then
                    modBase.ThrowException("ParentPosition is not valid for the menu entry. Maybe parent menu text is empty?")
                    Exit Property
                End If
                m_ParentPos = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property



    Public Property ParentMenuIndex() As Integer
        Get
            Try
                Return m_ParentMenuGroup
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' No range check is made; any integer, including negatives, is stored.
                m_ParentMenuGroup = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property SplitterFunction() As String
        Get
            Try
                Return m_SplitterFunction
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As String)
            Try
                ' Nothing or an empty string is stored as given; no validation happens here.
                m_SplitterFunction = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property CreateMenu() As Boolean
        Get
            Try
                Return m_CreateMenue
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                m_CreateMenue = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message + vbNewLine + ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property


#End Region 'Properties

End Class
End Namespace
