using System;
using System.Linq;
using System.Windows;
using BRAROZO.X4D.LineDetection;

namespace BRAROZO.X4D.Design2.Utilities {
    /// <summary>
    /// geometry and math operations
    /// </summary>
    /// <version>1.0.0.0</version>
    /// <status>up to date</status>
    public class GeometryAndMath {
        
        /// <summary>Safe trace.</summary>
        /// <param name="source">source.</param>
        /// <param name="message">message.</param>
        /// <version>1.0.0.0</version>
        private static void safeTrace(String source, String message) {
            // Exceptions in this class are only traced here and never rethrown, so callers see a
            // sentinel result instead.
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities::GeometryAndMath: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>compares the size of two bounding boxesm, using the ratio of the @params width and height</summary>
        /// <param name="rect1"></param>
        /// <param name="rect2"></param>
        /// <returns>true if the two boxes are different to largely defined borders</returns>
        /// <version>1.0.0.0</version>
        public static bool CompareBoundingBoxes(Int32Rect rect1, Int32Rect rect2) {
            Boolean isWidthSimilar = false;
            Boolean isHeightSimilar = false;
            Boolean hasSimilarRatio = false;
            Boolean hasSimilarResolution = false;
            
            try {
                // Int32Rect.Empty is the all-zero rect, so this only filters out a box with zero
                // position and size. Other zero-width or zero-height boxes go on to the divisions
                // below.
                if ((rect1 == Int32Rect.Empty) || (rect2 == Int32Rect.Empty)) {
                    return false;
                } //: Else

                Double extend_diff_height;
                Double extend_diff_width;

                // init resolution ratio
                Double resolutionRatioWidth = ((Double)rect1.Width) / rect2.Width;
                Double resolutionRatioHeight = ((Double)rect1.Height) / rect2.Height;

                // the larger the image the more free space has to be left
                // counter the fact that the box will not be smaller consistently
                // introduced a clamping area between 0.45 and 2.05 for the resolution for the ratios to scale
                if ((0.45 <= resolutionRatioWidth) && (resolutionRatioWidth <= 2.05) && (0.45 <= resolutionRatioHeight) && (resolutionRatioHeight <= 2.05)) {
                    hasSimilarResolution = true;
                } //: Else [false]

                // calc ratios
                Double ratio_1 = ((Double)rect1.Width) / (Double)rect1.Height; 
                Double ratio_2 = ((Double)rect2.Width) / (Double)rect2.Height;

                // compare ratios
                isWidthSimilar = ((_BOUND_LOWER < (ratio_1 / ratio_2)) && ((ratio_1 / ratio_2) <= _BOUND_MID))
                    || ((_BOUND_MID < (ratio_1 / ratio_2)) && (ratio_1 / ratio_2 <= _BOUND_UPPER));

                // comparison of the total sizes in width and height
                extend_diff_height = Math.Abs(rect1.Height - (rect2.Height * resolutionRatioWidth));
                extend_diff_width = Math.Abs(rect1.Width - (rect2.Width * resolutionRatioHeight));
                // Both the score below and this one are checked against the same bound ranges as
                // the aspect quotient above.
                isHeightSimilar = ((_BOUND_LOWER < (1 - (extend_diff_height / rect1.Height))) && ((1 - (extend_diff_height / rect1.Height)) <= _BOUND_MID))
                    || ((_BOUND_MID < (1 - (extend_diff_height / rect1.Height))) && ((1 - (extend_diff_height / rect1.Height)) <= _BOUND_UPPER));
                hasSimilarRatio = ((_BOUND_LOWER < (1 - (extend_diff_width / rect1.Width))) && ((1 - (extend_diff_width / rect1.Width)) <= _BOUND_MID))
                    || ((_BOUND_MID < (1 - (extend_diff_width / rect1.Width))) && ((1 - (extend_diff_width / rect1.Width)) <= _BOUND_UPPER));

                //return compared parameters
                if (hasSimilarRatio && isWidthSimilar && isHeightSimilar &&  hasSimilarResolution) {
                    return true;
                }
                //: Else [false]
            } catch (Exception exc) {
                safeTrace("CompareBoundingBoxes(Int32Rect, Int32Rect)", "exception occurs" + Environment.NewLine + exc.ToString());
                return false;
            }

            return false;
        }

        /// <summary>calculates the distance between the two anchor points. The Anchor Points have to be ordered</summary>
        /// <param name="top_left">the left anchor point of the ordered list</param>
        /// <param name="top_right">the right anchor point of the ordered list</param>
        /// <param name="bottom_left">the bottom left anchor point of the ordered list</param>
        /// <param name="bottom_right">the bottom right anchor point of the ordered list</param>
        /// <returns>distance between the two points</returns>
        /// <version>1.0.0.0</version>
        public static Double GetDistanceConnectedAnchorPoints(ConnectedLines top_left, ConnectedLines top_right, ConnectedLines bottom_left, ConnectedLines bottom_right) {
            // -1 marks that no distance could be measured. Callers get it for unsupported
            // detection patterns and for exceptions.
            Double retVal = -1;
            try {
                //case four base points detected
                if ((top_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    int distanceLeftVertical, distanceRightVertical, distanceUpperHorizontal, distanceLowerHorizontal;
                    distanceLeftVertical = CalculateVerticalDistance(top_left, bottom_left);
                    distanceRightVertical = CalculateVerticalDistance(top_right, bottom_right);
                    distanceUpperHorizontal = CalculateHorizontalDistance(top_left, top_right);
                    distanceLowerHorizontal = CalculateHorizontalDistance(bottom_left, bottom_right);

                    // The sum and the division are integer arithmetic, so the fraction is dropped
                    // before the value is widened to Double. For example, 401+400+400+400 = 1601
                    // gives 400, not 400.25.
                    retVal = (distanceLeftVertical + distanceRightVertical + distanceUpperHorizontal + distanceLowerHorizontal) / 4;
                }
                //case upper left basepoint missing
                else if ((top_left.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    //as the top left Point is missing distanceX cannot be calculated upwards directly. instead the upper right point is used to indicate the position
                    int distanceLeftVertical, distanceRightVertical, distanceUpperHorizontal, distanceLowerHorizontal;

                    // The missing corner is replaced by the diagonal or neighbouring detected
                    // mark, so each side is measured between the detected marks that remain. All
                    // four terms still enter the average.
                    distanceLeftVertical = CalculateVerticalDistance(top_right, bottom_left);
                    distanceRightVertical = CalculateVerticalDistance(top_right, bottom_right);
                    distanceUpperHorizontal = CalculateHorizontalDistance(bottom_left, top_right);
                    distanceLowerHorizontal = CalculateHorizontalDistance(bottom_left, bottom_right);

                    retVal = (distanceLeftVertical + distanceRightVertical + distanceUpperHorizontal + distanceLowerHorizontal) / 4;
                }
                //case upper right basepoint missing
                else if ((top_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    //as the upper right Point is missing distanceX cannot be calculated. instaed the upper left point is used to indicate the position
                    int distanceLeftVertical, distanceRightVertical, distanceUpperHorizontal, distanceLowerHorizontal;

                    distanceLeftVertical = CalculateVerticalDistance(top_left, bottom_left);
                    distanceRightVertical = CalculateVerticalDistance(top_left, bottom_right);
                    distanceUpperHorizontal = CalculateHorizontalDistance(top_left, bottom_right);
                    distanceLowerHorizontal = CalculateHorizontalDistance(bottom_left, bottom_right);

                    retVal = (distanceLeftVertical + distanceRightVertical + distanceUpperHorizontal + distanceLowerHorizontal) / 4;
                }
                //case lower left basepoint missing
                else if ((top_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    //as the lower left Point is missing distanceX cannot be calculated downwards directly. instaed the bottom right point is used to indicate the position
                    int distanceLeftVertical, distanceRightVertical, distanceUpperHorizontal, distanceLowerHorizontal;

                    distanceLeftVertical = CalculateVerticalDistance(top_left, bottom_right);
                    distanceRightVertical = CalculateVerticalDistance(top_right, bottom_right);
                    distanceUpperHorizontal = CalculateHorizontalDistance(top_left, top_right);
                    distanceLowerHorizontal = CalculateHorizontalDistance(top_left, bottom_right);

                    retVal = (distanceLeftVertical + distanceRightVertical + distanceUpperHorizontal + distanceLowerHorizontal) / 4;
                }
                //case lower right basepoint missing
                else if ((top_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    //as the lower right Point is missing distanceX cannot be calculated downwards directly. instaed the bottom left point is used to indicate the position


                    int distanceLeftVertical, distanceRightVertical, distanceUpperHorizontal, distanceLowerHorizontal;
                    distanceLeftVertical = CalculateVerticalDistance(top_left, bottom_left);
                    distanceRightVertical = CalculateVerticalDistance(top_right, bottom_left);
                    distanceUpperHorizontal = CalculateHorizontalDistance(top_left, top_right);
                    distanceLowerHorizontal = CalculateHorizontalDistance(bottom_left, top_right);

                    retVal = (distanceLeftVertical + distanceRightVertical + distanceUpperHorizontal + distanceLowerHorizontal) / 4;
                }
                //case upper right and lower left basepoints missing
                else if ((top_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    //as the upper right and lower left Points are missing distance cannot be calculated. instead the upper left and the lower right point are used to indicate the position


                    int distanceVertical, distanceHorizontal;
                    // With only one diagonal pair, each span is measured once across the diagonal
                    // and averaged over 2. This is integer division as well, so 801+800 gives 800.
                    distanceVertical = CalculateVerticalDistance(top_left, bottom_right);
                    distanceHorizontal = CalculateHorizontalDistance(top_left, bottom_right);

                    retVal = (distanceVertical + distanceHorizontal) / 2;
                } else if ((top_left.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (top_right.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_left.AnchorPointType != AnchorPointDetection.AnchorPointType.NOT_DETECTED)
                   && (bottom_right.AnchorPointType == AnchorPointDetection.AnchorPointType.NOT_DETECTED)) {
                    //as the upper left and lower right Points are missing distanceX cannot be calculated. instead the lower left and the upper right point are used to indicate the position

                    int distanceVertical, distanceHorizontal;
                    distanceVertical = CalculateVerticalDistance(top_right, bottom_left);
                    distanceHorizontal = CalculateHorizontalDistance(bottom_left, top_right);

                    retVal = (distanceVertical + distanceHorizontal) / 2;
                } else {
                    // Three or four missing marks, and the two-missing cases that share a side,
                    // are not handled and give -1.
                    return -1;
                } //: Else
            } catch (Exception exc) {
                safeTrace("GetDistanceConnectedAnchorPoints(ConnectedLines, ConnectedLines, ConnectedLines, ConnectedLines)", "exception occurs" + Environment.NewLine + exc.ToString());
                return -1;
            }

            return retVal;
        }

        /// <summary>calculates the distance between the two anchor points. The Anchor Points have to be ordered</summary>
        /// <param name="anchorpointlist">a list of the ordered anchor point sets</param>
        /// <returns>the distance regarding to rows and columns</returns>
        /// <version>1.0.0.0</version>
        public static Double GetDistanceConnectedAnchorPoints(AnchorPointList anchorpointlist) {
            Double distance = -1;
            try {
                //get the for anchor points of the list order 0 ,1, 2, 3
                if ((anchorpointlist.Count == 4)) {
                    ConnectedLines top_left = anchorpointlist[0];
                    ConnectedLines top_right = anchorpointlist[1];
                    ConnectedLines bottom_left = anchorpointlist[2];
                    ConnectedLines bottom_right = anchorpointlist[3];

                    //get the distance using the four anchor points
                    distance = GetDistanceConnectedAnchorPoints(top_left, top_right, bottom_left, bottom_right);
                }
            } catch (Exception exc) {
                safeTrace("GetDistanceConnectedAnchorPoints(AnchorPointList)", "exception occurs" + Environment.NewLine + exc.ToString());
                return -1;
            }

            return distance;
        }

        /// <summary>Get the intersection of two rectangles</summary>
        /// <param name="rect">rect.</param>
        /// <param name="bounds">ounding box.</param>
        /// <version>1.0.0.0</version>
        public static Int32Rect GetIntersection(Int32Rect rect, Int32Rect bounds) {
            // An all-zero bounds rect yields Empty without any arithmetic. A zero-size rect is not
            // filtered here, but it produces no positive width or height below.
            if (bounds.IsEmpty) { return Int32Rect.Empty; }
            int x, width, y, height;

            try {
                x = Math.Max(rect.X, bounds.X);
                y = Math.Max(rect.Y, bounds.Y);
                // Integer addition here is unchecked by default, so very large coordinates wrap
                // around rather than throw.
                width = Math.Min(rect.X + rect.Width, bounds.X + bounds.Width) - x;
                height = Math.Min(rect.Y + rect.Height, bounds.Y + bounds.Height) - y;

                // Rects that only touch at an edge give a width or height of 0 and fall through to
                // Empty, as do rects that do not overlap at all.
                if ((width > 0) && (height > 0)) {
                    return new Int32Rect(x, y, width, height);
                }                
            } catch (Exception exc) {
                safeTrace("GetIntersection(Int32Rect, Int32Rect)", "exception occurs" + Environment.NewLine + exc.ToString());
                return Int32Rect.Empty;
            }
           
            return Int32Rect.Empty;
        }

        /// <summary>Gets the rect.</summary>
        /// <returns>the rect.</returns>
        /// <param name="anchorpoint">anchorpoint.</param>
        /// <version>1.0.0.0</version>
        public static Int32Rect GetRect(ConnectedLines anchorpoint) {
            Int32Rect retVal = Int32Rect.Empty;
            Int32 max_X = Int32.MinValue;
            Int32 min_X = Int32.MaxValue;
            Int32 max_Y = Int32.MinValue;
            Int32 min_Y = Int32.MaxValue;

            try {
                // The result spans both lines of the corner mark. For example, a horizontal line
                // 10,20,50x5 and a vertical line 12,18,4x40 give the rect 10,18,50x40.
                min_X = Math.Min(anchorpoint.HorizontalLine.X, anchorpoint.VerticalLine.X);
                min_Y = Math.Min(anchorpoint.HorizontalLine.Y, anchorpoint.VerticalLine.Y);
                max_X = Math.Max(anchorpoint.HorizontalLine.X + anchorpoint.HorizontalLine.Width,
                    anchorpoint.VerticalLine.X + anchorpoint.VerticalLine.Width);
                max_Y = Math.Max(anchorpoint.HorizontalLine.Y + anchorpoint.HorizontalLine.Height,
                    anchorpoint.VerticalLine.Y + anchorpoint.VerticalLine.Height);
                // The sentinels are overwritten unconditionally above, so this only takes the else
                // branch when a computed coordinate happens to equal an extreme Int32 value.
                if ((min_X != Int32.MaxValue) && (min_Y != Int32.MaxValue) && (max_X != Int32.MinValue) && (max_Y != Int32.MinValue)) {
                    retVal = new Int32Rect(min_X, min_Y, max_X - min_X, max_Y - min_Y);
                } else {
                    retVal = new Int32Rect();
                } // : Else
            } catch (Exception exc) {
                safeTrace("GetRect(ConnectedLines)", "exception occurs" + Environment.NewLine + exc.ToString());
                return new Int32Rect();
            }

            return retVal;
        }

        /// <summary>Gets the rect.</summary>
        /// <returns>the rect</returns>
        /// <param name="anchorpointlist">anchorpointlist.</param>
        /// <version>1.0.0.0</version>
        public static Int32Rect GetRect(AnchorPointList anchorpointlist) {
            Int32Rect retVal = Int32Rect.Empty;
            Int32 i;
            Int32 max_X = Int32.MinValue;
            Int32 min_X = Int32.MaxValue;
            Int32 max_Y = Int32.MinValue;
            Int32 min_Y = Int32.MaxValue;

            try {
                // Negative start coordinates and non-positive end coordinates are skipped, so
                // lines lying partly off the page do not pull the box outward.
                for (i = 0; i < anchorpointlist.Count; i++) {
                    if ((anchorpointlist[i].HorizontalLine.X >= 0) && (anchorpointlist[i].HorizontalLine.X < min_X)) {
                        min_X = anchorpointlist[i].HorizontalLine.X;
                    }

                    if ((anchorpointlist[i].VerticalLine.X >= 0) && (anchorpointlist[i].VerticalLine.X < min_X)) {
                        min_X = anchorpointlist[i].VerticalLine.X;
                    }

                    if ((anchorpointlist[i].HorizontalLine.Y >= 0) && (anchorpointlist[i].HorizontalLine.Y < min_Y)) {
                        min_Y = anchorpointlist[i].HorizontalLine.Y;
                    }

                    if ((anchorpointlist[i].VerticalLine.Y >= 0) && (anchorpointlist[i].VerticalLine.Y < min_Y)) {
                        min_Y = anchorpointlist[i].VerticalLine.Y;
                    }

                    if (((anchorpointlist[i].HorizontalLine.X + anchorpointlist[i].HorizontalLine.Width) > 0) &&
                        ((anchorpointlist[i].HorizontalLine.X + anchorpointlist[i].HorizontalLine.Width) > max_X)) {
                        max_X = anchorpointlist[i].HorizontalLine.X + anchorpointlist[i].HorizontalLine.Width;
                    }

                    if (((anchorpointlist[i].VerticalLine.X + anchorpointlist[i].VerticalLine.Width) > 0) &&
                        ((anchorpointlist[i].VerticalLine.X + anchorpointlist[i].VerticalLine.Width) > max_X)) {
                        max_X = anchorpointlist[i].VerticalLine.X + anchorpointlist[i].VerticalLine.Width;
                    }

                    if (((anchorpointlist[i].HorizontalLine.Y + anchorpointlist[i].HorizontalLine.Height) > 0) &&
                        ((anchorpointlist[i].HorizontalLine.Y + anchorpointlist[i].HorizontalLine.Height) > max_Y)) {
                        max_Y = anchorpointlist[i].HorizontalLine.Y + anchorpointlist[i].HorizontalLine.Height;
                    }

                    if (((anchorpointlist[i].VerticalLine.Y + anchorpointlist[i].VerticalLine.Height) > 0) &&
                        ((anchorpointlist[i].VerticalLine.Y + anchorpointlist[i].VerticalLine.Height) > max_Y)) {
                        max_Y = anchorpointlist[i].VerticalLine.Y + anchorpointlist[i].VerticalLine.Height;
                    }
                } // : for (i = 0; i < anchorpointlist.Count; i++)

                // An empty list, or one whose lines were all skipped, leaves the sentinels in
                // place and yields the all-zero rect.
                if ((min_X != Int32.MaxValue) && (min_Y != Int32.MaxValue) && (max_X != Int32.MinValue) && (max_Y != Int32.MinValue)) {
                    retVal = new Int32Rect(min_X, min_Y, max_X - min_X, max_Y - min_Y);
                } else {
                    retVal = new Int32Rect(0, 0, 0, 0);
                } // : Else
            } catch (Exception exc) {
                safeTrace("GetRect(AnchorPointList)", "exception occurs" + Environment.NewLine + exc.ToString());
                return new Int32Rect();
            }

            return retVal;
        }

        /// <summary>Gets the rect.</summary>
        /// <returns>The rect.</returns>
        /// <param name="textpoint">textpoint.</param>
        /// <version>1.0.0.0</version>
        public static Int32Rect GetRect(xFuzzyString textpoint) {
            Int32Rect retVal = Int32Rect.Empty;

            try {
                retVal = new Int32Rect(
                    textpoint.BoundingBox.X,
                    textpoint.BoundingBox.Y,
                    textpoint.BoundingBox.Width,
                    textpoint.BoundingBox.Height);
            } catch (Exception exc) {
                safeTrace("GetRect(xFuzzyString)", "exception occurs" + Environment.NewLine + exc.ToString());
                return new Int32Rect();
            }

            return retVal;
        }

        /// <summary>Gets the rect.</summary>
        /// <returns>the rect.</returns>
        /// <param name="textpointlist">textpointlist.</param>
        /// <version>1.0.0.0</version>
        public static Int32Rect GetRect(TextPointList textpointlist) {
            Int32 left, right, top, bottom;
            Int32Rect retVal = Int32Rect.Empty;

            try {
                // The four text regions are used by role, not by position: item 0 gives the top,
                // item 1 the left, item 2 the right edge and item 3 the bottom edge. Any count
                // other than 4 returns Empty.
                if (textpointlist.Count == 4) {
                    top = textpointlist[0].BoundingBox.Y;
                    left = textpointlist[1].BoundingBox.X;
                    right = textpointlist[2].BoundingBox.X + textpointlist[2].BoundingBox.Width;
                    bottom = textpointlist[3].BoundingBox.Y + textpointlist[3].BoundingBox.Height;

                    retVal = new Int32Rect(left, top, right - left, bottom - top);
                }
            } catch (Exception exc) {
                safeTrace("GetRect(TextPointList)", "exception occurs" + Environment.NewLine + exc.ToString());
                return new Int32Rect();
            }

            return retVal;
        }

        /// <summary>Intersectses two rect.</summary>
        /// <returns><c>true</c>, if with was intersectsed, <c>false</c> otherwise.</returns>
        /// <param name="a">the first rect.</param>
        /// <param name="b">the second rect.</param>
        /// <version>1.0.0.0</version>
        public static bool IntersectsWith(Int32Rect a, Int32Rect b) {
            try {
                // Comparisons are strict, so rects sharing only an edge do not intersect. A rect
                // with zero or negative width or height never intersects anything.
                return (PositiveRect(a) && PositiveRect(b)) && a.X < b.X + b.Width &&
                    a.X + a.Width > b.X &&
                    a.Y < b.Y + b.Height &&
                    a.Y + a.Height > b.Y;
            } catch (Exception exc) {
                safeTrace("IntersectsWith(Int32Rect, Int32Rect)", "exception occurs" + Environment.NewLine + exc.ToString());
                return false;
            }
        }

        /// <summary>Intersectses the with.</summary>
        /// <returns><c>true</c>, if with was intersectsed, <c>false</c> otherwise.</returns>
        /// <param name="p">Point.</param>
        /// <param name="rect">rect.</param>
        /// <version>1.0.0.0</version>
        public static bool IntersectsWith(Point p, Int32Rect rect) {
            Boolean pointIsPositive, rectIsPositive;
            bool retVal = false;

            try {
                rectIsPositive = ((rect != Int32Rect.Empty) && (rect.Width > 0) && (rect.Height > 0));
                // Points with a negative coordinate are always rejected, even when the rect itself
                // extends into negative space.
                pointIsPositive = ((0 <= p.X) && (0 <= p.Y));
                if (!(rectIsPositive) || !(pointIsPositive)) { 
                    return false; 
                } //: Else

                // Unlike the rect overload, the edges are inclusive, so a point lying on the
                // border counts as inside.
                retVal = ((rect.X <= p.X) && (p.X <= rect.X + rect.Width)
                            && (rect.Y <= p.Y) && (p.Y <= rect.Y + rect.Height));
            } catch (Exception exc) {
                safeTrace("IntersectsWith(Point, Int32Rect)", "exception occurs" + Environment.NewLine + exc.ToString());
                return false;
            }

            return retVal;
        }

        /// <summary>Calculates the distance between two Edges as defined in the blueprint</summary>
        /// <returns> distance in pixels</returns>
        /// <param name="anchorLeft">anchorpoint.</param>
        /// <param name="anchorRight">anchorpoint2.</param>
        /// <version>1.0.0.0</version>
        private static int CalculateHorizontalDistance(ConnectedLines anchorLeft, ConnectedLines anchorRight) {
            int retVal = -1;
            try {
                // The span runs from the leftmost edge of the left mark to the rightmost edge of
                // the right mark, so it includes the thickness of both marks. The absolute value
                // keeps it non-negative when the marks are passed in reverse order.
                int left = Math.Min(anchorLeft.HorizontalLine.X, anchorLeft.VerticalLine.X);
                retVal = Math.Abs(Math.Max(anchorRight.HorizontalLine.X + anchorRight.HorizontalLine.Width, anchorRight.VerticalLine.X + anchorRight.VerticalLine.Width) - left);
            } catch (Exception exc) {
                safeTrace("CalculateHorizontalDistance(ConnectedLines, ConnectedLines)", "exception occurs" + Environment.NewLine + exc.ToString());
                return -1;
            }

            return retVal;
        }

        /// <summary>Calculates the distance between the top and bottom line.</summary>
        /// <returns>distance in pixel</returns>
        /// <param name="anchorTop">the upper anchor point</param>
        /// <param name="anchorBottom">the lower anchor point</param>
        /// <version>1.0.0.0</version>
        private static int CalculateVerticalDistance(ConnectedLines anchorTop, ConnectedLines anchorBottom) {
            int retVal = -1;
            
            try {
                // This mirrors the horizontal case on the Y axis, from the top edge of the upper
                // mark to the bottom edge of the lower mark.
                int top = Math.Min(anchorTop.HorizontalLine.Y, anchorTop.VerticalLine.Y);
                retVal = Math.Abs(Math.Max(anchorBottom.HorizontalLine.Y + anchorBottom.HorizontalLine.Height, anchorBottom.VerticalLine.Y + anchorBottom.VerticalLine.Height) - top);
            } catch (Exception exc) {
                safeTrace("CalculateVerticalDistance(ConnectedLines, ConnectedLines)", "exception occurs" + Environment.NewLine + exc.ToString());
                return -1;
            }

            return retVal;
        }

        /// <summary>provide the positive size of the rectangle</summary>
        /// <param name="rect">the rectangle to be tested</param>
        /// <returns>true if position is positive</returns>
        /// <version>1.0.0.0</version>
        private static bool PositiveRect(Int32Rect rect) {
            try {
                return (rect.Width > 0) && (rect.Height > 0);
            } catch (Exception exc) {
                safeTrace("PositiveRect(Int32Rect)", "exception occurs" + Environment.NewLine + exc.ToString());
                return false;
            }
        }

        // fields
        private static Double _BOUND_LOWER = Parameters.BOUND_LOWER;
        /// <summary>
        /// These bounds are read from Parameters once, when the type is initialised. Later changes
        /// to Parameters are not seen here.
        /// </summary>
        private static Double _BOUND_MID = Parameters.BOUND_MID;
        private static Double _BOUND_UPPER = Parameters.BOUND_UPPER;


    } // : GeometryAndMath
} // : BRAROZO.X4D.Design2.Utilities
