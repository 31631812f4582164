/*
 * Checks whether a detected anchor mark lies on the correct side of a reference mark, given the
 * candidate's type. There is one check for each kind of reference named by the method: cross, the
 * four edges, and the top left and top right corners. Each check walks an if/else chain on the
 * candidate's AnchorPointType. On each axis it applies either a one-sided rule on VerticalLine.X
 * or HorizontalLine.Y, or a two-sided tolerance of thresholdOffset. A type with no branch gives
 * false, and so does any exception, which is passed to safeTrace instead of being thrown. Two
 * further static helpers pick the first matching pair of mark combinations and drop marks that
 * have no partner. No member keeps state between calls.
 */
using System;
using System.Windows;
using System.Windows.Controls;

using BRAROZO.X4D.LineDetection;
using BRAROZO.X4D.PEXParameters;
using BRAROZO.X4D.Serializer;
using System.Xml.Serialization;
using BRAROZO.X4D.CAT;

namespace BRAROZO.X4D.Design2.Utilities
{
    /// <summary>
    /// Share useful methods for anchor points calculation
    /// </summary>
    public partial class AnchorPoints
    {
        #region Get Coordinate


        /// <summary>
        /// This function will check whether the relative position of anchor point "*_anchorpoint", appears correctly with "*_reference_anchorpoint"
        /// </summary>
        private static bool CheckCoordinates_reference_cross(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, NextPartnerType partnerType, double thresholdOffset)
        {
            // The result starts true and each failed rule only clears it, so all rules for the
            // matched type are checked. A type with no branch is rejected by the final else.
            bool Correct_Position = true;
            // Every read of the two marks' lines is inside this try, so a failure there ends up in
            // the catch below and never leaves the method.
            try
            {

                #region top left anchor point
                // Comparisons use VerticalLine.X as the mark's column and HorizontalLine.Y as its
                // row. The rules read as if Y grows downward, as in image pixels. A top left mark
                // must sit at or left of and at or above the reference. Equal coordinates pass
                // because the tests are strict.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopLeftAnchorPoint)
                {
                    // A top left mark fails when it lies right of the reference column. With a
                    // reference X of 200, a candidate at X 200 or 150 passes and one at X 201
                    // fails.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    // The row rule is tested even when the column rule has already failed. The
                    // caller only gets the combined flag and does not learn which rule broke.
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }

                }
                #endregion
                #region top right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopRightAnchorPoint)
                {
                    // A top right mark mirrors the column rule. It fails only when its X is
                    // smaller than the reference X, so it must lie at or right of the reference.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    // The row rule matches the top left case: a Y greater than the reference Y,
                    // which is lower in the image, fails.
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint)
                {
                    // Bottom left keeps the top left column rule but flips the row rule, so the
                    // mark must lie at or below the reference row.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    // With a reference Y of 500, a bottom left mark at Y 500 or 640 passes and one
                    // at Y 499 fails.
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint)
                {
                    // Bottom right flips the rule on both axes, so the mark must lie at or right
                    // of and at or below the reference.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region top anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint)
                {
                    // A mark centred on the reference axis must line up within thresholdOffset
                    // pixels. For example, with a threshold of 5, X values of 100 and 104 pass,
                    // while 100 and 106 fail. Only the other axis uses a one-sided rule.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    // The row rule for a top mark is one-sided. A top mark far above the reference
                    // still passes, as long as its X stays within the tolerance.
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint)
                {
                    // A left mark takes the one-sided column rule of the left corners and the
                    // tolerance on the row. This is the top mark case with the axes swapped.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    // The tolerance test is a strict greater-than, so a difference of exactly
                    // thresholdOffset still passes. With a threshold of 5, Y 300 against a
                    // reference Y of 305 passes.
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint)
                {
                    // A right mark mirrors the left mark. It must lie at or right of the reference
                    // column and on its row within the tolerance.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint)
                {
                    // A bottom mark mirrors the top mark. Its column must be within the tolerance
                    // and its row at or below the reference.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region Reference is cross shape
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross)
                {
                    // For a cross mark the side comes from partnerType rather than the mark type.
                    // A partnerType outside Top, Left, Right and Bottom sets no rule, so the cross
                    // is accepted.
                    if (partnerType == NextPartnerType.Top)
                    {
                        // partnerType Top applies exactly the two rules of the IsTopAnchorPoint
                        // branch to the cross mark.
                        if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                        {
                            Correct_Position = false;
                        }
                        if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                        {
                            Correct_Position = false;
                        }
                    }
                    else if (partnerType == NextPartnerType.Left)
                    {
                        // partnerType Left applies the IsLeftAnchorPoint rules. The cross must lie
                        // at or left of the reference column, with its row within the tolerance.
                        if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                        {
                            Correct_Position = false;
                        }
                        if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                        {
                            Correct_Position = false;
                        }
                    }
                    else if (partnerType == NextPartnerType.Right)
                    {
                        // partnerType Right applies the IsRightAnchorPoint rules. The cross must
                        // lie at or right of the reference column, with its row within the
                        // tolerance.
                        if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                        {
                            Correct_Position = false;
                        }
                        if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                        {
                            Correct_Position = false;
                        }
                    }
                    else if (partnerType == NextPartnerType.Bottom)
                    {
                        // partnerType Bottom applies the IsBottomAnchorPoint rules. The column
                        // must be within the tolerance and the row at or below the reference.
                        if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                        {
                            Correct_Position = false;
                        }
                        if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                        {
                            Correct_Position = false;
                        }
                    }


                }
                #endregion
                else
                {
                    // This branch is reached only by a type that matches none of the branches
                    // above. Any AnchorPointType value added later is rejected here until it gets
                    // its own branch.
                    Correct_Position = false;
                }
            }
            catch (Exception exc)
            {
                // The trace entry is labelled with the method name and its parameter types,
                // followed by the full exception text.
                safeTrace("CheckCoordinates_reference_cross(ConnectedLines, ConnectedLines, NextPartnerType, double)", "exception occurs\r\n" + exc.ToString());
                // Returning false means the caller cannot tell a thrown exception from an ordinary
                // failed position check.
                return false;
            }
            // True here means that every rule of the matched branch held, or that a cross mark met
            // a partnerType with no rules.
            return Correct_Position;
        }
        /// <summary>
        /// The reference is a bottom edge mark. Bottom marks must share its row within
        /// thresholdOffset, while every other type must lie at or above it. Top and cross marks
        /// must also share its column within the tolerance.
        /// </summary>
        private static bool CheckCoordinates_reference_edge_bottom(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, double thresholdOffset)
        {
            // As in the other checks, the flag only ever moves from true to false.
            bool Correct_Position = true;
            try
            {
                #region top left or left anchor point
                // Left marks are grouped with top left marks here, so a left mark gets a one-sided
                // row rule rather than a row tolerance.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint)
                {
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    // With a reference Y of 900, a top left or left mark at Y 880 passes and one
                    // at Y 905 fails.
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region top or cross shape anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross)
                {
                    // Top and cross marks must share the reference column. With a threshold of 5
                    // and a reference X of 400, X 396 passes and X 394 fails.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region top right or right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint)
                {
                    // Top right and right marks must lie at or right of the reference column.
                    // Their rows must still be at or above the reference.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint)
                {
                    // A bottom left mark must lie at or left of the reference and share its row
                    // within the tolerance.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint)
                {
                    // A bottom right mark mirrors the bottom left one. It must lie at or right of
                    // the reference, with its row within the tolerance.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom anchor point
                else if (anchorPoint.AnchorPointType== AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint)
                {
                    // A bottom mark checks only the row. Its column may lie on either side of the
                    // reference.
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                else
                {
                    // Any AnchorPointType not named in the branches above fails this check.
                    Correct_Position = false;
                }
            }
            catch (Exception exc)
            {
                safeTrace("CheckCoordinates_reference_edge_bottom(ConnectedLines, ConnectedLines, double)", "exception occurs\r\n" + exc.ToString());
                // As in every check here, the exception is swallowed after tracing, and the caller
                // sees only false.
                return false;
            }
            return Correct_Position;
        }
        /// <summary>
        /// The reference is a left edge mark. Left, top left and bottom left marks must share its
        /// column within thresholdOffset. Every other type must lie at or right of it.
        /// </summary>
        private static bool CheckCoordinates_reference_edge_left(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, double thresholdOffset)
        {
            bool Correct_Position = true;
            try
            {
                #region top left anchor point
                // A top left mark shares the reference's left column, so its X must be within the
                // tolerance. Its row must also be at or above the reference.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopLeftAnchorPoint)
                {
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint)
                {
                    // A bottom left mark also shares the column within the tolerance, but it must
                    // lie at or below the reference row.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    // With a reference Y of 600, a bottom left mark at Y 610 passes and one at Y
                    // 590 fails.
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }

                #endregion
                #region top right or top anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint)
                {
                    // Top right and top marks are not on the reference column, so only one-sided
                    // rules apply. They must lie at or right of and at or above the reference.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }

                }
                #endregion
                #region right or cross shape anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross)
                {
                    // Right and cross marks must lie at or right of the reference and on its row
                    // within the tolerance. With a threshold of 5 and a reference Y of 300, Y 305
                    // passes and Y 306 fails.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right or bottom anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint)
                {
                    // Bottom right and bottom marks use one-sided rules on both axes. They must
                    // lie at or right of and at or below the reference.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint)
                {
                    // A left mark checks only the column. Its row may lie above or below the
                    // reference.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                else
                {
                    // Types without a branch, including any added later, are rejected here.
                    Correct_Position = false;
                }
            }
            catch (Exception exc)
            {
                safeTrace("CheckCoordinates_reference_edge_left(ConnectedLines, ConnectedLines, double)", "exception occurs\r\n" + exc.ToString());
                return false;
            }
            return Correct_Position;
        }
        /// <summary>
        /// This mirrors the left edge check. Right-side types must share the reference column
        /// within thresholdOffset, and all others must lie at or left of it.
        /// </summary>
        private static bool CheckCoordinates_reference_edge_right(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, double thresholdOffset)
        {
            bool Correct_Position = true;
            try
            {
                #region top left or top anchor point
                // Top left and top marks must lie at or left of the reference column and at or
                // above its row.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint)
                {
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region top right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopRightAnchorPoint)
                {
                    // A top right mark shares the reference column. With a reference X of 1200 and
                    // a threshold of 5, X 1195 passes and X 1194 fails, and its row must be at or
                    // above.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region left or cross shape anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross)
                {
                    // Left and cross marks must lie at or left of the reference column and on its
                    // row within the tolerance.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left or bottom anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint)
                {
                    // Bottom left and bottom marks use one-sided rules only. They must lie at or
                    // left of and at or below the reference.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint)
                {
                    // A bottom right mark shares the reference column within the tolerance and
                    // must lie at or below the reference row.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint)
                {
                    // A right mark checks only the column, so any row is accepted.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                else
                {
                    // Any type not handled above fails the check.
                    Correct_Position = false;
                }
            }
            catch (Exception exc)
            {
                safeTrace("CheckCoordinates_reference_edge_right(ConnectedLines, ConnectedLines, double)", "exception occurs\r\n" + exc.ToString());
                return false;
            }
            return Correct_Position;
        }
        /// <summary>
        /// The reference is a top edge mark. Top types must share its row within thresholdOffset,
        /// and all others must lie at or below it. Cross and bottom marks must also share its
        /// column within the tolerance.
        /// </summary>
        private static bool CheckCoordinates_reference_edge_top(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, double thresholdOffset)
        {
            bool Correct_Position = true;
            try
            {
                #region top left anchor point
                // A top left mark shares the top row, so its Y is matched within the tolerance.
                // Only its column is one-sided, at or left of the reference.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopLeftAnchorPoint)
                {
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region top right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopRightAnchorPoint)
                {
                    // A top right mark also shares the row within the tolerance, but it must lie
                    // at or right of the reference column.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left or left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint)
                {
                    // Bottom left and left marks are treated alike. They must lie at or left of
                    // and at or below the reference.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right or right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint)
                {
                    // Bottom right and right marks must lie at or right of and at or below the
                    // reference.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region cross shape or bottom anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint)
                {
                    // Cross and bottom marks must share the reference column within the tolerance
                    // and lie at or below its row. With a reference Y of 100, a bottom mark at Y
                    // 95 fails however close its X is.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region top anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint)
                {
                    // A top mark checks only the row, so any column is accepted.
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                else
                {
                    // Types with no branch are rejected here.
                    Correct_Position = false;
                }
            }
            catch (Exception exc)
            {
                safeTrace("CheckCoordinates_reference_edge_top(ConnectedLines, ConnectedLines, double)", "exception occurs\r\n" + exc.ToString());
                return false;
            }
            return Correct_Position;
        }
        /// <summary>
        /// The reference is a top left corner. Marks on the same top row must share its Y within
        /// thresholdOffset, and marks on the same left column must share its X. Everything else
        /// must lie at or right of and at or below it. A top left mark has no branch here and is
        /// rejected.
        /// </summary>
        private static bool CheckCoordinates_reference_top_left(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, double thresholdOffset)
        {
            bool Correct_Position = true;

            try
            {
                #region top right or top anchor point
                // Top right and top marks share the reference's top row. X must be at or right of
                // the reference and Y within the tolerance.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint)
                {
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    // With a threshold of 5 and a reference Y of 120, a top right mark at Y 115 or
                    // 125 passes and one at Y 126 fails.
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left or left anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint)
                {
                    // Bottom left and left marks share the reference's left column. X must be
                    // within the tolerance and Y at or below the reference.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right, right, bottom or cross anchor
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross)
                {
                    // These four types only need to lie in the quadrant at or right of and at or
                    // below the reference, with no tolerance on either axis. Equal coordinates
                    // pass.
                    if (anchorPoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                else
                {
                    // Any type not listed in the branches above, whether it exists now or is added
                    // later, fails here.
                    Correct_Position = false;
                }
            }
            catch (Exception exc)
            {
                safeTrace("CheckCoordinates_reference_top_left(ConnectedLines, ConnectedLines, double)", "exception occurs\r\n" + exc.ToString());
                // Like every check in this file, an exception turns into a plain false after
                // tracing.
                return false;
            }
            return Correct_Position;
        }
        /// <summary>
        /// The reference is a top right corner, mirroring the top left check. A top right mark has
        /// no branch here and is rejected.
        /// </summary>
        private static bool CheckCoordinates_reference_top_right(ConnectedLines reference_anchorpoint, ConnectedLines anchorPoint, double thresholdOffset)
        {
            bool Correct_Position = true;

            try
            {
                #region top left or top anchor point
                // Top left and top marks share the top row. X must be at or left of the reference
                // and Y within the tolerance.
                if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsTopAnchorPoint)
                {
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (Math.Abs(anchorPoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom left, left, bottom, cross anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsLeftAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsCross)
                {
                    // Bottom left, left, bottom and cross marks only need to lie at or left of and
                    // at or below the reference.
                    if (anchorPoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                #region bottom right or right anchor point
                else if (anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsBottomRightAnchorPoint ||
                        anchorPoint.AnchorPointType == AnchorPointDetection.AnchorPointType.IsRightAnchorPoint)
                {
                    // Bottom right and right marks share the right column, with X within the
                    // tolerance and Y at or below. With a reference X of 1500 and a threshold of
                    // 5, X 1505 passes and X 1506 fails.
                    if (Math.Abs(anchorPoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
                    {
                        Correct_Position = false;
                    }
                    if (anchorPoint.HorizontalLine.Y < reference_anchorpoint.HorizontalLine.Y)
                    {
                        Correct_Position = false;
                    }
                }
                #endregion
                else
                {
                    // Types with no branch fail the check.
                    Correct_Position = false;
                }

            }
            catch (Exception exc)
            {
                safeTrace("CheckCoordinates_reference_top_right(ConnectedLines, ConnectedLines, double)", "exception occurs\r\n" + exc.ToString());
                return false;
            }
            return Correct_Position;
        }

        /// <summary>
        /// [Obsolete] Find the combination in the list which has the biggest bounding box size and returns the index.
        /// index = [index_list_reference, index_list_comparing]
        /// </summary>
        private static int[] FindBiggestMatchingTriangleOrBox(AnchorPointCombinationList list_reference, AnchorPointCombinationList list_comparing)
        {

            // The result stays {-1, -1} when the loops end without a match. This differs from the
            // null returned for an empty box or an exception, so callers must check for null
            // before reading the two indices.
            int[] result = new int[] { -1, -1 };
            AnchorPointList referencingAnchorPointList = new AnchorPointList();
            AnchorPointList comparingAnchorPointList = new AnchorPointList();
            try
            {

                Int32Rect rectReference;
                Int32Rect rectComparing;
                int i, j;
                // The scan runs in list order and returns the first pair whose boxes compare
                // equal, with the reference list as the outer loop. Reordering either list changes
                // which pair is chosen.
                for (i = 0; i < list_reference.Count; i++)
                {

                    // The reference box is rebuilt at each outer step. Each comparing box is
                    // rebuilt once per reference entry, so GetRect runs list_reference.Count times
                    // list_comparing.Count times on the comparing list.
                    rectReference = GeometryAndMath.GetRect(list_reference[i]);
                    // An empty box anywhere stops the whole search with null, even if a later pair
                    // would match.
                    if (rectReference == Int32Rect.Empty)
                        return null;

                    // Every comparing entry is tried against reference i before i moves on. With
                    // two entries in each list and only (1, 0) matching, the pairs tried are (0,
                    // 0), (0, 1) and (1, 0), and {1, 0} is returned.
                    for (j = 0; j < list_comparing.Count; j++)
                    {
                        rectComparing = GeometryAndMath.GetRect(list_comparing[j]);
                        // An empty comparing box is reached only after the boxes before it have
                        // been compared, so a match earlier in the scan still returns its indices.
                        if (rectComparing == Int32Rect.Empty)
                            return null;
                        // Only the true or false answer of CompareBoundingBoxes decides a match,
                        // and the pair i, j is returned at once.
                        if (GeometryAndMath.CompareBoundingBoxes(rectReference, rectComparing))
                        {
                            result = new int[] { i, j };
                            return result;
                        }
                    }
                }


            }
            catch (Exception exc)
            {
                safeTrace("FindBiggestMatchingTriangleOrBox(AnchorPointCombinationList, AnchorPointCombinationList)", "exception occurs\r\n" + exc.ToString());
                // A failure inside GetRect or CompareBoundingBoxes also gives null, the same
                // result as an empty box.
                return null;
            }
            // This is reached when no pair matched, including when list_reference is empty. An
            // empty list_comparing also ends here, once every reference box has been built and
            // found non-empty.
            return result;
        }


        /// <summary>
        /// Remove anchor point which has no partner.
        /// </summary>
        private static void FindRelevantAnchorPoints_Check_AnchorPoint_Have_Partner(ref AnchorPointList relevantAnchorPointList, double thresholdOffset)
        {
            // The try wraps the whole loop, so a single exception ends the pass for every mark not
            // yet checked.
            try
            {
                // Count is read again at every step, so the bound shrinks as marks are removed and
                // the index never runs past the end.
                for (int i = 0; i < relevantAnchorPointList.Count; i++)
                {
                    Int32Rect horizontalLine = new Int32Rect(relevantAnchorPointList[i].HorizontalLine.X, relevantAnchorPointList[i].HorizontalLine.Y, relevantAnchorPointList[i].HorizontalLine.Width, relevantAnchorPointList[i].HorizontalLine.Height);
                    Int32Rect verticalLine = new Int32Rect(relevantAnchorPointList[i].VerticalLine.X, relevantAnchorPointList[i].VerticalLine.Y, relevantAnchorPointList[i].VerticalLine.Width, relevantAnchorPointList[i].VerticalLine.Height);
                    // HasPartnerAnchorPoints gets the list as already shortened by earlier
                    // removals in this pass, with the current mark still in it. Marks kept earlier
                    // are not checked again after a later removal, because only one pass is made.
                    if (!HasPartnerAnchorPoints(relevantAnchorPointList, relevantAnchorPointList[i], thresholdOffset) )
                    {
                        // The index steps back after RemoveAt so the item that shifted into slot i
                        // is checked next. Without this, one mark would be skipped after each
                        // removal. An empty list does nothing.
                        relevantAnchorPointList.RemoveAt(i);
                        // For example, with marks A, B and C where B has no partner, B is removed
                        // at i = 1. Then i drops to 0, the loop raises it back to 1, and C, now in
                        // slot 1, is checked next.
                        i--;
                    }
                }
            }
            catch (Exception exc)
            {
                // An exception is only traced, so the list may be left partly filtered.
                safeTrace("FindRelevantAnchorPoints_Check_AnchorPoint_Have_Partner(ref AnchorPointList, double)", "exception occurs\r\n" + exc.ToString());
            }
        } 
        #endregion
    }
}
