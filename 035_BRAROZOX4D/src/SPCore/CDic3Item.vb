' Holds one recognised text value with its rectangle (Left, Right, Top, Bottom), sheet index,
' sheet side and an integer tag that marks whether it has been matched. Items are filled from, and
' written back to, the imported DRID Value object, or copied from another item. IsSameBB compares
' their position, and AddValuesBehind merges a neighbour by widening the rectangle and joining the
' texts. Every member catches any exception and rethrows it as an ApplicationException that keeps
' the original as its inner exception, so callers only need to handle that one type.
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn

Namespace SPCore
Friend Class CDic3Item
    Private m_Value As String
    ''' <summary>
    ''' Edge fields have no enforced order. AddValuesBehind treats the smaller Left/Top and the
    ''' larger Right/Bottom as the outer edges of a merged box.
    ''' </summary>
    Private m_iLeft, m_iRight, m_iBottom, m_iTop, m_iSheet, m_iSide As Integer
    ''' <summary>
    ''' The extra integer array is reached only through aBB. No constructor, copy, compare, merge or
    ''' Clear method reads or resets it, so it survives Clear and is not carried over by Assign or
    ''' the copy constructor.
    ''' </summary>
    Private m_aBB() As Integer
    ''' <summary>
    ''' The tag is 0 for unmatched. Match reads true only for exactly 1, while IsMatched reads true
    ''' for any value of 1 or more. So after Tag = 2, Match is False but IsMatched is True.
    ''' </summary>
    Private m_Tag As Integer

    Public Property Value() As String
        Get
            Try
                Return m_Value
            Catch ex As Exception
                ' An exception with no inner exception is rewrapped with its message alone. One
                ' that has an inner exception also gets its stack trace appended after a newline.
                ' In both cases the original becomes the InnerException. The same pattern repeats
                ' in every member below.
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As String)
            Try
                m_Value = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    Public Property Left() As Integer
        Get
            Try
                Return m_iLeft
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iLeft = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Right() As Integer
        Get
            Try
                Return m_iRight
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iRight = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Bottom() As Integer
        Get
            Try
                Return m_iBottom
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iBottom = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Top() As Integer
        Get
            Try
                Return m_iTop
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iTop = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Sheet() As Integer
        Get
            Try
                Return m_iSheet
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iSheet = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Side() As Integer
        Get
            Try
                Return m_iSide
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_iSide = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property aBB() As Integer()
        Get
            Try
                Return m_aBB
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer())
            Try
                m_aBB = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Property Match() As Boolean
        Get
            Try
                ' Only a tag of exactly 1 counts here. Use IsMatched when any positive tag should
                ' count as matched.
                If m_Tag = 1 Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                ' Setting Match overwrites any other tag value with 1 or 0, so a custom tag such
                ' as 2 is lost.
                If value = True Then
                    m_Tag = 1
                Else
                    m_Tag = 0
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Raw tag access with no range check. Values other than 0 and 1 are kept, but Match will
    ''' report them as not matched.
    ''' </summary>
    Public Property Tag() As Integer
        Get
            Try
                Return m_Tag
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                m_Tag = value
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New System.ApplicationException(ex.Message, ex)
                Else
                    Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Set
    End Property

    Public Sub Matched()
        Try
            ' A tag of 1 satisfies both Match and IsMatched.
            m_Tag = 1
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Function IsMatched() As Boolean
        Try
            ' Uses >= so that tags above 1 set through Tag also count as matched. Negative tags
            ' count as unmatched.
            If m_Tag >= 1 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Sub AssignFrom(ByVal oValue As Zendelor.AddIn.DRID.Value)
        Try
            ' Copies text, box, sheet index and side from the external value. The tag and the aBB
            ' array keep their current values, unlike the constructor taking the same type, which
            ' resets the tag. A Nothing argument fails on the first member access and surfaces as
            ' an ApplicationException.
            m_Value = oValue.Text
            m_iLeft = oValue.BoundingBox.Left
            m_iRight = oValue.BoundingBox.Right
            m_iTop = oValue.BoundingBox.Top
            m_iBottom = oValue.BoundingBox.Bottom
            m_iSheet = oValue.SheetIndex
            m_iSide = oValue.SheetSide
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub


    Public Sub Assign(ByVal oValue As CDic3Item)
        Try
            ' Copies the same six position fields and the text as the copy constructor does, but
            ' leaves this item's tag and aBB untouched. A matched item therefore stays matched
            ' after being overwritten.
            m_Value = oValue.Value
            m_iLeft = oValue.Left
            m_iRight = oValue.Right
            m_iTop = oValue.Top
            m_iBottom = oValue.Bottom
            m_iSheet = oValue.Sheet
            m_iSide = oValue.Side
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub


    Public Sub AssignTo(ByVal oValue As Zendelor.AddIn.DRID.Value)
        Try
            ' Fields are written one by one in this order. If a write fails part-way, the earlier
            ' ones are already on oValue when the ApplicationException is thrown. The tag is not
            ' written.
            oValue.Text = m_Value
            oValue.BoundingBox.Left = m_iLeft
            oValue.BoundingBox.Right = m_iRight
            oValue.BoundingBox.Top = m_iTop
            oValue.BoundingBox.Bottom = m_iBottom
            oValue.SheetIndex = m_iSheet

            oValue.SheetSide = m_iSide
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub


    Public Sub New()
        Try
            ' Value starts as an empty string rather than Nothing, and the tag at 0 means a new
            ' item is unmatched.
            m_Value = ""
            m_Tag = 0
            m_iLeft = 0
            m_iRight = 0
            m_iBottom = 0
            m_iTop = 0
            m_iSheet = 0
            m_iSide = 0
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub New(ByVal oValue As Zendelor.AddIn.DRID.Value)
        Try
            ' Same field mapping as AssignFrom, but the tag is also reset to 0, so a freshly built
            ' item is never matched.
            m_Value = oValue.Text
            m_iLeft = oValue.BoundingBox.Left
            m_iRight = oValue.BoundingBox.Right
            m_iTop = oValue.BoundingBox.Top
            m_iBottom = oValue.BoundingBox.Bottom
            m_iSheet = oValue.SheetIndex
            m_iSide = oValue.SheetSide
            m_Tag = 0
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Function IsSameBB(ByVal oValue As CDic3Item) As Boolean
        Try
            ' Compares the position only: the four edges plus sheet and side. Text and tag are
            ' ignored, so "A" and "B" at L=10, R=50, T=20, B=30 on the same sheet and side count
            ' as the same box. The And operator does not short-circuit, so all six comparisons are
            ' evaluated.
            If m_iLeft = oValue.Left And _
                m_iRight = oValue.Right And _
                    m_iTop = oValue.Top And _
                    m_iBottom = oValue.Bottom And _
                    m_iSheet = oValue.Sheet And _
                    m_iSide = oValue.Side _
                Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Function AddValuesBehind(ByVal oValue As CDic3Item, ByVal Delimiter As String) As Boolean
        Try
            ' Merging happens only on the same sheet and side. Otherwise the method returns False
            ' and leaves this item unchanged.
            If m_iSheet = oValue.Sheet And m_iSide = oValue.Side Then
                ' Example: this item is L=10, R=50, T=20, B=30 with text "A", and the other is
                ' L=60, R=90, T=15, B=25 with text "B". With delimiter " " the result is L=10,
                ' R=90, T=15, B=30 and text "A B". The other item is not modified, and the tag is
                ' unchanged.
                m_iLeft = Math.Min(m_iLeft, oValue.Left)
                m_iRight = Math.Max(m_iRight, oValue.Right)
                m_iTop = Math.Min(m_iTop, oValue.Top)
                m_iBottom = Math.Max(m_iBottom, oValue.Bottom)
                ' Text is always appended after the existing value, so the order of repeated calls
                ' sets the order of the joined text.
                m_Value = m_Value & Delimiter & oValue.Value
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    Public Sub New(ByVal oValue As CDic3Item)
        Try
            ' Copy constructor. It takes the text and position from the other item but starts
            ' unmatched, with tag 0, and without the other item's aBB array.
            m_Value = oValue.Value
            m_iLeft = oValue.Left
            m_iRight = oValue.Right
            m_iTop = oValue.Top
            m_iBottom = oValue.Bottom
            m_iSheet = oValue.Sheet
            m_iSide = oValue.Side
            m_Tag = 0
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub

    Public Sub Clear()
        Try
            ' Returns the item to the state the parameterless constructor gives, apart from aBB,
            ' which Clear leaves as it was.
            m_Value = ""
            m_iLeft = 0
            m_iRight = 0
            m_iTop = 0
            m_iBottom = 0
            m_iSheet = 0
            m_iSide = 0
            m_Tag = 0
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
End Class
End Namespace
