/*
 * Tidies and checks a list of detected marks, each a ConnectedLines that pairs one horizontal and
 * one vertical line with a mark type. The merge step folds same-type marks whose lines lie within
 * a threshold into one mark spanning both. The overlap step drops every mark whose rectangle meets
 * another mark's rectangle; both steps edit the caller's list in place. GetDistance, GetDifference
 * and GetDirection compare two marks by the X of their vertical lines and the Y of their
 * horizontal lines. HasPartnerAnchorPoints picks a per-type check that searches fixed directions
 * for compatible mark types, and each method here turns exceptions into a safeTrace call plus a
 * fallback result.
 */
namespace BRAROZO.X4D.Design2.Utilities
{
    using BRAROZO.X4D.LineDetection;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Windows;

    public partial class AnchorPoints
    {
        /// <summary>
        /// Merges pairs of marks of the same type whose vertical lines lie closer than the
        /// threshold in X and whose horizontal lines lie closer than it in Y. The list is changed
        /// in place through the ref argument.
        /// </summary>
        private static void FindRelevantAnchorPoints_Combine_AnchorPoints(ref AnchorPointList relevantAnchorPointList, double thresholdDistCombination, int displayLineLength)
        {
            // Both locals are assigned from the list before they are read, so these initial
            // objects never take part in a comparison.
            ConnectedLines anchorpoint1 = new ConnectedLines();
            ConnectedLines anchorpoint2 = new ConnectedLines();
            // An exception anywhere in the loops ends in the catch below; merges already written
            // into the list stay there, and the remaining pairs are never examined.
            try
            {
                // Count is read again on every pass because each merge shortens the list by one. A
                // list with zero or one entry never enters the inner loop and is left as it was.
                for (int i = 0; i < relevantAnchorPointList.Count; i++)
                {
                    anchorpoint1 = relevantAnchorPointList[i];
                    // Starting j at i + 1 compares each pair once, in list order. Marks before
                    // index i are not compared again with a mark that is merged later at index i.
                    for (int j = i + 1; j < relevantAnchorPointList.Count; j++)
                    {
                        anchorpoint2 = relevantAnchorPointList[j];
                        // Worked example: vertical lines at X 100 and X 104 give a horizontal
                        // distance of 4. Despite the name, this value comes from the vertical
                        // lines.
                        double horizontalDistance = GetDistance(anchorpoint1, anchorpoint2, AnchorPointDetection.LineDirections.horizontal);
                        // GetDistance yields -1 only when it catches an exception. Returning here
                        // stops the whole merge and keeps whatever merges were already written
                        // into the list.
                        if (horizontalDistance == -1.0)
                        {
                            return;
                        }
                        // Continuing the example with horizontal lines at Y 60 and Y 63, the
                        // vertical distance is 3. With a threshold of 5 and equal types, the pair
                        // merges. A Y gap of exactly 5 would not merge, because the test is
                        // strict.
                        double verticalDistance = GetDistance(anchorpoint1, anchorpoint2, AnchorPointDetection.LineDirections.vertical);
                        if (verticalDistance == -1.0)
                        {
                            return;
                        }
                        // Both axis distances must be strictly below the threshold, and the types
                        // must match. A threshold of 0 therefore never merges anything.
                        if (((anchorpoint1.AnchorPointType == anchorpoint2.AnchorPointType) && (horizontalDistance < thresholdDistCombination)) && (verticalDistance < thresholdDistCombination))
                        {
                            // Int32Rect is a struct, so this starts as a zeroed rectangle whose
                            // four fields are then filled one by one.
                            Int32Rect horizontalRect = new Int32Rect();
                            // The new horizontal line is the bounding box of both horizontal
                            // lines. For example, lines at X 10, width 30 and X 25, width 40 give
                            // X 10 and width max(40, 65) - 10 = 55.
                            horizontalRect.X = Math.Min(anchorpoint1.HorizontalLine.X, anchorpoint2.HorizontalLine.X);
                            // Y uses the same minimum rule as X, so the box starts at the upper of
                            // the two lines.
                            horizontalRect.Y = Math.Min(anchorpoint1.HorizontalLine.Y, anchorpoint2.HorizontalLine.Y);
                            horizontalRect.Width = Math.Abs(Math.Max(anchorpoint1.HorizontalLine.X + anchorpoint1.HorizontalLine.Width, anchorpoint2.HorizontalLine.X + anchorpoint2.HorizontalLine.Width) - horizontalRect.X);
                            // Height follows the same rule as width, on Y. Horizontal lines at Y
                            // 200, height 3 and Y 202, height 3 give Y 200 and height max(203,
                            // 205) - 200 = 5, so thin lines that sit slightly apart become one
                            // slightly thicker line.
                            horizontalRect.Height = Math.Abs(Math.Max(anchorpoint1.HorizontalLine.Y + anchorpoint1.HorizontalLine.Height, anchorpoint2.HorizontalLine.Y + anchorpoint2.HorizontalLine.Height) - horizontalRect.Y);
                            // The box is then resized to the display length for this mark type. An
                            // empty result aborts the merge at this point.
                            horizontalRect = ChangeAnchorPointLength(horizontalRect, anchorpoint1.AnchorPointType, AnchorPointDetection.LineDirections.horizontal, displayLineLength);
                            // Returning here leaves both marks of the pair unchanged in the list
                            // and skips every pair still to come, not just this one.
                            if (horizontalRect == Int32Rect.Empty)
                            {
                                return;
                            }
                            // The vertical line is built the same way as the horizontal one. For
                            // example, X 100, width 2, Y 50, height 40 and X 103, width 2, Y 55,
                            // height 40 give X 100, width 5, Y 50, height 45.
                            Int32Rect verticalRect = new Int32Rect();
                            verticalRect.X = Math.Min(anchorpoint1.VerticalLine.X, anchorpoint2.VerticalLine.X);
                            verticalRect.Y = Math.Min(anchorpoint1.VerticalLine.Y, anchorpoint2.VerticalLine.Y);
                            verticalRect.Width = Math.Abs(Math.Max(anchorpoint1.VerticalLine.X + anchorpoint1.VerticalLine.Width, anchorpoint2.VerticalLine.X + anchorpoint2.VerticalLine.Width) - verticalRect.X);
                            verticalRect.Height = Math.Abs(Math.Max(anchorpoint1.VerticalLine.Y + anchorpoint1.VerticalLine.Height, anchorpoint2.VerticalLine.Y + anchorpoint2.VerticalLine.Height) - verticalRect.Y);
                            // Passing the first mark's type is the same as passing the second's,
                            // because the merge condition required the two types to be equal.
                            verticalRect = ChangeAnchorPointLength(verticalRect, anchorpoint1.AnchorPointType, AnchorPointDetection.LineDirections.vertical, displayLineLength);
                            // An empty vertical result also discards the horizontal box that was
                            // already computed for this pair, since nothing has been written to
                            // the list yet.
                            if (verticalRect == Int32Rect.Empty)
                            {
                                return;
                            }
                            // The merged mark takes its type and line directions from the first
                            // mark of the pair.
                            ConnectedLines mergedAnchorPoint = new ConnectedLines();
                            // Each line field is set on the new mark one at a time. Only Direction
                            // is copied from a source line, and X, Y, Width and Height come from
                            // the resized boxes.
                            mergedAnchorPoint.HorizontalLine.Direction = anchorpoint1.HorizontalLine.Direction;
                            mergedAnchorPoint.HorizontalLine.X = horizontalRect.X;
                            mergedAnchorPoint.HorizontalLine.Y = horizontalRect.Y;
                            mergedAnchorPoint.HorizontalLine.Width = horizontalRect.Width;
                            mergedAnchorPoint.HorizontalLine.Height = horizontalRect.Height;
                            mergedAnchorPoint.VerticalLine.Direction = anchorpoint1.VerticalLine.Direction;
                            mergedAnchorPoint.VerticalLine.X = verticalRect.X;
                            mergedAnchorPoint.VerticalLine.Y = verticalRect.Y;
                            mergedAnchorPoint.VerticalLine.Width = verticalRect.Width;
                            mergedAnchorPoint.VerticalLine.Height = verticalRect.Height;
                            // Setting the type matters for later passes, because the equal-type
                            // test and ChangeAnchorPointLength both read it from whatever mark
                            // sits at index i.
                            mergedAnchorPoint.AnchorPointType = anchorpoint1.AnchorPointType;
                            // j is removed before i. Because j > i, removing j first keeps index i
                            // pointing at the first mark, so the merged mark can be inserted in
                            // its place.
                            relevantAnchorPointList.RemoveAt(j);
                            // After these two removals the list is two shorter. The insert below
                            // restores one entry, so each merge reduces Count by exactly one.
                            relevantAnchorPointList.RemoveAt(i);
                            relevantAnchorPointList.Insert(i, mergedAnchorPoint);
                            // Re-reading slot i makes the rest of the inner loop measure distances
                            // from the merged mark's lines, which can lie elsewhere than either
                            // original after ChangeAnchorPointLength.
                            anchorpoint1 = relevantAnchorPointList[i];
                            // The merged mark replaces anchorpoint1, and the mark that slid down into slot
                            // j has not been compared yet. Stepping j back makes the loop test it
                            // against the merged mark, so a chain of close marks folds into one
                            // entry.
                            j--;
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                // The trace receives the method signature and the exception text. Nothing is
                // rethrown, so the caller continues with the list in whatever state it had
                // reached.
                safeTrace("FindRelevantAnchorPoints_Combine_AnchorPoints(ref AnchorPointList, double, int)", "exception occurs\r\n" + exception.ToString());
            }
        }

        /// <summary>
        /// Removes every mark whose rectangle intersects the rectangle of another mark, so that
        /// only marks standing alone remain.
        /// </summary>
        private static void FindRelevantAnchorPoints_Delete_Overlapping_AnchorPoints(ref AnchorPointList relevantAnchorPointList)
        {
            // Any exception goes to the catch below. If it occurs during the removal pass, the
            // list is left partly pruned.
            try
            {
                int i;
                int j;
                // One flag per mark, indexed like the list; marks are only flagged here and
                // removed in a second pass so indices stay stable while pairs are compared.
                int[] isOverlapping = Enumerable.Repeat<int>(0, relevantAnchorPointList.Count).ToArray<int>();
                // An empty list gives a zero-length flag array, so both loops are skipped and
                // nothing changes.
                for (i = 0; i < relevantAnchorPointList.Count; i++)
                {
                    // The rectangle for mark i is built once per outer pass and then tested
                    // against every later mark.
                    Int32Rect rect1 = GeometryAndMath.GetRect(relevantAnchorPointList[i]);
                    if (rect1 == Int32Rect.Empty)
                    {
                        // Returning here happens before any removal, so an empty rectangle leaves
                        // the whole list untouched.
                        return;
                    }
                    // Each unordered pair is tested exactly once, because the list does not change
                    // during this phase.
                    for (j = i + 1; j < relevantAnchorPointList.Count; j++)
                    {
                        Int32Rect rect2 = GeometryAndMath.GetRect(relevantAnchorPointList[j]);
                        if (rect2 == Int32Rect.Empty)
                        {
                            return;
                        }
                        // Overlap is not transitive here. If mark 0 meets mark 1 and mark 1 meets
                        // mark 2, all three are flagged, even when marks 0 and 2 do not meet.
                        if (GeometryAndMath.IntersectsWith(rect1, rect2))
                        {
                            // Both partners of the overlap are flagged. The scan goes on, so every
                            // later mark that overlaps mark i is flagged too.
                            isOverlapping[i] = 1;
                            isOverlapping[j] = 1;
                        }
                    }
                }
                // Walks backwards so each RemoveAt leaves the indices of the still unvisited,
                // lower entries unchanged. Both marks of an overlapping pair go, not just one of
                // them.
                for (i = relevantAnchorPointList.Count - 1; i >= 0; i--)
                {
                    // Only a flag of 1 removes a mark. Flags start at 0 and are set to 1 only
                    // inside the intersection test above.
                    if (isOverlapping[i] == 1)
                    {
                        // The flag array was sized from the original Count and is read by the
                        // original index. Walking downwards keeps those indices aligned with the
                        // list while it shrinks.
                        relevantAnchorPointList.RemoveAt(i);
                    }
                }
            }
            catch (Exception exception)
            {
                // The removal pass runs only after all pairs are compared, so a failure during
                // comparison leaves the list untouched.
                safeTrace("FindRelevantAnchorPoints_Delete_Overlapping_AnchorPoints(ref AnchorPointList)", "exception occurs\r\n" + exception.ToString());
            }
        }

        /// <summary>
        /// Gives the opposite pairing of GetDistance: the horizontal case compares the Y of the
        /// horizontal lines and the vertical case compares the X of the vertical lines. Any other
        /// direction gives -1.
        /// </summary>
        private static int GetDifference(ConnectedLines anchorpoint1, ConnectedLines anchorpoint2, AnchorPointDetection.LineDirections direction)
        {
            // -1 stays as the result for any direction other than horizontal or vertical, so
            // callers cannot tell that case apart from an exception.
            int difference = -1;
            try
            {
                if (direction == AnchorPointDetection.LineDirections.horizontal)
                {
                    // Horizontal lines at Y 120 and Y 95 give 25. This is the value GetDistance
                    // reports for the vertical direction, but here it is kept as an int.
                    difference = Math.Abs(anchorpoint1.HorizontalLine.Y - anchorpoint2.HorizontalLine.Y);
                }
                else if (direction == AnchorPointDetection.LineDirections.vertical)
                {
                    // Vertical lines at X 40 and X 70 give 30, the value GetDistance reports for
                    // the horizontal direction.
                    difference = Math.Abs(anchorpoint1.VerticalLine.X - anchorpoint2.VerticalLine.X);
                }
            }
            catch (Exception exception)
            {
                safeTrace("GetDifference(ConnectedLines, ConnectedLines, AnchorPointDetection.LineDirections)", "exception occurs\r\n" + exception.ToString());
                // Math.Abs throws OverflowException when the subtraction wraps to int.MinValue,
                // and that case also lands here as -1.
                return -1;
            }
            return difference;
        }

        /// <summary>
        /// The larger offset decides the result. A Y gap of 40 with an X gap of 5 returns vertical,
        /// and an X gap of 40 with a Y gap of 5 returns horizontal. Equal gaps, including two marks
        /// at the same spot, return notDefined.
        /// </summary>
        private static AnchorPointDetection.LineDirections GetDirection(ConnectedLines anchorpoint1, ConnectedLines anchorpoint2)
        {
            try
            {
                // This is the same gap that GetDistance returns for the vertical direction.
                int differenceY = Math.Abs(anchorpoint1.HorizontalLine.Y - anchorpoint2.HorizontalLine.Y);
                // This is the same gap that GetDistance returns for the horizontal direction.
                int differenceX = Math.Abs(anchorpoint1.VerticalLine.X - anchorpoint2.VerticalLine.X);
                // A larger Y gap means the marks sit mainly above and below each other, which is
                // reported as vertical.
                if (differenceY > differenceX)
                {
                    return AnchorPointDetection.LineDirections.vertical;
                }
                if (differenceY < differenceX)
                {
                    return AnchorPointDetection.LineDirections.horizontal;
                }
                // Reached only when the two gaps are equal, so marks offset diagonally by the same
                // amount on both axes also give notDefined.
                return AnchorPointDetection.LineDirections.notDefined;
            }
            catch (Exception exception)
            {
                safeTrace("GetDirection(ConnectedLines, ConnectedLines)", "exception occurs\r\n" + exception.ToString());
                // An exception returns the same notDefined value as equal gaps, so callers cannot
                // separate the two cases.
                return AnchorPointDetection.LineDirections.notDefined;
            }
        }

        /// <summary>
        /// The horizontal distance is measured between the X positions of the vertical lines, and
        /// the vertical distance between the Y positions of the horizontal lines. Any other
        /// direction returns -1, the same value an exception gives.
        /// </summary>
        private static double GetDistance(ConnectedLines anchorpoint1, ConnectedLines anchorpoint2, AnchorPointDetection.LineDirections direction)
        {
            // -1 is never a real distance, because Math.Abs returns a result of zero or more. That
            // lets callers test for it exactly, as the merge step does.
            double distance = -1.0;
            try
            {
                if (direction == AnchorPointDetection.LineDirections.horizontal)
                {
                    // Vertical lines at X 100 and X 104 give 4. The integer difference is widened
                    // to double on assignment, so the result is always a whole number.
                    distance = Math.Abs(anchorpoint1.VerticalLine.X - anchorpoint2.VerticalLine.X);
                }
                else if (direction == AnchorPointDetection.LineDirections.vertical)
                {
                    // Horizontal lines at Y 60 and Y 63 give 3.
                    distance = Math.Abs(anchorpoint1.HorizontalLine.Y - anchorpoint2.HorizontalLine.Y);
                }
            }
            catch (Exception exception)
            {
                safeTrace("GetDistance(ConnectedLines, ConnectedLines, AnchorPointDetection.LineDirections)", "exception occurs\r\n" + exception.ToString());
                // Besides a null mark or line, Math.Abs overflowing on int.MinValue after a
                // wrapped subtraction also ends here.
                return -1.0;
            }
            return distance;
        }

        /// <summary>
        /// Dispatches on the mark type. A type with no handler, or an exception, yields false.
        /// </summary>
        private static bool HasPartnerAnchorPoints(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            // result is never reassigned, so a mark type with no branch below returns false.
            bool result = false;
            try
            {
                // The types are tested in a fixed order and the first match returns that handler's
                // result directly. Each handler runs its own try/catch, so its failures come back
                // as false rather than reaching the catch here.
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.bottom_left)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_bottom_left(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.bottom_right)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_bottom_right(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.top_left)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_top_left(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.top_right)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_top_right(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.cross)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_cross(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.edge_bottom)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_edge_bottom(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.edge_left)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_edge_left(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.edge_right)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_edge_right(list, anchorpoint, thresholdOffset);
                }
                if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.edge_top)
                {
                    return HasPartnerAnchorPoints_AnchorPoint_edge_top(list, anchorpoint, thresholdOffset);
                }
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
            // Reached only when no branch matched the mark's type.
            return result;
        }

        /// <summary>
        /// A match in any one searched direction is enough. A null result from any search returns
        /// false at once, even when an earlier direction had already found a partner.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_bottom_left(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                // result and the flags stay false unless a search returns a non-empty list.
                bool result = false;
                bool flag_right = false;
                bool flag_top = false;
                // This list holds the partner types accepted to the right: another bottom corner
                // on the far side, or a bottom edge mark between them.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_right,
                    AnchorPointDetection.AnchorPointType.edge_bottom
                };
                // Looks to the right for a bottom right corner or a bottom edge mark.
                AnchorPointList searchResult_right = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, anchorpointType, thresholdOffset);
                // An empty list is not a failure; it only leaves flag_right false and moves on to
                // the upward search.
                if (searchResult_right == null)
                {
                    return false;
                }
                if (searchResult_right.Count > 0)
                {
                    flag_right = true;
                }
                anchorpointType.Clear();
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_left);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.top_left);
                // The same list object is cleared and refilled, so each search sees only the types
                // added just before it.
                AnchorPointList searchResult_top = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, anchorpointType, thresholdOffset);
                if (searchResult_top == null)
                {
                    return false;
                }
                if (searchResult_top.Count > 0)
                {
                    flag_top = true;
                }
                // The right search runs before the top search. If the right search finds a partner
                // but the top search returns null, the method still returns false.
                if (flag_right || flag_top)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_bottom_left(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// Mirror of the bottom left check. It searches left for bottom_left or edge_bottom and up
        /// for top_right or edge_right, and either hit is enough. A null result from either search
        /// returns false, even after an earlier hit.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_bottom_right(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                bool result = false;
                bool flag_left = false;
                bool flag_top = false;
                // Types accepted to the left: the opposite bottom corner or a bottom edge mark.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_left,
                    AnchorPointDetection.AnchorPointType.edge_bottom
                };
                // Mirror of the bottom left case: looks left along the bottom, then up the right
                // side.
                AnchorPointList searchResult_left = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, anchorpointType, thresholdOffset);
                if (searchResult_left == null)
                {
                    return false;
                }
                if (searchResult_left.Count > 0)
                {
                    flag_left = true;
                }
                anchorpointType.Clear();
                // Going up the right side, a top right corner or a right edge mark counts as a
                // partner.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.top_right);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_right);
                AnchorPointList searchResult_top = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, anchorpointType, thresholdOffset);
                if (searchResult_top == null)
                {
                    return false;
                }
                if (searchResult_top.Count > 0)
                {
                    flag_top = true;
                }
                // Both searches run even when the first one finds a partner, so a null from the
                // second still overrides that hit.
                if (flag_left || flag_top)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_bottom_right(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// A cross searches all four directions. Every list contains cross, so two crosses can
        /// confirm each other.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_cross(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                // result and all four flags start false and are set only by non-empty search
                // results.
                bool result = false;
                bool flag_bottom = false;
                bool flag_left = false;
                bool flag_right = false;
                bool flag_top = false;
                // Downward, only a bottom edge mark or another cross is accepted; no corner type
                // is searched from a cross.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.edge_bottom,
                    AnchorPointDetection.AnchorPointType.cross
                };
                // Below, a bottom edge mark or another cross counts.
                AnchorPointList searchResult_bottom = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, anchorpointType, thresholdOffset);
                if (searchResult_bottom == null)
                {
                    return false;
                }
                if (searchResult_bottom.Count > 0)
                {
                    flag_bottom = true;
                }
                anchorpointType.Clear();
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_left);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList searchResult_left = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, anchorpointType, thresholdOffset);
                // Directions are searched in the order bottom, left, right, top. A null at any
                // step returns false regardless of earlier hits.
                if (searchResult_left == null)
                {
                    return false;
                }
                if (searchResult_left.Count > 0)
                {
                    flag_left = true;
                }
                anchorpointType.Clear();
                // To the right, a right edge mark or another cross counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_right);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList searchResult_right = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, anchorpointType, thresholdOffset);
                if (searchResult_right == null)
                {
                    return false;
                }
                if (searchResult_right.Count > 0)
                {
                    flag_right = true;
                }
                anchorpointType.Clear();
                // Upward, a top edge mark or another cross counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_top);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList searchResult_top = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, anchorpointType, thresholdOffset);
                if (searchResult_top == null)
                {
                    return false;
                }
                if (searchResult_top.Count > 0)
                {
                    flag_top = true;
                }
                // Any single direction with a result makes the cross count as partnered.
                if (((flag_bottom || flag_left) || flag_right) || flag_top)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_cross(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// Checks left and right along the bottom edge and upward for a cross or a top edge mark.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_edge_bottom(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                // result and the three flags start false; each search can only set its own flag.
                bool result = false;
                bool flag_left = false;
                bool flag_right = false;
                bool flag_top = false;
                // To the left along the bottom edge, a bottom left corner or another bottom edge
                // mark counts.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_left,
                    AnchorPointDetection.AnchorPointType.edge_bottom
                };
                AnchorPointList searchResult_left = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, anchorpointType, thresholdOffset);
                if (searchResult_left == null)
                {
                    return false;
                }
                if (searchResult_left.Count > 0)
                {
                    flag_left = true;
                }
                anchorpointType.Clear();
                // To the right, a bottom right corner or another bottom edge mark counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.bottom_right);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_bottom);
                AnchorPointList searchResult_right = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, anchorpointType, thresholdOffset);
                if (searchResult_right == null)
                {
                    return false;
                }
                if (searchResult_right.Count > 0)
                {
                    flag_right = true;
                }
                anchorpointType.Clear();
                // Upward, a cross or a top edge mark counts. No downward search is made from a
                // bottom edge mark.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.cross);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_top);
                AnchorPointList searchResult_top = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, anchorpointType, thresholdOffset);
                if (searchResult_top == null)
                {
                    return false;
                }
                if (searchResult_top.Count > 0)
                {
                    flag_top = true;
                }
                // Any one of the three directions is enough. A null result at any step has already
                // returned false before this point.
                if ((flag_left || flag_right) || flag_top)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_edge_bottom(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// Checks down and up along the left side and rightward across for a right edge mark or a
        /// cross.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_edge_left(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                // result and the three flags start false; each search can only set its own flag.
                bool result = false;
                bool flag_bottom = false;
                bool flag_right = false;
                bool flag_top = false;
                // Downward along the left side, a bottom left corner or another left edge mark
                // counts.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_left,
                    AnchorPointDetection.AnchorPointType.edge_left
                };
                AnchorPointList searchResult_bottom = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, anchorpointType, thresholdOffset);
                if (searchResult_bottom == null)
                {
                    return false;
                }
                if (searchResult_bottom.Count > 0)
                {
                    flag_bottom = true;
                }
                anchorpointType.Clear();
                // To the right, a right edge mark or a cross counts. No leftward search is made
                // from a left edge mark.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_right);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList searchResult_right = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, anchorpointType, thresholdOffset);
                if (searchResult_right == null)
                {
                    return false;
                }
                if (searchResult_right.Count > 0)
                {
                    flag_right = true;
                }
                anchorpointType.Clear();
                // Upward, a top left corner or another left edge mark counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.top_left);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_left);
                AnchorPointList searchResult_top = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, anchorpointType, thresholdOffset);
                if (searchResult_top == null)
                {
                    return false;
                }
                if (searchResult_top.Count > 0)
                {
                    flag_top = true;
                }
                // Any one direction is enough. The searches always run in the order bottom, right,
                // top until one returns null.
                if ((flag_bottom || flag_right) || flag_top)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_edge_left(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// Mirror of the edge_left case for the right side.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_edge_right(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                // result and the three flags start false; each search can only set its own flag.
                bool result = false;
                bool flag_bottom = false;
                bool flag_left = false;
                bool flag_top = false;
                // Downward along the right side, a bottom right corner or another right edge mark
                // counts.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_right,
                    AnchorPointDetection.AnchorPointType.edge_right
                };
                AnchorPointList searchResult_bottom = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, anchorpointType, thresholdOffset);
                if (searchResult_bottom == null)
                {
                    return false;
                }
                if (searchResult_bottom.Count > 0)
                {
                    flag_bottom = true;
                }
                anchorpointType.Clear();
                // To the left, a left edge mark or a cross counts. No rightward search is made
                // from a right edge mark.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_left);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList searchResult_left = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, anchorpointType, thresholdOffset);
                if (searchResult_left == null)
                {
                    return false;
                }
                if (searchResult_left.Count > 0)
                {
                    flag_left = true;
                }
                anchorpointType.Clear();
                // Upward, a top right corner or another right edge mark counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.top_right);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_right);
                AnchorPointList searchResult_top = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, anchorpointType, thresholdOffset);
                if (searchResult_top == null)
                {
                    return false;
                }
                if (searchResult_top.Count > 0)
                {
                    flag_top = true;
                }
                // Any one direction is enough. A null result from any of the three searches has
                // already returned false before this point.
                if ((flag_bottom || flag_left) || flag_top)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_edge_right(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        /// <summary>
        /// Checks downward for a bottom edge mark or a cross, and sideways along the top for the
        /// matching corner or another top edge mark.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_edge_top(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                // result and the three flags start false; each search can only set its own flag.
                bool result = false;
                bool flag_bottom = false;
                bool flag_left = false;
                bool flag_right = false;
                // Downward, a bottom edge mark or a cross counts. No upward search is made from a
                // top edge mark.
                List<AnchorPointDetection.AnchorPointType> anchorpointType = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.edge_bottom,
                    AnchorPointDetection.AnchorPointType.cross
                };
                AnchorPointList searchResult_bottom = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, anchorpointType, thresholdOffset);
                if (searchResult_bottom == null)
                {
                    return false;
                }
                if (searchResult_bottom.Count > 0)
                {
                    flag_bottom = true;
                }
                anchorpointType.Clear();
                // To the left along the top edge, a top left corner or another top edge mark
                // counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.top_left);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_top);
                AnchorPointList searchResult_left = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, anchorpointType, thresholdOffset);
                if (searchResult_left == null)
                {
                    return false;
                }
                if (searchResult_left.Count > 0)
                {
                    flag_left = true;
                }
                anchorpointType.Clear();
                // To the right along the top edge, a top right corner or another top edge mark
                // counts.
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.top_right);
                anchorpointType.Add(AnchorPointDetection.AnchorPointType.edge_top);
                AnchorPointList searchResult_right = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, anchorpointType, thresholdOffset);
                if (searchResult_right == null)
                {
                    return false;
                }
                if (searchResult_right.Count > 0)
                {
                    flag_right = true;
                }
                // Any one direction is enough. The searches run in the order bottom, left, right,
                // and a null from any of them returns false first.
                if ((flag_bottom || flag_left) || flag_right)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_edge_top(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                // Exceptions from the searches end here, giving the same false as a mark with no
                // partner.
                return false;
            }
        }
    }
}
