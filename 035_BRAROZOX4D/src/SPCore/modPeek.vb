Imports Zendelor.AddIn
Imports Zendelor.AddIn.DCore
Imports Zendelor.AddIn.DRID
Imports Zendelor.AddIn.DCID
Imports Zendelor.AddIn.DContext

Namespace SPCore
''' <summary>
''' Groups region helpers used to peek at a rectangle of a sheet and reduce the regions found there
''' to one ordered, joined field value.
''' </summary>
Module modPeek

    ''' <summary>
    ''' Returns Nothing when PeekArea finds no field. Otherwise it returns that field, which may
    ''' have been changed in place by FilterRegions. Any exception is logged as an error and
    ''' rethrown wrapped in an ApplicationException.
    ''' </summary>
    Friend Function BoosterPeekFields(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal ContextEngine As Zendelor.AddIn.DContext.Context, _
                ByVal ObjectFactory As Zendelor.AddIn.ObjectFactory, _
                ByVal SuperDoc As Zendelor.AddIn.DCore.SuperDoc, _
                ByVal SheetIndex As Integer, _
                ByVal ft As Zendelor.AddIn.DCID.ERegionType, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, _
                ByVal separator As String, _
                ByVal bOnlyConnectedSegments As Boolean, _
                Optional ByVal ConcatAlternatviesToStrings As Boolean = False, _
                Optional ByVal RegionNegativListInAlternatives As Zendelor.AddIn.DRID.Field = Nothing) As Zendelor.AddIn.DRID.Field
        '-
        ' Description: peek fields
        '-
        Dim oField As Zendelor.AddIn.DRID.Field = Nothing
        Dim oRetField As Zendelor.AddIn.DRID.Field = Nothing
        Try
            Dim oRid As Zendelor.AddIn.DRID.RID = ObjectFactory.CreateRID

            ' A throwaway rectangle region is created in a fresh RID only so that its bounding box
            ' can carry the peek window into PeekArea.
            Dim oRecPeekWindow As Zendelor.AddIn.DRID.Field = oRid.Regions.Create("Rec", Zendelor.AddIn.DRID.ERegionType.RT_RECTANGLE).ToField

            Dim oRectPeek As Zendelor.AddIn.DRID.Rect = oRecPeekWindow.BoundingBox

            ' The caller's corners are written as given: y1/y2 become top/bottom and x1/x2 become
            ' left/right, with no swapping if they are reversed.
            oRectPeek.Top = y1
            oRectPeek.Bottom = y2
            oRectPeek.Left = x1
            oRectPeek.Right = x2

            oRectPeek = Nothing
            ' PeekArea receives the bounding box read again from the region, not the oRectPeek
            ' variable that was cleared just above.
            oField = ContextEngine.PeekArea(SuperDoc, SheetIndex, oRecPeekWindow.BoundingBox, 1, ft, Zendelor.AddIn.DContext.EPEEKAREAFLAG.PA_PEEK_MULTIPLE_REGIONS)
            If (Not IsNothing(oField)) Then
                ' FilterRegions runs only when at least one of its three options would change the
                ' result. With all options off, the raw PeekArea field is returned untouched.
                If (bOnlyConnectedSegments = True) Or (ConcatAlternatviesToStrings = True) Or (Not RegionNegativListInAlternatives Is Nothing) Then
                    FilterRegions(App, ObjectFactory, oField, ft, separator, bOnlyConnectedSegments, ConcatAlternatviesToStrings, RegionNegativListInAlternatives)
                End If
            End If
        Catch ex As Exception
            ' Inside a Catch block VB fills Err from the caught exception, so the hex number,
            ' source and description in the log describe ex.
            log_error(App, "PeekFields", "Error #" & Hex(Err.Number) & " in " & Err.Source & " - " & Err.Description)
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                ' When the exception already wraps another one, the stack trace is appended to the
                ' new message so it survives the extra wrapping.
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
        ' Reached only when nothing was thrown, so the success message is never logged after an
        ' error.
        log_debug(App, "PeekFields", "Done successful")
        If (Not oField Is Nothing) Then
            oRetField = oField
        End If
        Return oRetField
    End Function


    ''' <summary>
    ''' Filters, orders and joins oField's alternatives in place. It removes any alternative lying
    ''' inside a negative-list region, then repeatedly picks the top-left remaining one. Each picked
    ''' value is appended to Value.Text with the separator. Neighbouring picks are merged into
    ''' groups in col_left, and with ConcatAlternativesToStrings those groups replace the
    ''' alternatives.
    ''' </summary>
    Friend Sub FilterRegions(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal ObjectFactory As Zendelor.AddIn.ObjectFactory, _
                ByVal oField As Zendelor.AddIn.DRID.Field, ByVal ft As Zendelor.AddIn.DCID.ERegionType, ByVal separator As String, _
                ByVal bOnlyConnectedSegments As Boolean, ByVal ConcatAlternativesToStrings As Boolean, _
                Optional ByVal RegionNegativListInAlternatives As DRID.Field = Nothing)
        '-
        ' Description: Entfernt die unerwünschte Recs
        '-
        Try
            ' With no alternatives there is nothing to order, so the field keeps its text and box.
            If oField.Alternatives.Count = 0 Then Return
            ' Holds the linkedlist key of the item chosen in the current round, so it can be
            ' removed after being used.
            Dim index = 0
            Dim isInRow = False
            ' lastRight and lastBottom belong to the first item of the current group. They change
            ' only when a new group starts, never on a merge.
            Dim lastRight As Integer = 0
            Dim left As Integer = oField.BoundingBox.Left
            Dim right As Integer = oField.BoundingBox.Right
            Dim top As Integer = oField.BoundingBox.Top
            Dim bottom As Integer = oField.BoundingBox.Bottom
            ' Holds one entry per group, keyed 1..n in the order the groups were started. The keys
            ' are contiguous because entries are only ever added with Count + 1.
            Dim col_left As New Dictionary(Of Integer, CDic3Item)

            Dim ooRID As Zendelor.AddIn.DRID.RID = ObjectFactory.CreateRID
            Dim oRec As CDic3Item = Nothing

            Dim iterator As Integer = 0
            ' Holds the kept alternatives keyed 1..n in their original order, and shrinks by one
            ' entry per round of the loop below.
            Dim linkedlist As New Dictionary(Of Integer, CDic3Item)
            Dim oID As Zendelor.AddIn.DRID.Value
            Dim addme As Boolean
            Dim i As Integer
            For Each oID In oField.Alternatives
                addme = True
                'Aufgrund des Negativlisten-Mechanismus würde die Methode "IsR2InR1" eigentlich genügen.
                'Die andere Methoden verhindern somit keine weiteren Filter. Die gleiche Implementierung
                'wurde beibehalten, obwohl eine Description vorhanden ist.
                Try
                    ' The negative-list test is wrapped in its own Try. If it throws, the error is
                    ' swallowed and the alternative is kept unless it was already matched.
                    If Not RegionNegativListInAlternatives Is Nothing Then
                        If RegionNegativListInAlternatives.Alternatives.Count > 0 Then
                            For i = 0 To RegionNegativListInAlternatives.Alternatives.Count - 1
                                ' The alternative is dropped when it lies within a negative region
                                ' widened by 6 on every side. For example, a negative box spanning
                                ' 100..200 excludes an alternative spanning 95..205, because 100
                                ' <= 95+6 and 200 >= 205-6.
                                If IsR2InR1(RegionNegativListInAlternatives.Alternatives.Item(i), oID, 6) Then
                                    addme = False
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                End Try
                If addme = True Then
                    Dim newitem As New CDic3Item
                    newitem.AssignFrom(oID)
                    ' iterator records the key of the best candidate so far, so that exactly that
                    ' entry can be removed once the scan ends.
                    linkedlist.Add(linkedlist.Count + 1, newitem)
                    If oRec Is Nothing Then
                        oRec = newitem
                        iterator = linkedlist.Count
                    End If
                    ' This is a single pass toward the top-left item. A candidate replaces the
                    ' current best when it overlaps it vertically and starts further left, or when
                    ' it lies wholly above it. On the first item both tests compare it with itself
                    ' and fail.
                    If IsSameLineAndLeft(oRec, newitem, 0.1) Then
                        oRec = newitem
                        iterator = linkedlist.Count
                    ElseIf IsAbove(oRec, newitem, 0.1) Then
                        oRec = newitem
                        iterator = linkedlist.Count
                    End If
                End If
            Next
            ' The message is empty and is written only in debug mode, via LogMessage.
            LogMessage(App, "FilterRegions", "")

            ' When every alternative was filtered out, the field's text, alternatives and box are
            ' all cleared, so callers see an empty field rather than the raw peek result.
            If linkedlist.Count = 0 Then
                oField.Value.Text = ""
                oField.Alternatives.Clear()
                oField.BoundingBox.Clear()
                Return
            End If
            ' The first chosen item seeds the joined text. Every later item is appended after a
            ' separator.
            Dim str As String = oRec.Value

            Dim newrec As New CDic3Item

            ' newrec is the group currently being built. It starts as a copy of the first item and
            ' is stored in col_left under key 1.
            newrec.Assign(oRec)
            col_left.Add(1, newrec)
            lastRight = oRec.Right
            Dim lastBottom As Integer = oRec.Bottom
            ' tmp_height is the allowed horizontal gap, taken as ten times the average character
            ' width of the first item. For example, a width of 60 and a six-character value give
            ' 60/6*10 = 100. When the value is empty, it stays at 7.
            Dim tmp_height As Integer = 7
            Dim left_c As Integer = oRec.Left
            Dim right_c As Integer = oRec.Right
            Dim top_c As Integer = oRec.Top
            Dim bottom_c As Integer = oRec.Bottom
            If Len(oRec.Value) > 0 Then
                ' CType rounds the Double to the nearest Integer here; it does not truncate.
                tmp_height = CType((right_c - left_c) / Len(oRec.Value) * 10, Integer)
            End If
            ' Removes the already-used first item, so the loop below only ever sees items that
            ' have not yet been placed.
            linkedlist.Remove(iterator)
            If linkedlist.Count > 0 Then
                ' Each round takes any remaining entry as a seed, then scans all remaining entries
                ' with the same top-left rule as the first pass.
                While linkedlist.Count > 0
                    For Each ii In linkedlist.Keys
                        oRec = linkedlist.Item(ii)
                        index = ii
                        Exit For
                    Next
                    For Each ii In linkedlist.Keys
                        Dim newrec2 As CDic3Item = linkedlist.Item(ii)
                        If IsSameLineAndLeft(oRec, newrec2, 0.1) Then
                            oRec = newrec2
                            index = ii
                        ElseIf IsAbove(oRec, newrec2, 0.1) Then
                            oRec = newrec2
                            index = ii
                        End If
                    Next

                    ' In connected mode an item is skipped when its left edge lies more than
                    ' tmp_height to the right of the accepted area. For example, with right_c =
                    ' 200 and tmp_height = 100, an item at Left = 320 is skipped, while any item
                    ' starting at or before 200 is always accepted.
                    If bOnlyConnectedSegments = True Then
                        'add_recs
                        Dim add_recs As Boolean = True
                        If oRec.Left > right_c Then
                            If oRec.Left - right_c > tmp_height Then
                                add_recs = False
                            End If
                        End If

                        If add_recs = True Then
                            'colect alternativ patterns
                            left_c = Math.Min(left_c, oRec.Left)
                            right_c = Math.Max(right_c, oRec.Right)
                            top_c = Math.Min(top_c, oRec.Top)
                            bottom_c = Math.Max(bottom_c, oRec.Bottom)
                            str = str & separator & oRec.Value

                            ' The item is merged into the current group only if it starts strictly
                            ' right of the group's first item and its top is not below that item's
                            ' bottom. An item starting at or left of lastRight, or lower down,
                            ' opens a new group.
                            If lastRight < oRec.Left Then
                                isInRow = False
                                If lastBottom < oRec.Top Then
                                    isInRow = True
                                End If
                            Else
                                isInRow = True
                            End If
                            If isInRow = False Then
                                ' On a merge, the group's value gains the separator and the item's
                                ' value, and its box is widened by the third AddRecToRec1
                                ' overload.
                                newrec.Value = newrec.Value & separator & oRec.Value
                                AddRecToRec1(newrec, oRec)
                            Else
                                lastRight = oRec.Right
                                lastBottom = oRec.Bottom
                                newrec = New CDic3Item
                                newrec.Assign(oRec)
                                ' A new group becomes the merge target, and its own edges become
                                ' the reference for the following items.
                                col_left.Add(col_left.Count + 1, newrec)
                            End If
                        End If
                    Else
                        'Beide Segmente immer einfügen
                        str = str & separator & oRec.Value
                        ' Unlike the connected branch, this test uses <=. An item starting exactly
                        ' at lastRight, such as Left = 150 with lastRight = 150, merges here but
                        ' would open a new group in connected mode.
                        If lastRight <= oRec.Left Then
                            isInRow = False
                            If lastBottom < oRec.Top Then
                                isInRow = True
                            End If
                        Else
                            isInRow = True
                        End If
                        If isInRow = False Then
                            newrec.Value = newrec.Value & separator & oRec.Value
                            AddRecToRec1(newrec, oRec)
                        Else
                            lastRight = oRec.Right
                            lastBottom = oRec.Bottom
                            newrec = New CDic3Item
                            newrec.Assign(oRec)
                            col_left.Add(col_left.Count + 1, newrec)
                        End If
                    End If

                    ' The chosen item is removed even when the gap test skipped it. This
                    ' guarantees the loop shrinks every round and ends.
                    linkedlist.Remove(index)
                End While
            End If

            If bOnlyConnectedSegments = True Then
                ' The field's box is replaced only in connected mode. Otherwise it keeps the box
                ' returned by the peek.
                oField.BoundingBox.SetCoordinates(left_c, top_c, right_c, bottom_c)
            End If

            ' Date and number fields pass the whole joined string, separators included, through
            ' App.Utilities.FormatField. Other types keep the raw joined text.
            If ft = Zendelor.AddIn.DCID.ERegionType.RT_DATE Then  'datum
                Dim formatValue As String = str
                If (Not IsNothing(formatValue)) Then str = App.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.RT_DATE, formatValue, Zendelor.AddIn.DCore.EFormatFieldFlag.FFF_NONE, Nothing)
            ElseIf ft = Zendelor.AddIn.DCID.ERegionType.RT_NUMBER Then    'number
                Dim formatValue As String = str
                If (Not IsNothing(formatValue)) Then str = App.Utilities.FormatField(Zendelor.AddIn.DCID.ERegionType.RT_NUMBER, formatValue, Zendelor.AddIn.DCore.EFormatFieldFlag.FFF_NONE, Nothing)
            End If
            oField.Value.Text = str

            ' The alternatives are rebuilt from the groups in key order 1..Count, so each merged
            ' group becomes one alternative carrying its combined value and box.
            If ConcatAlternativesToStrings = True Then
                oField.Alternatives.Clear()
                For i = 1 To col_left.Count
                    oRec = col_left.Item(i)
                    Dim _oField As Zendelor.AddIn.DRID.Value = oField.Alternatives.Create()
                    oRec.AssignTo(_oField)
                Next
            End If
        Catch ex As Exception
            ' Unlike BoosterPeekFields, this Catch does not log. It only wraps and rethrows,
            ' leaving logging to the caller.
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Is second region left and in the same line as first region. The second region should not overlap the first one.
    ''' </summary>
    ''' <param name="rg1"></param>
    ''' <param name="rg2"></param>
    ''' <param name="tolerance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsSameLineAndLeft(ByVal rg1 As Zendelor.AddIn.DRID.Value, ByVal rg2 As Zendelor.AddIn.DRID.Value, ByVal tolerance As Double) As Boolean
        Try
            ' Boxes that merely touch, such as a top of 30 against a bottom of 30, count as
            ' sharing a line, because both comparisons are strict.
            If (rg1.BoundingBox.Top > rg2.BoundingBox.Bottom) Or (rg1.BoundingBox.Bottom < rg2.BoundingBox.Top) Then
                Return False
            End If
            ' Equal left edges return False, so a candidate starting in the same column never
            ' replaces the current best.
            If (rg1.BoundingBox.Left > rg2.BoundingBox.Left) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Is second region left and in the same line as first region. The second region should not overlap the first one.
    ''' </summary>
    ''' <param name="rg1"></param>
    ''' <param name="rg2"></param>
    ''' <param name="tolerance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsSameLineAndLeft(ByVal rg1 As CDic3Item, ByVal rg2 As CDic3Item, ByVal tolerance As Double) As Boolean
        Try
            ' Same test as the Value overload, reading the edges stored directly on CDic3Item
            ' instead of a BoundingBox.
            If (rg1.Top > rg2.Bottom) Or (rg1.Bottom < rg2.Top) Then
                Return False
            End If
            If (rg1.Left > rg2.Left) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Is second region above first region.
    ''' </summary>
    ''' <param name="rg1"></param>
    ''' <param name="rg2"></param>
    ''' <param name="tolerance"></param>
    ''' <returns></returns>
    Private Function IsAbove(ByVal rg1 As Zendelor.AddIn.DRID.Value, ByVal rg2 As Zendelor.AddIn.DRID.Value, ByVal tolerance As Double) As Boolean
        Try
            ' Strict comparison: a box whose bottom equals rg1's top is not above. Such touching
            ' boxes fall through to the same-line test instead.
            If (rg1.BoundingBox.Top > rg2.BoundingBox.Bottom) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Is second region above first region.
    ''' </summary>
    ''' <param name="rg1"></param>
    ''' <param name="rg2"></param>
    ''' <param name="tolerance"></param>
    ''' <returns></returns>
    Private Function IsAbove(ByVal rg1 As CDic3Item, ByVal rg2 As CDic3Item, ByVal tolerance As Double) As Boolean
        Try
            ' CDic3Item counterpart of the Value overload, using the same strict edge comparison.
            If (rg1.Top > rg2.Bottom) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True when rg2 fits inside rg1 widened by tolerance on all four sides. Regions on
    ''' different sheets never match.
    ''' </summary>
    Private Function IsR2InR1(ByVal rg1 As Zendelor.AddIn.DRID.Value, ByVal rg2 As Zendelor.AddIn.DRID.Value, _
        ByVal tolerance As Integer) As Boolean
        '--------------------------------------------------------------------------------------
        ' Description: Checks the overlap of two regions.
        '              Tolerance is the tolerance in points that is allowed to make rg2 smaller
        ' Return(s): True or False
        '--------------------------------------------------------------------------------------
        Try
            Dim ret As Boolean = False
            If rg1.SheetIndex <> rg2.SheetIndex Then
                Return ret
            End If
            If rg1.BoundingBox.Left <= rg2.BoundingBox.Left + tolerance And _
               rg1.BoundingBox.Top <= rg2.BoundingBox.Top + tolerance And _
               rg1.BoundingBox.Right >= rg2.BoundingBox.Right - tolerance And _
               rg1.BoundingBox.Bottom >= rg2.BoundingBox.Bottom - tolerance Then
                Return True
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Function
 
    ''' <summary>
    ''' CDic3Item overload of the containment test, comparing the Sheet property instead of
    ''' SheetIndex.
    ''' </summary>
    Private Function IsR2InR1(ByVal rg1 As CDic3Item, ByVal rg2 As CDic3Item, _
        ByVal tolerance As Integer) As Boolean
        '--------------------------------------------------------------------------------------
        ' Description: Checks the overlap of two regions.
        '              Tolerance is the tolerance in points that is allowed to make rg2 smaller
        ' Return(s): True or False
        '--------------------------------------------------------------------------------------
        Try
            Dim ret As Boolean = False
            If rg1.Sheet <> rg2.Sheet Then
                Return ret
            End If
            If rg1.Left <= rg2.Left + tolerance And _
               rg1.Top <= rg2.Top + tolerance And _
               rg1.Right >= rg2.Right - tolerance And _
               rg1.Bottom >= rg2.Bottom - tolerance Then
                Return True
            End If
            Return False
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Function

    ''' <summary>
    ''' Extend rect r1 with the values of rect r2.
    ''' </summary>
    ''' <param name="r1"></param>
    ''' <param name="r2"></param>
    ''' <remarks></remarks>
    Private Sub AddRecToRec1(ByVal r1 As Zendelor.AddIn.DRID.Rect, ByVal r2 As Zendelor.AddIn.DRID.Rect)
        '--------------------------------------------------------------------------------------
        ' Description: Extend rect r1 with the values of rect r2.
        '--------------------------------------------------------------------------------------
        Try
            ' Turns r1 into the union of both boxes, assuming Top is the smaller edge value. r1 is
            ' changed in place, and r2 is only read.
            r1.Bottom = Math.Max(r1.Bottom, r2.Bottom)
            r1.Top = Math.Min(r1.Top, r2.Top)
            r1.Left = Math.Min(r1.Left, r2.Left)
            r1.Right = Math.Max(r1.Right, r2.Right)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Extend rect r1 with the values of rect r2.
    ''' </summary>
    ''' <param name="r1"></param>
    ''' <param name="r2"></param>
    ''' <remarks></remarks>
    Private Sub AddRecToRec1(ByVal r1 As Zendelor.AddIn.DRID.Rect, ByVal r2 As CDic3Item)
        '--------------------------------------------------------------------------------------
        ' Description: Extend rect r1 with the values of rect r2.
        '--------------------------------------------------------------------------------------
        Try
            ' Mixed overload: widens a Rect from a CDic3Item's edges with the same min/max rule.
            r1.Bottom = Math.Max(r1.Bottom, r2.Bottom)
            r1.Top = Math.Min(r1.Top, r2.Top)
            r1.Left = Math.Min(r1.Left, r2.Left)
            r1.Right = Math.Max(r1.Right, r2.Right)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Extend rect r1 with the values of rect r2.
    ''' </summary>
    ''' <param name="r1"></param>
    ''' <param name="r2"></param>
    ''' <remarks></remarks>
    Private Sub AddRecToRec1(ByVal r1 As CDic3Item, ByVal r2 As CDic3Item)
        '--------------------------------------------------------------------------------------
        ' Description: Extend rect r1 with the values of rect r2.
        '--------------------------------------------------------------------------------------
        Try
            ' This is the overload FilterRegions uses when merging an item into its current group.
            r1.Bottom = Math.Max(r1.Bottom, r2.Bottom)
            r1.Top = Math.Min(r1.Top, r2.Top)
            r1.Left = Math.Min(r1.Left, r2.Left)
            r1.Right = Math.Max(r1.Right, r2.Right)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw (New ApplicationException(ex.Message, ex))
            Else
                Throw (New ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex))
            End If
        End Try
    End Sub

#Region "Debug"
    Private Sub LogMessage(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal fname As String, ByVal msg As String, Optional ByVal LogItEveryTime As Boolean = False, Optional ByVal LogType As ELogMsgCategory = ELogMsgCategory.LMC_ADDIN_DEBUG)
        ' Writes only when debug mode is on in modBooster, unless LogItEveryTime forces it.
        If (modBooster.BoosterDebugModus = True) Or (LogItEveryTime = True) Then
            App.LogMessage(ELogMsgSource.LMS_ADDIN, LogType, "SPCore", fname, msg, Nothing)
        End If
    End Sub
#End Region

#Region "Log"
    Private Sub log_error(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal FunctionName As String, ByVal msg As String)
        ' Always written, in the add-in error category.
        App.LogMessage(ELogMsgSource.LMS_ADDIN, ELogMsgCategory.LMC_ADDIN_ERROR, "SPCore", FunctionName, msg, Nothing)
    End Sub
    Private Sub log_debug(ByVal App As Zendelor.AddIn.DCore.Controller, ByVal FunctionName As String, ByVal msg As String)
        ' Writes at debug category on every call, without checking the debug-mode flag that
        ' LogMessage checks.
        App.LogMessage(ELogMsgSource.LMS_ADDIN, ELogMsgCategory.LMC_ADDIN_DEBUG, "SPCore", FunctionName, msg, Nothing)
    End Sub
#End Region

End Module
End Namespace
