' Reads the recognised regions of one region type inside a rectangle on a sheet and can reduce
' them to a single value built in reading order. BoosterPeekFields turns the coordinates into a
' rectangle region and asks gContextEngine.PeekArea for the matching field. It hands that field to
' FilterRegions only when at least one filtering option is requested. FilterRegions drops
' alternatives that lie inside excluded regions, picks the remaining ones top to bottom and left
' to right, and joins their values with the separator into segments. It writes the text, the box
' and optionally new alternatives back into the same field object. The private overloads compare
' and merge boxes for both Rid.Value and CDic3Item, and every level rewraps errors as
' ApplicationException.
Imports Zendelor.Scripting
Imports Zendelor.ObjectX4
Imports Zendelor.Scripting.Interop
Imports Zendelor.AddIn
Imports Core = Zendelor.AddIn.DCore
Imports Cid = Zendelor.AddIn.DCID
Imports Rid = Zendelor.AddIn.DRID
Imports DGraph2 = Zendelor.AddIn.LibDGraph2
Imports DRevDoc = Zendelor.AddIn.RevDoc
Imports DGraph = Zendelor.AddIn.DGraph
Imports X4D.SPV

Namespace SPAP
''' <summary>
''' The module declares no fields, so each call works only on its arguments and on the shared
''' gContextEngine, DXBooster and modBooster objects.
''' </summary>
Friend Module modPeek

    'Find all Alternatives intersecting the bounding box and provide one field with those values
    Public Function BoosterPeekFields(ByVal SuperDoc As Core.SuperDoc, ByVal SheetIndex As Integer, ByVal ft As Cid.ERegionType, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal separator As String, ByVal bOnlyConnectedSegments As Boolean, Optional ByVal ConcatAlternatviesToStrings As Boolean = False, Optional ByVal RegionNegativListInAlternatives As Rid.Field = Nothing) As Rid.Field
        ' x1/y1 become the left/top edges and x2/y2 the right/bottom edges, and the order of the
        ' pairs is not checked. The result is Nothing when PeekArea returns Nothing. Otherwise it
        ' is the peeked field itself, which FilterRegions may have rewritten in place.
        Dim oFld As Rid.Field = Nothing
        Dim oFlds As Rid.Field = Nothing
        Try
            ' The temporary RID exists only to own the rectangle region that carries the search
            ' box.
            Dim r As Rid.RID = DXBooster.ObjectFactory.CreateRID()
            Dim oRec As Rid.Field = r.Regions.Create("Rec", Rid.ERegionType.REGION_TYPE_RECT).ToField
            Dim rct As Rid.Rect = oRec.BoundingBox
            rct.Top = y1
            rct.Bottom = y2
            rct.Left = x1
            rct.Right = x2
            ' Clearing rct drops only the local reference, because PeekArea reads the box again
            ' through oRec.BoundingBox.
            rct = Nothing
            oFld = gContextEngine.PeekArea(SuperDoc, SheetIndex, oRec.BoundingBox, 1, ft, Core.ELinkActionType.LinkActionTypeSelectedContext)
            ' With bOnlyConnectedSegments False, ConcatAlternatviesToStrings False and no
            ' exclusion list, FilterRegions is skipped and the field is returned exactly as
            ' PeekArea produced it.
            If (Not IsNothing(oFld) AndAlso ((bOnlyConnectedSegments) Or ConcatAlternatviesToStrings Or (Not RegionNegativListInAlternatives Is Nothing))) Then FilterRegions(oFld, ft, separator, bOnlyConnectedSegments, ConcatAlternatviesToStrings, RegionNegativListInAlternatives)
        Catch ex As Exception
            Dim strMessage As String
            ' The message comes from the VB Err object, which the runtime fills from the caught
            ' exception.
            strMessage = "Error #" & Hex(Err.Number) & " in " & Err.Source & " - " & Err.Description
            log_error("PeekFields", strMessage)
            ' When the caught error already carries an inner exception, its stack trace is
            ' appended to the new message so it survives the extra wrapping.
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
        log_debug("PeekFields", "Done successful")
        If (Not oFld Is Nothing) Then oFlds = oFld
        Return oFlds
    End Function

    ''' <summary>
    ''' Rewrites oField in place. Its Value.Text becomes the joined values of the kept alternatives,
    ''' its box is replaced only in connected mode, and its alternatives are replaced by the merged
    ''' segments only when ConcatAlternativesToStrings is set.
    ''' </summary>
    Public Sub FilterRegions(ByVal oField As Rid.Field, ByVal ft As Cid.ERegionType, ByVal separator As String, ByVal bOnlyConnectedSegments As Boolean, ByVal ConcatAlternativesToStrings As Boolean, Optional ByVal RegionNegativListInAlternatives As Rid.Field = Nothing)
        Try
            ' A field with no alternative is returned unchanged. No exclusion, joining or
            ' formatting applies to it.
            If (oField.Alternatives.Count = 0) Then Exit Sub
            ' Holds the dictionary key of the item picked in each pass of the main loop, so that
            ' exactly that item can be removed afterwards.
            Dim iLastSelectedIndexOfMainValue As Integer = 0
            Dim bBreak As Boolean = False
            Dim iLastRightOfMainValue As Integer = 0
            Dim iFldLeft As Integer = oField.BoundingBox.Left
            Dim iFldRight As Integer = oField.BoundingBox.Right
            Dim iFldTop As Integer = oField.BoundingBox.Top
            Dim iFldBottom As Integer = oField.BoundingBox.Bottom
            ' Despite its name, rgRightTopSite ends up as the topmost kept item, with ties on one
            ' line going to the leftmost, which is the first item in reading order.
            Dim rgRightTopSite As CDic3Item = Nothing
            Dim iLastSelectedIndex As Integer = 0
            Dim dicMain As New Generic.Dictionary(Of Integer, CDic3Item) 'dictionary for main segments
            Dim oRid As Rid.RID = DXBooster.ObjectFactory.CreateRID()
            Dim dicTemp As New Generic.Dictionary(Of Integer, CDic3Item)
            ' An alternative is excluded when any region in RegionNegativListInAlternatives
            ' contains it, on the same sheet and with 6 units of slack per edge.
            For Each v As Rid.Value In oField.Alternatives
                Dim bInsert As Boolean = True
                Try
                    If (Not RegionNegativListInAlternatives Is Nothing AndAlso RegionNegativListInAlternatives.Alternatives.Count > 0) Then
                        For i As Integer = 0 To RegionNegativListInAlternatives.Alternatives.Count - 1
                            If (IsR2InR1(RegionNegativListInAlternatives.Alternatives(i), v, 6) = True) Then bInsert = False : Exit For
                        Next
                    End If
                Catch ex As Exception
                End Try
                If bInsert Then
                    Dim tempitem As New CDic3Item
                    tempitem.AssignFrom(v)
                    ' Kept items get keys 1, 2, 3, … in the order the field lists them, and
                    ' dicTemp.Count at that moment is the new item's key.
                    dicTemp.Add(dicTemp.Count + 1, tempitem)
                    ' The first kept item seeds the search, and comparing it with itself below
                    ' yields False in both tests.
                    If (rgRightTopSite Is Nothing) Then 'default value
                        rgRightTopSite = tempitem
                        iLastSelectedIndex = dicTemp.Count
                    End If
                    ' A new item replaces the current pick when it overlaps it vertically and
                    ' starts further left, or when it lies wholly above it. Example: a pick at
                    ' Left 50 and Top 40, then an item at Left 20 on the same rows wins, then an
                    ' item with Bottom 30 wins.
                    If (IsSameLineAndLeft(rgRightTopSite, tempitem, 0.1) = True) Then
                        rgRightTopSite = tempitem
                        iLastSelectedIndex = dicTemp.Count
                    ElseIf (IsAbove(rgRightTopSite, tempitem, 0.1) = True) Then
                        rgRightTopSite = tempitem
                        iLastSelectedIndex = dicTemp.Count
                    End If
                End If
            Next

            LogMessage("FilterRegions", "", False, Core.ELogMsgCategory.LogMsgCategoryDebug)

            ' If every alternative was excluded, the field is emptied completely rather than left
            ' holding stale values.
            If (dicTemp.Count = 0) Then
                oField.Value.Text = ""
                oField.Alternatives.Clear()
                oField.BoundingBox.Clear()
                Exit Sub
            End If
            Dim strMainValue As String = rgRightTopSite.Value
            Dim oSegment As New CDic3Item
            oSegment.Assign(rgRightTopSite)
            dicMain.Add(1, oSegment)
            ' These edges belong to the item that opened the current segment. They are reset only
            ' when a new segment starts, not when items are appended to it.
            iLastRightOfMainValue = rgRightTopSite.Right
            Dim iLastBottomOfMainValue As Integer = rgRightTopSite.Bottom

            ' The allowed horizontal gap is ten average character widths of the head item.
            ' Example: width 80 with 8 characters gives 80 / 8 * 10 = 100. An empty head value
            ' keeps 7.
            Dim ToleranzHoehe As Integer = 7
            Dim iHeadLeft As Integer = rgRightTopSite.Left
            Dim iHeadRight As Integer = rgRightTopSite.Right
            Dim iHeadTop As Integer = rgRightTopSite.Top
            Dim iHeadBottom As Integer = rgRightTopSite.Bottom
            If (Len(rgRightTopSite.Value) > 0) Then ToleranzHoehe = CInt((iHeadRight - iHeadLeft) / Len(rgRightTopSite.Value) * 10)

            ' The head is already in strMainValue and dicMain, so it must leave the pool before
            ' the loop.
            dicTemp.Remove(iLastSelectedIndex)
            If (dicTemp.Count > 0) Then
                ' Each pass removes exactly one key at the end, so the loop runs once per
                ' remaining item.
                Do Until dicTemp.Count = 0
                    ' Seeds the pass with the first key the dictionary enumerates, which the next
                    ' scan may then replace.
                    For Each key As Integer In dicTemp.Keys
                        rgRightTopSite = dicTemp(key)
                        iLastSelectedIndexOfMainValue = key
                        Exit For
                    Next

                    ' Applies the same reading-order rule as the first pass to find the next item.
                    For Each key As Integer In dicTemp.Keys
                        Dim rgTemp As CDic3Item = dicTemp(key)
                        If (IsSameLineAndLeft(rgRightTopSite, rgTemp, 0.1) = True) Then
                            rgRightTopSite = rgTemp
                            iLastSelectedIndexOfMainValue = key
                        ElseIf (IsAbove(rgRightTopSite, rgTemp, 0.1) = True) Then
                            rgRightTopSite = rgTemp
                            iLastSelectedIndexOfMainValue = key
                        End If
                    Next
                    If (bOnlyConnectedSegments) Then
                        Dim bOK As Boolean = True
                        ' Only a gap to the right is tested, measured from the right edge of
                        ' everything accepted so far. Example: head right 200 and tolerance 100,
                        ' so an item at Left 310 is rejected but one at Left 290 is kept. A
                        ' rejected item is still removed below, so it never reaches the text.
                        If (rgRightTopSite.Left > iHeadRight) Then If (rgRightTopSite.Left - iHeadRight > ToleranzHoehe) Then bOK = False
                        If (bOK) Then
                            ' The accepted extent grows to include each accepted item, which
                            ' widens the reference edge for later gap tests.
                            iHeadLeft = Math.Min(iHeadLeft, rgRightTopSite.Left)
                            iHeadRight = Math.Max(iHeadRight, rgRightTopSite.Right)
                            iHeadTop = Math.Min(iHeadTop, rgRightTopSite.Top)
                            iHeadBottom = Math.Max(iHeadBottom, rgRightTopSite.Bottom)
                            strMainValue = strMainValue & separator & rgRightTopSite.Value
                            ' An item continues the current segment only if it starts right of the
                            ' segment opener's right edge and its top is not below the opener's
                            ' bottom. Example: opener Right 100 and Bottom 40. An item at Left 110
                            ' and Top 30 is appended, while Top 50 or Left 90 starts a new
                            ' segment.
                            If (iLastRightOfMainValue < rgRightTopSite.Left) Then
                                bBreak = False
                                If (iLastBottomOfMainValue < rgRightTopSite.Top) Then bBreak = True
                            Else
                                bBreak = True
                            End If
                            If (Not bBreak) Then
                                'append to main segment
                                oSegment.Value = oSegment.Value & separator & rgRightTopSite.Value
                                ' The segment's box is widened to cover the appended item.
                                AddRecToRec1(oSegment, rgRightTopSite)
                            Else
                                'add new main segment
                                iLastRightOfMainValue = rgRightTopSite.Right
                                iLastBottomOfMainValue = rgRightTopSite.Bottom
                                oSegment = New CDic3Item
                                oSegment.Assign(rgRightTopSite)
                                dicMain.Add(dicMain.Count + 1, oSegment)
                            End If
                        End If
                    Else
                        ' Without connected mode every remaining item is joined, with no gap
                        ' limit.
                        strMainValue = strMainValue & separator & rgRightTopSite.Value
                        ' Unlike the connected branch, this uses <=, so an item whose left edge
                        ' touches the opener's right edge still continues the segment.
                        If (iLastRightOfMainValue <= rgRightTopSite.Left) Then
                            bBreak = False
                            If (iLastBottomOfMainValue < rgRightTopSite.Top) Then bBreak = True
                        Else
                            bBreak = True
                        End If
                        If (Not bBreak) Then
                            'append to main segment
                            oSegment.Value = oSegment.Value & separator & rgRightTopSite.Value
                            AddRecToRec1(oSegment, rgRightTopSite)
                        Else
                            'add new main segment
                            iLastRightOfMainValue = rgRightTopSite.Right
                            iLastBottomOfMainValue = rgRightTopSite.Bottom
                            oSegment = New CDic3Item
                            oSegment.Assign(rgRightTopSite)
                            dicMain.Add(dicMain.Count + 1, oSegment)
                        End If
                    End If
                    ' The picked item is removed whether it was accepted or rejected by the gap
                    ' test.
                    dicTemp.Remove(iLastSelectedIndexOfMainValue)
                Loop
            End If
            ' Only connected mode replaces the field box, with the accepted extent. Otherwise the
            ' box from PeekArea stays.
            If (bOnlyConnectedSegments) Then oField.BoundingBox.SetCoordinates(iHeadLeft, iHeadTop, iHeadRight, iHeadBottom)
            Dim p As String
            ' Postcode and zip code texts pass through the application's field formatter for their
            ' type. A Nothing text bypasses it, and every other region type is stored exactly as
            ' joined.
            If ft = Cid.ERegionType.REGION_TYPE_POSTCODE Then
                p = strMainValue
                If (IsNothing(p)) Then
                    p = strMainValue
                Else
                    p = modBooster.App.Utilities.FormatField(Cid.ERegionType.REGION_TYPE_POSTCODE, p, 0, Nothing)
                End If
            ElseIf ft = Cid.ERegionType.REGION_TYPE_ZIPCODE Then
                p = strMainValue
                If (IsNothing(p)) Then
                    p = strMainValue
                Else
                    p = modBooster.App.Utilities.FormatField(Cid.ERegionType.REGION_TYPE_ZIPCODE, p, 0, Nothing)
                End If
            Else
                p = strMainValue
            End If
            oField.Value.Text = p
            ' The original alternatives are replaced by one per segment, in the order the segments
            ' were opened (keys 1 to dicMain.Count).
            If ConcatAlternativesToStrings Then
                oField.Alternatives.Clear()
                For j As Integer = 1 To dicMain.Count
                    oSegment = dicMain(j)
                    Dim newAlt As Rid.Value = oField.Alternatives.Create(-1)
                    oSegment.AssignTo(newAlt)
                Next
            End If
        Catch ex As Exception
            ' Errors are rewrapped as in BoosterPeekFields, but without logging here.
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' True when the two boxes share at least one row (edges inclusive) and rg2 starts further left
    ''' than rg1. Example: rg1 Top 10, Bottom 20, Left 50 and rg2 Top 15, Bottom 25, Left 30 give
    ''' True, while rg2 Top 21 gives False.
    ''' </summary>
    Private Function IsSameLineAndLeft(ByVal rg1 As Rid.Value, ByVal rg2 As Rid.Value, ByVal tolerance As Double) As Boolean
        Try
            IsSameLineAndLeft = False
            If (rg1.BoundingBox.Top > rg2.BoundingBox.Bottom Or rg1.BoundingBox.Bottom < rg2.BoundingBox.Top) Then Exit Function
            If (rg1.BoundingBox.Left > rg2.BoundingBox.Left) Then IsSameLineAndLeft = True : Exit Function
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same test as the Rid.Value overload, read from the CDic3Item's own edge properties.
    ''' </summary>
    Private Function IsSameLineAndLeft(ByVal rg1 As CDic3Item, ByVal rg2 As CDic3Item, ByVal tolerance As Double) As Boolean
        Try
            IsSameLineAndLeft = False
            If (rg1.Top > rg2.Bottom Or rg1.Bottom < rg2.Top) Then Exit Function
            If (rg1.Left > rg2.Left) Then IsSameLineAndLeft = True : Exit Function
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when rg2's bottom lies above rg1's top, with no overlap, treating smaller y as higher
    ''' as the Min/Max merging elsewhere does.
    ''' </summary>
    Private Function IsAbove(ByVal rg1 As Rid.Value, ByVal rg2 As Rid.Value, ByVal tolerance As Double) As Boolean
        Try
            IsAbove = False
            If (rg1.BoundingBox.Top > rg2.BoundingBox.Bottom) Then IsAbove = True : Exit Function
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same test as the Rid.Value overload, for CDic3Item edges.
    ''' </summary>
    Private Function IsAbove(ByVal rg1 As CDic3Item, ByVal rg2 As CDic3Item, ByVal tolerance As Double) As Boolean
        Try
            IsAbove = False
            If (rg1.Top > rg2.Bottom) Then IsAbove = True : Exit Function
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' True when rg1 encloses rg2 on the same sheet, with each edge of rg2 allowed to stick out by
    ''' up to tolerance. Example: rg1 (10,10,100,50) and rg2 (5,12,104,48) with tolerance 6 give
    ''' True, because 10 &lt;= 11 and 100 &gt;= 98.
    ''' </summary>
    Private Function IsR2InR1(ByVal rg1 As Rid.Value, ByVal rg2 As Rid.Value, ByVal tolerance As Integer) As Boolean
        Try
            IsR2InR1 = False
            If rg1.SheetIndex <> rg2.SheetIndex Then Exit Function
            If (rg1.BoundingBox.Left <= rg2.BoundingBox.Left + tolerance And
                rg1.BoundingBox.Top <= rg2.BoundingBox.Top + tolerance And
                rg1.BoundingBox.Right >= rg2.BoundingBox.Right - tolerance And
                rg1.BoundingBox.Bottom >= rg2.BoundingBox.Bottom - tolerance) Then IsR2InR1 = True : Exit Function
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same containment test as the Rid.Value overload, comparing Sheet instead of SheetIndex.
    ''' </summary>
    Private Function IsR2InR1(ByVal rg1 As CDic3Item, ByVal rg2 As CDic3Item, ByVal tolerance As Integer) As Boolean
        Try
            IsR2InR1 = False
            If rg1.Sheet <> rg2.Sheet Then Exit Function
            If (rg1.Left <= rg2.Left + tolerance And
                rg1.Top <= rg2.Top + tolerance And
                rg1.Right >= rg2.Right - tolerance And
                rg1.Bottom >= rg2.Bottom - tolerance) Then IsR2InR1 = True : Exit Function
            Exit Function
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Grows r1 in place to the smallest box covering both rectangles, and r2 is left untouched.
    ''' </summary>
    Private Sub AddRecToRec1(ByVal r1 As Rid.Rect, ByVal r2 As Rid.Rect)
        Try
            r1.Bottom = Math.Max(r1.Bottom, r2.Bottom)
            r1.Top = Math.Min(r1.Top, r2.Top)
            r1.Left = Math.Min(r1.Left, r2.Left)
            r1.Right = Math.Max(r1.Right, r2.Right)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    Private Sub AddRecToRec1(ByVal r1 As Rid.Rect, ByVal r2 As CDic3Item)
        Try
            r1.Bottom = Math.Max(r1.Bottom, r2.Bottom)
            r1.Top = Math.Min(r1.Top, r2.Top)
            r1.Left = Math.Min(r1.Left, r2.Left)
            r1.Right = Math.Max(r1.Right, r2.Right)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' FilterRegions uses this overload to widen a segment's box when an item is appended to it.
    ''' </summary>
    Private Sub AddRecToRec1(ByVal r1 As CDic3Item, ByVal r2 As CDic3Item)
        Try
            r1.Bottom = Math.Max(r1.Bottom, r2.Bottom)
            r1.Top = Math.Min(r1.Top, r2.Top)
            r1.Left = Math.Min(r1.Left, r2.Left)
            r1.Right = Math.Max(r1.Right, r2.Right)
        Catch ex As Exception
            If IsNothing(ex.InnerException) Then
                Throw New System.ApplicationException(ex.Message, ex)
            Else
                Throw New System.ApplicationException(ex.Message & vbNewLine & ex.StackTrace, ex)
            End If
        End Try
    End Sub
End Module
End Namespace
