/*
 * Builds four-point anchor combinations around one starting anchor, for a right-edge case and a
 * top-edge case. Each method looks from the starting anchor in two directions for partner anchors
 * of allowed types through SearchNextAnchorPoint. It then looks from those partners for a closing
 * point whose allowed types depend on which partners were found. Each four-element set goes to
 * AddToResultList with minDistCombination, and an absent partner or closing point is filled with a
 * fresh element of type PNP_ANCHOR_CORNER. Both methods add into the caller's resultList by ref
 * and return it, or return null when any search returns null or an exception is caught.
 */
using System;
using System.Collections.Generic;
using System.Linq;


using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.LineDetection;


namespace BRAROZO.X4D.Design2.Utilities
{
    public partial class AnchorPoints
    {
        /// <summary>
        /// Fills the caller's resultList by ref and returns it, or returns null when a search
        /// returns null or an exception is caught. Additions made before a null return are not
        /// undone. AddToResultList gets the slots in the order closing point, right partner, left
        /// partner, starting anchor, which differs from the top-edge method.
        /// </summary>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_edge_right(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            // Partners of right-side types found from the starting anchor; an empty list selects
            // one of the one-sided branches below.
            AnchorPointList right_list = new AnchorPointList();
            AnchorPointList left_list = new AnchorPointList();

            // Holds only the starting anchor, so parent_list[0] is the anchorpoint argument
            // throughout.
            AnchorPointList parent_list = new AnchorPointList();
            AnchorPointList tmp_list = new AnchorPointList();

            try
            {
                // One type filter reused for every search; it is cleared before each refill so
                // types from an earlier search do not carry over.
                List<AnchorPointDetection.AnchorPointType> APTypes = new List<AnchorPointDetection.AnchorPointType>();

                parent_list.Add(anchorpoint);

                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM);
                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP);
                // Searches from the starting anchor in the Top direction on both sides, accepting
                // only the two right types just added.
                right_list = SearchNextAnchorPoint(anchorpointlist, parent_list[0], NextPartnerType.Top, parent_list[0], NextPartnerType.Top, APTypes, thresholdOffset);
                // A null list ends the whole method with null, unlike an empty list, which only
                // means no partner was found.
                if (right_list == null)
                    return null;

                APTypes.Clear();

                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP);
                // Same search from the starting anchor but in the Left direction, accepting only
                // the two left types.
                left_list = SearchNextAnchorPoint(anchorpointlist, parent_list[0], NextPartnerType.Left, parent_list[0], NextPartnerType.Left, APTypes, thresholdOffset);
                if (left_list == null)
                    return null;
                // Picks one of three cases by which partner lists are non-empty; when both are
                // empty no branch runs and resultList is returned unchanged.
                if (right_list.Count > 0 && left_list.Count > 0)
                {
                    for (int i = 0; i < right_list.Count; i++)
                    {
                        for (int j = 0; j < left_list.Count; j++)
                        {
                            // Each right/left pair gets its own filter, so the previous pair's
                            // type must be removed first.
                            APTypes.Clear();

                            // The pair's two types fix the single accepted type for the closing
                            // point. Example: a RIGHT_TOP right partner with a LEFT_BOTTOM left
                            // partner accepts only NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP. If the pair
                            // matches none of the four branches, the filter stays empty.
                            if (right_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM && left_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                            }
                            else if (right_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM && left_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP);
                            }
                            else if (right_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP && left_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP);
                            }
                            else if (right_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP && left_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_TOP_RIGHT_BOTTOM);
                            }
                                                              
                            // Closing point search: Left from the right partner and Top from the
                            // left partner, so it closes the shape opposite the starting anchor.
                            tmp_list = SearchNextAnchorPoint(anchorpointlist, right_list[i], NextPartnerType.Left, left_list[j], NextPartnerType.Top, APTypes, thresholdOffset);
                            if (tmp_list == null)
                                return null;

                            // Every closing point found makes one combination with the same right
                            // partner, left partner and starting anchor.
                            if (tmp_list.Count > 0)
                            {
                                for (int n = 0; n < tmp_list.Count; n++)
                                {
                                    AddToResultList(ref resultList, tmp_list[n], right_list[i], left_list[j], parent_list[0], minDistCombination);
                                }
                            }
                            else
                            {
                                //--> add element to result list even though there is a threshold offset - otherewise search for suitable element need to be completed
                                ConnectedLines element = new ConnectedLines();
                                // A new element of type PNP_ANCHOR_CORNER takes the closing
                                // point's slot, so AddToResultList still gets four elements.
                                element.AnchorPointType = AnchorPointDetection.AnchorPointType.PNP_ANCHOR_CORNER;
                                AddToResultList(ref resultList, element, right_list[i], left_list[j], parent_list[0], minDistCombination);
                            }
                        }
                    }
                }
                else if (right_list.Count > 0 && left_list.Count <= 0)
                {
                    // Only right partners exist: for each one the closing point is searched, and
                    // the left slot is filled by a CORNER element.
                    for (int i = 0; i < right_list.Count; i++)
                    {
                        APTypes.Clear();
                        // RIGHT_BOTTOM accepts both plain left types, RIGHT_TOP accepts both
                        // non-symmetric types; any other type leaves the filter empty.
                        if (right_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP);
                        }
                        else if (right_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_TOP_RIGHT_BOTTOM);
                        }

                        // Searches only from the right partner, in the Left direction on both
                        // sides.
                        tmp_list = SearchNextAnchorPoint(anchorpointlist, right_list[i], NextPartnerType.Left, right_list[i], NextPartnerType.Left, APTypes, thresholdOffset);
                        if (tmp_list == null)
                            return null;

                        // Unlike the two-partner case, nothing is added when no closing point is
                        // found, since two slots would then be placeholders.
                        for (int n = 0; n < tmp_list.Count; n++ )
                        {
                            ConnectedLines element = new ConnectedLines();
                            element.AnchorPointType = AnchorPointDetection.AnchorPointType.PNP_ANCHOR_CORNER;
                            // Slot order stays closing point, right, left, start, so the CORNER
                            // element sits in the left partner's slot.
                            AddToResultList(ref resultList, tmp_list[n], right_list[i], element, parent_list[0], minDistCombination);                            
                        }
                    }
                }
                else if (right_list.Count <= 0 && left_list.Count > 0)
                {
                    // Only left partners exist: mirrors the branch above, searching Top from each
                    // left partner and putting a CORNER element in the right slot.
                    for (int i = 0; i < left_list.Count; i++)
                    {
                        APTypes.Clear();
                        // Each left type accepts its own type again or the non-symmetric type with
                        // the matching left corner, for example LEFT_TOP accepts LEFT_TOP and
                        // NON_SYMMETRY_LEFT_TOP_RIGHT_BOTTOM.
                        if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP);
                        }
                        else if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_TOP);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_TOP_RIGHT_BOTTOM);
                        }

                        tmp_list = SearchNextAnchorPoint(anchorpointlist, left_list[i], NextPartnerType.Top, left_list[i], NextPartnerType.Top, APTypes, thresholdOffset);
                        if (tmp_list == null)
                            return null;

                        // As in the right-only branch, a left partner with no closing point adds
                        // nothing.
                        for (int n = 0; n < tmp_list.Count; n++)
                        {
                            ConnectedLines element = new ConnectedLines();
                            element.AnchorPointType = AnchorPointDetection.AnchorPointType.PNP_ANCHOR_CORNER;
                            AddToResultList(ref resultList, tmp_list[n], element, left_list[i], parent_list[0], minDistCombination);
                        }

                    }
                }

            }
            catch (Exception e)
            {
                // The exception is only traced; the caller sees null as it would from a failed
                // search.
                safeTrace("SearchConnectedAnchorPointReferences_edge_right(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + e.ToString());

                return null;
            }

            // Returns the same reference the caller passed by ref, now holding any added
            // combinations.
            return resultList;
        }
        /// <summary>
        /// Top-edge counterpart of the method above, with the same return and failure rules.
        /// Partners are searched Right and Bottom from the starting anchor, and AddToResultList
        /// gets the slots in the order starting anchor, left partner, bottom partner, closing
        /// point.
        /// </summary>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_edge_top(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            AnchorPointList left_list = new AnchorPointList();
            AnchorPointList bottom_list = new AnchorPointList();

            AnchorPointList parent_list = new AnchorPointList();
            AnchorPointList tmp_list = new AnchorPointList();

            try
            {
                List<AnchorPointDetection.AnchorPointType> APTypes = new List<AnchorPointDetection.AnchorPointType>();

                parent_list.Add(anchorpoint);

                // The partners searched in the Right direction are stored in left_list and must be
                // of these two types.
                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP);
                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP);
                left_list = SearchNextAnchorPoint(anchorpointlist, parent_list[0], NextPartnerType.Right, parent_list[0], NextPartnerType.Right, APTypes, thresholdOffset);
                if (left_list == null)
                    return null;

                APTypes.Clear();

                // Partners searched in the Bottom direction must be LEFT_BOTTOM or BOTTOM_LEFT.
                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT);
                bottom_list = SearchNextAnchorPoint(anchorpointlist, parent_list[0], NextPartnerType.Bottom, parent_list[0], NextPartnerType.Bottom, APTypes, thresholdOffset);
                if (bottom_list == null)
                    return null;

                // Same three-way choice as the right-edge method; with both lists empty,
                // resultList is returned unchanged.
                if (left_list.Count > 0 && bottom_list.Count > 0)
                {
                    for (int i = 0; i < left_list.Count; i++)
                    {
                        for (int j = 0; j < bottom_list.Count; j++)
                        {
                            APTypes.Clear();

                            // Pair-to-type table for the closing point. Example: a RIGHT_TOP
                            // partner with a BOTTOM_LEFT partner accepts only TOP_LEFT, and
                            // NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP with LEFT_BOTTOM accepts
                            // LEFT_BOTTOM.
                            if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP && bottom_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                            }
                            else if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP && bottom_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT);
                            }
                            else if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP && bottom_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM);
                            }
                            else if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP && bottom_list[j].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT)
                            {
                                APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_TOP_LEFT);
                            }
                                                              

                            // Closing point search: Bottom from the left_list partner and Right
                            // from the bottom_list partner.
                            tmp_list = SearchNextAnchorPoint(anchorpointlist, left_list[i], NextPartnerType.Bottom, bottom_list[j], NextPartnerType.Right, APTypes, thresholdOffset);
                            if (tmp_list == null)
                                return null;

                            if (tmp_list.Count > 0)
                            {
                                for (int n = 0; n < tmp_list.Count; n++)
                                {
                                    // The starting anchor goes first and the closing point last
                                    // here, the reverse of the right-edge method's order.
                                    AddToResultList(ref resultList, parent_list[0], left_list[i], bottom_list[j], tmp_list[n], minDistCombination);
                                }
                            }
                            else
                            {
                                //--> add element to result list even though there is a threshold offset - otherewise search for suitable element need to be completed
                                ConnectedLines element = new ConnectedLines();
                                // A CORNER element fills the closing point's slot so the pair is
                                // still recorded when no closing point is found.
                                element.AnchorPointType = AnchorPointDetection.AnchorPointType.PNP_ANCHOR_CORNER;
                                AddToResultList(ref resultList, parent_list[0], left_list[i], bottom_list[j], element, minDistCombination);
                            }
                        }
                    }
                }
                else if (left_list.Count > 0 && bottom_list.Count <= 0)
                {
                    // Only left_list partners exist: the bottom slot is filled by a CORNER
                    // element, and nothing is added for a partner without a closing point.
                    for (int i = 0; i < left_list.Count; i++)
                    {
                        APTypes.Clear();
                        // The accepted closing types depend on the partner's type; a type outside
                        // both branches leaves the filter empty.
                        if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT);
                        }
                        else if (left_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_TOP)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_TOP_LEFT);
                        }

                        // Searches only from this partner, in the Bottom direction on both sides.
                        tmp_list = SearchNextAnchorPoint(anchorpointlist, left_list[i], NextPartnerType.Bottom, left_list[i], NextPartnerType.Bottom, APTypes, thresholdOffset);
                        if (tmp_list == null)
                            return null;

                        for (int n = 0; n < tmp_list.Count; n++)
                        {
                            ConnectedLines element = new ConnectedLines();
                            element.AnchorPointType = AnchorPointDetection.AnchorPointType.PNP_ANCHOR_CORNER;
                            AddToResultList(ref resultList, parent_list[0], left_list[i], element, tmp_list[n], minDistCombination);
                        }
                    }
                }
                else if (left_list.Count <= 0 && bottom_list.Count > 0)
                {
                    // Only bottom_list partners exist: each is searched in the Right direction,
                    // and the left slot is filled by a CORNER element.
                    for (int i = 0; i < bottom_list.Count; i++)
                    {
                        APTypes.Clear();
                        // LEFT_BOTTOM accepts LEFT_BOTTOM or RIGHT_BOTTOM, while BOTTOM_LEFT
                        // accepts BOTTOM_LEFT or TOP_LEFT.
                        if (bottom_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_LEFT_BOTTOM);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_RIGHT_BOTTOM);
                        }
                        else if (bottom_list[i].AnchorPointType == AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT)
                        {
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_BOTTOM_LEFT);
                            APTypes.Add(AnchorPointDetection.AnchorPointType.PNP_ANCHOR_TOP_LEFT);
                        }

                        tmp_list = SearchNextAnchorPoint(anchorpointlist, bottom_list[i], NextPartnerType.Right, bottom_list[i], NextPartnerType.Right, APTypes, thresholdOffset);
                        if (tmp_list == null)
                            return null;

                        for (int n = 0; n < tmp_list.Count; n++)
                        {
                            ConnectedLines element = new ConnectedLines();
                            element.AnchorPointType = AnchorPointDetection.AnchorPointType.PNP_ANCHOR_CORNER;
                            // Slot order stays start, left, bottom, closing, so the CORNER element
                            // takes the left partner's place.
                            AddToResultList(ref resultList, parent_list[0], element, bottom_list[i], tmp_list[n], minDistCombination);
                        }

                    }
                }

            }
            catch (Exception e)
            {
                // Traced like the right-edge method, then reported to the caller as null.
                safeTrace("SearchConnectedAnchorPointReferences_edge_top(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + e.ToString());

                return null;
            }

            // Returns the caller's list reference with any combinations added.
            return resultList;
        }
    }
}
