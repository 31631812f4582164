' Three data holders are defined here. CXBoostFuncRegionArgs is an EventArgs that receives a
' source field, a target field, a mode, two instruction strings, a comment, a user name, a
' SuperDoc, a RID result, two flags and a priority once through its Friend constructor, and then
' exposes them only through read-only properties. CDic3Item is a mutable record of a text value
' and its position: four box edges, a sheet index, a sheet side, plus an integer tag used as a
' match marker. It copies that data to and from DRID.Value and other items, and can merge another
' item on the same sheet and side into itself. CFrmREData holds four public strings, with a copy
' constructor.
Imports BRAROZO.X4D
Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID

Imports BRAROZO.ALRITO.CAT

Namespace Global.BRAROZO.ALRITO.SPAP

    ''' <summary>
    ''' Instances can only be built inside this assembly, because the constructor is Friend. After
    ''' construction no member changes any field, so every handler that receives the same instance
    ''' reads the same values.
    ''' </summary>
    <System.CLSCompliant(True)> _
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class CXBoostFuncRegionArgs
        Inherits System.EventArgs

        'Variables
        Private m_oRegion As DRID.Field
        Private m_oTargetRegion As DRID.Field
        ''' <summary>
        ''' The mode is stored as a plain Integer with no range check. Any value the caller passes
        ''' is handed on unchanged through Mode.
        ''' </summary>
        Private m_Mode As Integer
        Private m_Instruction As String
        Private m_SecondInstruction As String
        Private m_Comment As String
        Private m_LastUser As String
        Private m_oSuperDoc As SuperDoc
        Private m_oResult As DRID.RID
        Private m_ProjectExecution As Boolean
        Private m_OnCompleteExecution As Boolean
        ''' <summary>
        ''' This field is 0 whenever the caller leaves out the optional last constructor argument.
        ''' </summary>
        Private m_Prio As Integer

        'Functions

        'Konstruktor
        Friend Sub New(ByVal oSuperDoc As DCore.SuperDoc, ByVal oResult As DRID.RID, ByVal oRegion As DRID.Field, ByVal oTargetRegion As DRID.Field, ByVal Mode As Integer, ByVal Instruction As String, ByVal SecondInstruction As String, ByVal Comment As String, ByVal LastUser As String, ByVal ProjectExecution As Boolean, ByVal OnCompleteExecution As Boolean, Optional ByVal Prio As Integer = 0)
            ' None of the arguments is checked, so a Nothing field, document, result or string is
            ' stored as given and comes back as Nothing from its property.
            MyBase.New()

            m_oSuperDoc = oSuperDoc
            m_oResult = oResult

            m_oRegion = oRegion
            m_oTargetRegion = oTargetRegion
            m_Mode = Mode

            m_Instruction = Instruction
            m_SecondInstruction = SecondInstruction

            m_Comment = Comment

            m_LastUser = LastUser

            m_ProjectExecution = ProjectExecution
            m_OnCompleteExecution = OnCompleteExecution

            ' Prio is the only optional parameter, so callers may stop after OnCompleteExecution
            ' and get priority 0.
            m_Prio = Prio
        End Sub

        'Properties
        Public ReadOnly Property Region() As DRID.Field
            Get
                Return m_oRegion
            End Get
        End Property

        Public ReadOnly Property TargetRegion() As DRID.Field
            Get
                Return m_oTargetRegion
            End Get
        End Property

        Public ReadOnly Property Mode() As Integer
            Get
                Return m_Mode
            End Get
        End Property

        Public ReadOnly Property Instruction() As String
            Get
                Return m_Instruction
            End Get
        End Property

        Public ReadOnly Property SecondInstruction() As String
            Get
                Return m_SecondInstruction
            End Get
        End Property

        Public ReadOnly Property Comment() As String
            Get
                Return m_Comment
            End Get
        End Property

        Public ReadOnly Property LastUser() As String
            Get
                Return m_LastUser
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other properties, this name and the one for the result keep the o prefix of
        ''' the stored field, so callers write args.oSuperDoc and args.oResult.
        ''' </summary>
        Public ReadOnly Property oSuperDoc() As SuperDoc
            Get
                Return m_oSuperDoc
            End Get
        End Property

        Public ReadOnly Property oResult() As DRID.RID
            Get
                Return m_oResult
            End Get
        End Property

        Public ReadOnly Property ProjectExecution() As Boolean
            Get
                Return m_ProjectExecution
            End Get
        End Property

        Public ReadOnly Property OnCompleteExecution() As Boolean
            Get
                Return m_OnCompleteExecution
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 unless a priority was passed explicitly to the constructor.
        ''' </summary>
        Public ReadOnly Property Prio() As Integer
            Get
                Return m_Prio
            End Get
        End Property


    End Class


    ''' <summary>
    ''' Holds one text value, its box edges, a sheet index and side, and a tag. The tag is shared by
    ''' Match, Tag, Matched and IsMatched. The three constructors, Assign, AssignFrom, AssignTo and
    ''' Clear all move the same seven fields (text, four edges, sheet, side). None of them touches
    ''' the integer array behind aBB.
    ''' </summary>
    Friend Class CDic3Item
        ''' <summary>
        ''' The parameterless constructor and Clear set this to an empty string. The other
        ''' constructors copy it from their source, so it can be Nothing if the source text is
        ''' Nothing.
        ''' </summary>
        Private m_Value As String

        Public Property Value() As String
            Get
                ' Every member of this class wraps its body in the same handler. If the caught
                ' exception has no inner exception, it is rethrown as an ApplicationException with
                ' the same message. Otherwise the stack trace is appended to the message. In both
                ' cases the original exception is kept as the inner exception.
                Try
                    Return (m_Value)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As String)
                Try
                    m_Value = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property


        ''' <summary>
        ''' The edges are stored independently. Nothing here checks that Left is at most Right or
        ''' that Top is at most Bottom; only AddValuesBehind combines them, using Min and Max.
        ''' </summary>
        Private m_iLeft As Integer
        Public Property Left() As Integer
            Get
                Try
                    Return (m_iLeft)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_iLeft = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        Private m_iRight As Integer
        Public Property Right() As Integer
            Get
                Try
                    Return (m_iRight)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_iRight = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property


        Private m_iBottom As Integer
        Public Property Bottom() As Integer
            Get
                Try
                    Return (m_iBottom)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_iBottom = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        Private m_iTop As Integer
        Public Property Top() As Integer
            Get
                Try
                    Return (m_iTop)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_iTop = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' The sheet index and the side together decide whether AddValuesBehind merges two items.
        ''' Both must be equal; the edges play no part in that decision.
        ''' </summary>
        Private m_iSheet As Integer
        Public Property Sheet() As Integer
            Get
                Try
                    Return (m_iSheet)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_iSheet = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        Private m_iSide As Integer
        Public Property Side() As Integer
            Get
                Try
                    Return (m_iSide)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_iSide = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' No constructor, Assign, AssignFrom, AssignTo, Clear or IsSameBB reads or writes this
        ''' array. It stays Nothing until a caller sets aBB, and is returned as the same reference
        ''' that was set.
        ''' </summary>
        Private m_aBB() As Integer
        Public Property aBB() As Integer()
            Get
                Try
                    Return (m_aBB)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal value As Integer())
                Try
                    m_aBB = value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property



        ''' <summary>
        ''' This one integer backs both Match and Tag, but the two read it differently. Match is
        ''' True only when the tag is exactly 1, while IsMatched is True for any value of 1 or more.
        ''' For example, after Tag = 2, Match returns False and IsMatched returns True.
        ''' </summary>
        Private m_Tag As Integer
        Public Property Match() As Boolean
            Get
                Try
                    If m_Tag = 1 Then
                        Return (True)
                    Else
                        Return (False)
                    End If
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Boolean)
                Try
                    ' Setting Match overwrites any earlier tag with 1 or 0. A tag of 5 set through
                    ' Tag is lost after Match = True, which leaves it at 1.
                    If Value = True Then
                        m_Tag = 1
                    Else
                        m_Tag = 0
                    End If
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property

        ''' <summary>
        ''' Gives raw access to the tag, so values other than 0 and 1, including negative ones, can
        ''' be stored. A negative tag reads as not matched in both Match and IsMatched.
        ''' </summary>
        Public Property Tag() As Integer
            Get
                Try
                    Return (m_Tag)
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Get
            Set(ByVal Value As Integer)
                Try
                    m_Tag = Value
                Catch ex As Exception
                    If IsNothing(ex.InnerException) Then
                        Throw New ApplicationException(ex.Message, ex)
                    Else
                        Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                    End If
                End Try
            End Set
        End Property
        ''' <summary>
        ''' Always stores 1, even when the tag was larger. A tag of 3 becomes 1, and IsMatched stays
        ''' True.
        ''' </summary>
        Public Sub Matched()
            Try
                m_Tag = 1
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Uses &gt;= 1 rather than = 1, so it accepts every positive tag that Match would reject.
        ''' </summary>
        Public Function IsMatched() As Boolean
            Try
                If m_Tag >= 1 Then
                    Return (True)
                Else
                    Return (False)
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Reads BoundingBox from the source four times, once per edge, then reads the sheet index
        ''' and side. The tag is left unchanged, so an item keeps its match state when refilled this
        ''' way.
        ''' </summary>
        Public Sub AssignFrom(ByVal oValue As Zendelor.AddIn.DRID.Value)
            Try
                m_Value = oValue.Text
                m_iLeft = oValue.BoundingBox.Left
                m_iRight = oValue.BoundingBox.Right
                m_iTop = oValue.BoundingBox.Top
                m_iBottom = oValue.BoundingBox.Bottom
                m_iSheet = oValue.SheetIndex
                m_iSide = oValue.SheetSide
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Copies the same seven fields as AssignFrom, but from another item. Unlike the copy
        ''' constructor, it does not reset the tag, so the receiver's match state is kept.
        ''' </summary>
        Public Sub Assign(ByVal oValue As CDic3Item)
            Try
                m_Value = oValue.Value
                m_iLeft = oValue.Left
                m_iRight = oValue.Right
                m_iTop = oValue.Top
                m_iBottom = oValue.Bottom
                m_iSheet = oValue.Sheet
                m_iSide = oValue.Side
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Writes the seven fields back, each edge through the BoundingBox property of the target.
        ''' The tag has no counterpart here and is not written.
        ''' </summary>
        Public Sub AssignTo(ByVal oValue As Zendelor.AddIn.DRID.Value)
            Try
                oValue.Text = m_Value
                oValue.BoundingBox.Left = m_iLeft
                oValue.BoundingBox.Right = m_iRight
                oValue.BoundingBox.Top = m_iTop
                oValue.BoundingBox.Bottom = m_iBottom
                oValue.SheetIndex = m_iSheet
                oValue.SheetSide = m_iSide
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Starts an empty, unmatched item at sheet 0, side 0, with all edges 0. The array behind
        ''' aBB is not created and stays Nothing.
        ''' </summary>
        Public Sub New()
            Try
                m_Value = ""
                m_Tag = 0 ' Markierung, dass gefunden
                m_iLeft = 0
                m_iRight = 0
                m_iBottom = 0
                m_iTop = 0
                m_iSheet = 0
                m_iSide = 0
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Fills the item like AssignFrom and then marks it unmatched. A Nothing argument makes the
        ''' first member access fail, and the handler rethrows that as an ApplicationException.
        ''' </summary>
        Public Sub New(ByVal oValue As Zendelor.AddIn.DRID.Value)
            Try
                m_Value = oValue.Text
                m_iLeft = oValue.BoundingBox.Left
                m_iRight = oValue.BoundingBox.Right
                m_iTop = oValue.BoundingBox.Top
                m_iBottom = oValue.BoundingBox.Bottom
                m_iSheet = oValue.SheetIndex
                m_iSide = oValue.SheetSide
                m_Tag = 0 ' Markierung, dass gefunden
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Compares only the six position numbers; the text and the tag are ignored. Two items with
        ''' different text on the same sheet, side and box therefore count as the same. All six
        ''' comparisons are evaluated because And does not short-circuit.
        ''' </summary>
        Public Function IsSameBB(ByVal oValue As CDic3Item) As Boolean
            Try
                If m_iLeft = oValue.Left And m_iRight = oValue.Right And m_iTop = oValue.Top And m_iBottom = oValue.Bottom And _
                      m_iSheet = oValue.Sheet And m_iSide = oValue.Side Then
                    Return (True)
                Else
                    Return (False)
                End If
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' When the sheet and side match, the box grows to cover both items and the other text is
        ''' appended after the delimiter. Example: this item has Left 10, Right 50, Top 5, Bottom 20
        ''' and value "A"; the other has Left 40, Right 90, Top 2, Bottom 18 and value "B"; the
        ''' delimiter is ", ". The result is Left 10, Right 90, Top 2, Bottom 20 and value "A, B",
        ''' and the method returns True. When sheet or side differ, nothing changes and it returns
        ''' False. The tag is never touched.
        ''' </summary>
        Public Function AddValuesBehind(ByVal oValue As CDic3Item, ByVal Delimiter As String) As Boolean
            Try
                If m_iSheet = oValue.Sheet And m_iSide = oValue.Side Then ' gleiche Fundstelle...
                    ' Min is used for Left and Top and Max for Right and Bottom, so the box can
                    ' only stay the same size or grow. Merging the same item twice leaves the box
                    ' unchanged but appends its text a second time.
                    m_iLeft = Math.Min(m_iLeft, oValue.Left)
                    m_iRight = Math.Max(m_iRight, oValue.Right)
                    m_iTop = Math.Min(m_iTop, oValue.Top)
                    m_iBottom = Math.Max(m_iBottom, oValue.Bottom)
                    m_Value &= Delimiter & oValue.Value ' dann füge Wert dazu
                    Return (True)
                End If
                Return (False)
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Function

        ''' <summary>
        ''' Copies text and position from another item but always starts unmatched. A source with
        ''' tag 1 yields a copy with tag 0, and the aBB array is not copied.
        ''' </summary>
        Public Sub New(ByVal oValue As CDic3Item)
            Try
                m_Value = oValue.Value
                m_iLeft = oValue.Left
                m_iRight = oValue.Right
                m_iTop = oValue.Top
                m_iBottom = oValue.Bottom
                m_iSheet = oValue.Sheet
                m_iSide = oValue.Side
                m_Tag = 0 ' Markierung, dass gefunden
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Resets the same fields as the parameterless constructor. The aBB array keeps whatever
        ''' reference it had.
        ''' </summary>
        Public Sub Clear()
            Try
                m_Value = ""
                m_iLeft = 0
                m_iRight = 0
                m_iTop = 0
                m_iBottom = 0
                m_iSheet = 0
                m_iSide = 0

                m_Tag = 0 ' Markierung, dass nicht gefunden
            Catch ex As Exception
                If IsNothing(ex.InnerException) Then
                    Throw New ApplicationException(ex.Message, ex)
                Else
                    Throw New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
                End If
            End Try
        End Sub
    End Class


    ''' <summary>
    ''' Holds four strings in public fields with no properties or checks, so any code that can see
    ''' an instance can change any field at any time.
    ''' </summary>
    <System.CLSCompliant(True)> _
    Class CFrmREData
        Public FrmValueRE1, FrmValueRE2, FrmValueComment, FrmValueContent As String

        ''' <summary>
        ''' Starts all four strings empty rather than Nothing.
        ''' </summary>
        Public Sub New()
            FrmValueRE1 = ""
            FrmValueRE2 = ""
            FrmValueComment = ""
            FrmValueContent = ""
        End Sub

        ''' <summary>
        ''' Copies the four strings from another instance. Any exception is caught and discarded, so
        ''' a Nothing argument leaves all four fields at Nothing instead of the empty strings that
        ''' the parameterless constructor sets.
        ''' </summary>
        Public Sub New(ByVal FromValues As CFrmREData)
            Try
                FrmValueRE1 = FromValues.FrmValueRE1
                FrmValueRE2 = FromValues.FrmValueRE2
                FrmValueComment = FromValues.FrmValueComment
                FrmValueContent = FromValues.FrmValueContent
            Catch ex As Exception

            End Try
        End Sub

    End Class



End Namespace
