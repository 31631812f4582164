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
            ConnectedLines item = new ConnectedLines();
            ConnectedLines lines2 = new ConnectedLines();
            try
            {
                for (int i = 0; i < relevantAnchorPointList.Count; i++)
                {
                    item = relevantAnchorPointList[i];
                    for (int j = i + 1; j < relevantAnchorPointList.Count; j++)
                    {
                        lines2 = relevantAnchorPointList[j];
                        double difference = GetDistance(item, lines2, AnchorPointDetection.LineDirections.horizontal);
                        // GetDistance yields -1 only when it catches an exception. Returning here
                        // stops the whole merge and keeps whatever merges were already written
                        // into the list.
                        if (difference == -1.0)
                        {
                            return;
                        }
                        double num4 = GetDistance(item, lines2, AnchorPointDetection.LineDirections.vertical);
                        if (num4 == -1.0)
                        {
                            return;
                        }
                        // Both axis distances must be strictly below the threshold, and the types
                        // must match. A threshold of 0 therefore never merges anything.
                        if (((item.AnchorPointType == lines2.AnchorPointType) && (difference < thresholdDistCombination)) && (num4 < thresholdDistCombination))
                        {
                            Int32Rect border = new Int32Rect();
                            // The new horizontal line is the bounding box of both horizontal
                            // lines. For example, lines at X 10, width 30 and X 25, width 40 give
                            // X 10 and width max(40, 65) - 10 = 55.
                            border.X = Math.Min(item.HorizontalLine.X, lines2.HorizontalLine.X);
                            border.Y = Math.Min(item.HorizontalLine.Y, lines2.HorizontalLine.Y);
                            border.Width = Math.Abs((int) (Math.Max(item.HorizontalLine.X + item.HorizontalLine.Width, lines2.HorizontalLine.X + lines2.HorizontalLine.Width) - border.X));
                            border.Height = Math.Abs((int) (Math.Max(item.HorizontalLine.Y + item.HorizontalLine.Height, lines2.HorizontalLine.Y + lines2.HorizontalLine.Height) - border.Y));
                            // The box is then resized to the display length for this mark type. An
                            // empty result aborts the merge at this point.
                            border = ChangeAnchorPointLength(border, item.AnchorPointType, AnchorPointDetection.LineDirections.horizontal, displayLineLength);
                            if (border == Int32Rect.Empty)
                            {
                                return;
                            }
                            Int32Rect rect2 = new Int32Rect();
                            rect2.X = Math.Min(item.VerticalLine.X, lines2.VerticalLine.X);
                            rect2.Y = Math.Min(item.VerticalLine.Y, lines2.VerticalLine.Y);
                            rect2.Width = Math.Abs((int) (Math.Max(item.VerticalLine.X + item.VerticalLine.Width, lines2.VerticalLine.X + lines2.VerticalLine.Width) - rect2.X));
                            rect2.Height = Math.Abs((int) (Math.Max(item.VerticalLine.Y + item.VerticalLine.Height, lines2.VerticalLine.Y + lines2.VerticalLine.Height) - rect2.Y));
                            rect2 = ChangeAnchorPointLength(rect2, item.AnchorPointType, AnchorPointDetection.LineDirections.vertical, displayLineLength);
                            if (rect2 == Int32Rect.Empty)
                            {
                                return;
                            }
                            // The merged mark takes its type and line directions from the first
                            // mark of the pair.
                            ConnectedLines lines3 = new ConnectedLines();
                            lines3.HorizontalLine.Direction = item.HorizontalLine.Direction;
                            lines3.HorizontalLine.X = border.X;
                            lines3.HorizontalLine.Y = border.Y;
                            lines3.HorizontalLine.Width = border.Width;
                            lines3.HorizontalLine.Height = border.Height;
                            lines3.VerticalLine.Direction = item.VerticalLine.Direction;
                            lines3.VerticalLine.X = rect2.X;
                            lines3.VerticalLine.Y = rect2.Y;
                            lines3.VerticalLine.Width = rect2.Width;
                            lines3.VerticalLine.Height = rect2.Height;
                            lines3.AnchorPointType = item.AnchorPointType;
                            // j is removed before i. Because j > i, removing j first keeps index i
                            // pointing at the first mark, so the merged mark can be inserted in
                            // its place.
                            relevantAnchorPointList.RemoveAt(j);
                            relevantAnchorPointList.RemoveAt(i);
                            relevantAnchorPointList.Insert(i, lines3);
                            item = relevantAnchorPointList[i];
                            // The merged mark replaces item, and the mark that slid down into slot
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
                safeTrace("FindRelevantAnchorPoints_Combine_AnchorPoints(ref AnchorPointList, double, int)", "exception occurs\r\n" + exception.ToString());
            }
        }

        /// <summary>
        /// Removes every mark whose rectangle intersects the rectangle of another mark, so that
        /// only marks standing alone remain.
        /// </summary>
        private static void FindRelevantAnchorPoints_Delete_Overlapping_AnchorPoints(ref AnchorPointList relevantAnchorPointList)
        {
            try
            {
                int i;
                int num2;
                // One flag per mark, indexed like the list; marks are only flagged here and
                // removed in a second pass so indices stay stable while pairs are compared.
                int[] numArray = Enumerable.Repeat<int>(0, relevantAnchorPointList.Count).ToArray<int>();
                for (i = 0; i < relevantAnchorPointList.Count; i++)
                {
                    Int32Rect otherSide = GeometryAndMath.GetRect(relevantAnchorPointList[i]);
                    if (otherSide == Int32Rect.Empty)
                    {
                        // Returning here happens before any removal, so an empty rectangle leaves
                        // the whole list untouched.
                        return;
                    }
                    for (num2 = i + 1; num2 < relevantAnchorPointList.Count; num2++)
                    {
                        Int32Rect rect2 = GeometryAndMath.GetRect(relevantAnchorPointList[num2]);
                        if (rect2 == Int32Rect.Empty)
                        {
                            return;
                        }
                        if (GeometryAndMath.IntersectsWith(otherSide, rect2))
                        {
                            // Both partners of the overlap are flagged. The break ends the inner
                            // scan at the first overlap found for mark i, so later overlaps of i
                            // are found only when those later marks take their own turn as i.
                            numArray[i] = 1;
                            numArray[num2] = 1;
                            break;
                        }
                    }
                }
                // Walks backwards so each RemoveAt leaves the indices of the still unvisited,
                // lower entries unchanged. Both marks of an overlapping pair go, not just one of
                // them.
                for (i = relevantAnchorPointList.Count - 1; i >= 0; i--)
                {
                    if (numArray[i] == 1)
                    {
                        relevantAnchorPointList.RemoveAt(i);
                    }
                }
            }
            catch (Exception exception)
            {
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
            int num = -1;
            try
            {
                if (direction == AnchorPointDetection.LineDirections.horizontal)
                {
                    num = Math.Abs((int) (anchorpoint1.HorizontalLine.Y - anchorpoint2.HorizontalLine.Y));
                }
                else if (direction == AnchorPointDetection.LineDirections.vertical)
                {
                    num = Math.Abs((int) (anchorpoint1.VerticalLine.X - anchorpoint2.VerticalLine.X));
                }
            }
            catch (Exception exception)
            {
                safeTrace("GetDifference(ConnectedLines, ConnectedLines, AnchorPointDetection.LineDirections)", "exception occurs\r\n" + exception.ToString());
                return -1;
            }
            return num;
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
                int num = Math.Abs((int) (anchorpoint1.HorizontalLine.Y - anchorpoint2.HorizontalLine.Y));
                int num2 = Math.Abs((int) (anchorpoint1.VerticalLine.X - anchorpoint2.VerticalLine.X));
                if (num > num2)
                {
                    return AnchorPointDetection.LineDirections.vertical;
                }
                if (num < num2)
                {
                    return AnchorPointDetection.LineDirections.horizontal;
                }
                return AnchorPointDetection.LineDirections.notDefined;
            }
            catch (Exception exception)
            {
                safeTrace("GetDirection(ConnectedLines, ConnectedLines)", "exception occurs\r\n" + exception.ToString());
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
            double num = -1.0;
            try
            {
                if (direction == AnchorPointDetection.LineDirections.horizontal)
                {
                    num = Math.Abs((int) (anchorpoint1.VerticalLine.X - anchorpoint2.VerticalLine.X));
                }
                else if (direction == AnchorPointDetection.LineDirections.vertical)
                {
                    num = Math.Abs((int) (anchorpoint1.HorizontalLine.Y - anchorpoint2.HorizontalLine.Y));
                }
            }
            catch (Exception exception)
            {
                safeTrace("GetDistance(ConnectedLines, ConnectedLines, AnchorPointDetection.LineDirections)", "exception occurs\r\n" + exception.ToString());
                return -1.0;
            }
            return num;
        }

        /// <summary>
        /// Dispatches on the mark type. A type with no handler, or an exception, yields false.
        /// </summary>
        private static bool HasPartnerAnchorPoints(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            bool flag = false;
            try
            {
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
            return flag;
        }

        /// <summary>
        /// A match in any one searched direction is enough. A null result from any search returns
        /// false at once, even when an earlier direction had already found a partner.
        /// </summary>
        private static bool HasPartnerAnchorPoints_AnchorPoint_bottom_left(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_right,
                    AnchorPointDetection.AnchorPointType.edge_bottom
                };
                // Looks to the right for a bottom right corner or a bottom edge mark.
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.edge_left);
                list2.Add(AnchorPointDetection.AnchorPointType.top_left);
                // The same list object is cleared and refilled, so each search sees only the types
                // added just before it.
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                if (flag2 || flag3)
                {
                    flag = true;
                }
                return flag;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_bottom_left(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }

        private static bool HasPartnerAnchorPoints_AnchorPoint_bottom_right(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset)
        {
            try
            {
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_left,
                    AnchorPointDetection.AnchorPointType.edge_bottom
                };
                // Mirror of the bottom left case: looks left along the bottom, then up the right
                // side.
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.top_right);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_right);
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                if (flag2 || flag3)
                {
                    flag = true;
                }
                return flag;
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
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                bool flag4 = false;
                bool flag5 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.edge_bottom,
                    AnchorPointDetection.AnchorPointType.cross
                };
                // Below, a bottom edge mark or another cross counts.
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.edge_left);
                list2.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.edge_right);
                list2.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList list5 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, list2, thresholdOffset);
                if (list5 == null)
                {
                    return false;
                }
                if (list5.Count > 0)
                {
                    flag4 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.edge_top);
                list2.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList list6 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, list2, thresholdOffset);
                if (list6 == null)
                {
                    return false;
                }
                if (list6.Count > 0)
                {
                    flag5 = true;
                }
                // Any single direction with a result makes the cross count as partnered.
                if (((flag2 || flag3) || flag4) || flag5)
                {
                    flag = true;
                }
                return flag;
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
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                bool flag4 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_left,
                    AnchorPointDetection.AnchorPointType.edge_bottom
                };
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.bottom_right);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_bottom);
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.cross);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_top);
                AnchorPointList list5 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, list2, thresholdOffset);
                if (list5 == null)
                {
                    return false;
                }
                if (list5.Count > 0)
                {
                    flag4 = true;
                }
                if ((flag2 || flag3) || flag4)
                {
                    flag = true;
                }
                return flag;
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
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                bool flag4 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_left,
                    AnchorPointDetection.AnchorPointType.edge_left
                };
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.edge_right);
                list2.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.top_left);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_left);
                AnchorPointList list5 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, list2, thresholdOffset);
                if (list5 == null)
                {
                    return false;
                }
                if (list5.Count > 0)
                {
                    flag4 = true;
                }
                if ((flag2 || flag3) || flag4)
                {
                    flag = true;
                }
                return flag;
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
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                bool flag4 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.bottom_right,
                    AnchorPointDetection.AnchorPointType.edge_right
                };
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.edge_left);
                list2.Add(AnchorPointDetection.AnchorPointType.cross);
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.top_right);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_right);
                AnchorPointList list5 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Top, anchorpoint, NextPartnerType.Top, list2, thresholdOffset);
                if (list5 == null)
                {
                    return false;
                }
                if (list5.Count > 0)
                {
                    flag4 = true;
                }
                if ((flag2 || flag3) || flag4)
                {
                    flag = true;
                }
                return flag;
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
                bool flag = false;
                bool flag2 = false;
                bool flag3 = false;
                bool flag4 = false;
                List<AnchorPointDetection.AnchorPointType> list2 = new List<AnchorPointDetection.AnchorPointType> {
                    AnchorPointDetection.AnchorPointType.edge_bottom,
                    AnchorPointDetection.AnchorPointType.cross
                };
                AnchorPointList list3 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, list2, thresholdOffset);
                if (list3 == null)
                {
                    return false;
                }
                if (list3.Count > 0)
                {
                    flag2 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.top_left);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_top);
                AnchorPointList list4 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, list2, thresholdOffset);
                if (list4 == null)
                {
                    return false;
                }
                if (list4.Count > 0)
                {
                    flag3 = true;
                }
                list2.Clear();
                list2.Add(AnchorPointDetection.AnchorPointType.top_right);
                list2.Add(AnchorPointDetection.AnchorPointType.edge_top);
                AnchorPointList list5 = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, list2, thresholdOffset);
                if (list5 == null)
                {
                    return false;
                }
                if (list5.Count > 0)
                {
                    flag4 = true;
                }
                if ((flag2 || flag3) || flag4)
                {
                    flag = true;
                }
                return flag;
            }
            catch (Exception exception)
            {
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_edge_top(AnchorPointList, ConnectedLines, double)", "exception occurs\r\n" + exception.ToString());
                return false;
            }
        }
    }
}
