/*
 * Builds candidate anchor-point combinations around one reference anchor point.
 * SearchNextAnchorPoint first finds partner points in two perpendicular directions, then finds a
 * closing point reached from those partners. Each method then branches on which partner lists are
 * non-empty. It passes every resulting set of four slots to AddToResultList with
 * minDistCombination, using Undefined placeholders for slots that have no point. A shared types
 * list is cleared and refilled before each search, so it only ever holds the types for the next
 * call. If any search returns null or an exception is thrown, the method returns null instead of
 * the list.
 */
using System;
using System.Collections.Generic;

using BRAROZO.X4D.LineDetection;
using BRAROZO.X4D.PEXParameters;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2.Utilities
{
    public partial class AnchorPoints
    {
        /// <summary>
        /// hs holds partners searched toward Top with Edge_Top or Edge_Bottom_Right requested, and
        /// vs holds partners searched toward Left with Edge_Left or Edge_Bottom_Left requested. The
        /// closing point is searched from both. Combinations go to AddToResultList in the order
        /// closing point, Top partner, Left partner, reference point, which is the reverse of the
        /// edge_left layout. The method returns resultList, or null on a null search result or an
        /// exception.
        /// </summary>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_edge_bottom(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            // These lists start empty but non-null. hs, vs and anchorpoints_hs are replaced by
            // search results, and vs_anchorpoints only wraps the reference point so it can be read
            // as vs_anchorpoints[0].
            AnchorPointList vs = new AnchorPointList();
            AnchorPointList vs_anchorpoints = new AnchorPointList();
            AnchorPointList anchorpoints_hs = new AnchorPointList();
            AnchorPointList hs = new AnchorPointList();
            try
            {
                // This one list is reused by every search below and is cleared before each refill,
                // otherwise types requested earlier would carry into the next search.
                List<AnchorPointDetection.AnchorPointType> types = new List<AnchorPointDetection.AnchorPointType>();
                vs_anchorpoints.Add(anchorpoint);

                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom_Right);
                // The reference point and the Top direction fill both origin slots, so this search
                // starts from the reference point alone; the paired search further down gives two
                // different origins.
                hs = SearchNextAnchorPoint(anchorpointlist, vs_anchorpoints[0], NextPartnerType.Top, vs_anchorpoints[0], NextPartnerType.Top, types, thresholdOffset);
                // A null result aborts the whole method with null, while an empty list is valid
                // and leads into one of the one-sided branches below.
                if (hs == null)
                {
                    return null;
                }

                types.Clear();
                types.Add(AnchorPointDetection.AnchorPointType.Edge_Left);
                types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom_Left);
                // Because types was cleared, this Left search asks only for Edge_Left or
                // Edge_Bottom_Left.
                vs = SearchNextAnchorPoint(anchorpointlist, vs_anchorpoints[0], NextPartnerType.Left, vs_anchorpoints[0], NextPartnerType.Left, types, thresholdOffset);
                if (vs == null)
                {
                    return null;
                }

                // Three cases follow, depending on which partner lists have entries; when both are
                // empty nothing is added and resultList comes back as it went in.
                if (hs.Count > 0 && vs.Count > 0)
                {
                    for (int i = 0; i < hs.Count; i++)
                    {
                        for (int j = 0; j < vs.Count; j++)
                        {
                            // The closing type follows from the pair: Edge_Top with Edge_Left
                            // gives Edge_Top, Edge_Top with Edge_Bottom_Left gives Edge_Top_Left,
                            // Edge_Bottom_Right with Edge_Left gives Edge_Bottom_Right, and
                            // Edge_Bottom_Right with Edge_Bottom_Left gives Edge_Bottom.
                            types.Clear();
                            if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                            }
                            else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Left);
                            }
                            else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Right && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom_Right);
                            }
                            else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Right && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom);
                            }

                            // The closing point is searched from the Top partner toward Left and
                            // from the Left partner toward Top, with the single type chosen above.
                            anchorpoints_hs = SearchNextAnchorPoint(anchorpointlist, hs[i], NextPartnerType.Left, vs[j], NextPartnerType.Top, types, thresholdOffset);
                            // This returns null from the method even when earlier pairs have
                            // already been handed to AddToResultList.
                            if (anchorpoints_hs == null)
                            {
                                return null;
                            }
                            // Each closing point found yields its own combination; when none is
                            // found, the pair is still recorded with an Undefined placeholder in
                            // the closing slot.
                            if (anchorpoints_hs.Count > 0)
                            {
                                for (int k = 0; k < anchorpoints_hs.Count; k++)
                                {
                                    AddToResultList(ref resultList, anchorpoints_hs[k], hs[i], vs[j], vs_anchorpoints[0], minDistCombination);
                                }
                            }
                            else
                            {
                                ConnectedLines emptyAnchorPoint = new ConnectedLines();
                                emptyAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Undefined;
                                AddToResultList(ref resultList, emptyAnchorPoint, hs[i], vs[j], vs_anchorpoints[0], minDistCombination);
                            }
                        }
                    }
                }
                else if (hs.Count > 0 && vs.Count <= 0)
                {
                    // Only Top partners exist here, so the Left slot gets an Undefined placeholder
                    // and the closing point is searched toward Left from each Top partner alone.
                    for (int i = 0; i < hs.Count; i++)
                    {
                        types.Clear();
                        // Without a Left partner the closing type can't be narrowed to one, so
                        // both types the pairing table allows are requested; for example, Edge_Top
                        // allows Edge_Top (with Edge_Left) or Edge_Top_Left (with
                        // Edge_Bottom_Left).
                        if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Left);
                        }
                        else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Right)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom_Right);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom);
                        }

                        anchorpoints_hs = SearchNextAnchorPoint(anchorpointlist, hs[i], NextPartnerType.Left, hs[i], NextPartnerType.Left, types, thresholdOffset);
                        if (anchorpoints_hs == null)
                        {
                            return null;
                        }
                        // Unlike the two-sided case, a Top partner with no closing point adds
                        // nothing to the result.
                        for (int j = 0; j < anchorpoints_hs.Count; j++)
                        {
                            ConnectedLines emptyAnchorPoint = new ConnectedLines();
                            emptyAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Undefined;
                            AddToResultList(ref resultList, anchorpoints_hs[j], hs[i], emptyAnchorPoint, vs_anchorpoints[0], minDistCombination);
                        }
                    }
                }
                else if (hs.Count <= 0 && vs.Count > 0)
                {
                    // This mirrors the branch above: only Left partners exist, so the Top slot
                    // gets an Undefined placeholder and the closing point is searched toward Top
                    // from each Left partner.
                    for (int i = 0; i < vs.Count; i++)
                    {
                        types.Clear();
                        // Edge_Left allows Edge_Top or Edge_Bottom_Right as the closing type, and
                        // Edge_Bottom_Left allows Edge_Top_Left or Edge_Bottom, taken from the
                        // same pairing table.
                        if (vs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Left)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom_Right);
                        }
                        else if (vs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Left)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Left);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom);
                        }

                        anchorpoints_hs = SearchNextAnchorPoint(anchorpointlist, vs[i], NextPartnerType.Top, vs[i], NextPartnerType.Top, types, thresholdOffset);
                        if (anchorpoints_hs == null)
                        {
                            return null;
                        }
                        // As in the Top-only branch, a Left partner with no closing point yields
                        // no combination.
                        for (int j = 0; j < anchorpoints_hs.Count; j++)
                        {
                            ConnectedLines emptyAnchorPoint = new ConnectedLines();
                            emptyAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Undefined;
                            AddToResultList(ref resultList, anchorpoints_hs[j], emptyAnchorPoint, vs[i], vs_anchorpoints[0], minDistCombination);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception is logged with the method signature and the full exception text,
                // then turned into a null return, so callers see the same outcome as a failed
                // search.
                safeTrace("SearchConnectedAnchorPointReferences_edge_bottom(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            // resultList is a ref alias of the caller's variable, so the returned reference is the
            // one that variable now holds.
            return resultList;
        }

        /// <summary>
        /// This uses the same scheme as the edge_bottom search, turned around. hs holds partners
        /// searched toward Right with Edge_Top or Edge_Right requested, and vs holds partners
        /// searched toward Bottom with Edge_Top_Left or Edge_Bottom_Left requested. The closing
        /// point is searched from hs toward Bottom and from vs toward Right. The reference point
        /// goes into the first AddToResultList slot and the closing point into the last.
        /// </summary>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_edge_left(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            // As in the edge_bottom search, these start non-null. vs_anchorpoints only wraps the
            // reference point as element 0.
            AnchorPointList vs = new AnchorPointList();
            AnchorPointList vs_anchorpoints = new AnchorPointList();
            AnchorPointList anchorpoints_hs = new AnchorPointList();
            AnchorPointList hs = new AnchorPointList();
            try
            {
                List<AnchorPointDetection.AnchorPointType> types = new List<AnchorPointDetection.AnchorPointType>();
                vs_anchorpoints.Add(anchorpoint);

                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                types.Add(AnchorPointDetection.AnchorPointType.Edge_Right);
                // The reference point and the Right direction fill both origin slots, so the
                // search starts from the reference point alone.
                hs = SearchNextAnchorPoint(anchorpointlist, vs_anchorpoints[0], NextPartnerType.Right, vs_anchorpoints[0], NextPartnerType.Right, types, thresholdOffset);
                // Null aborts with null, while an empty list leads into the one-sided branches.
                if (hs == null)
                {
                    return null;
                }

                types.Clear();
                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Left);
                types.Add(AnchorPointDetection.AnchorPointType.Edge_Bottom_Left);
                // types was cleared first, so this Bottom search asks only for Edge_Top_Left or
                // Edge_Bottom_Left.
                vs = SearchNextAnchorPoint(anchorpointlist, vs_anchorpoints[0], NextPartnerType.Bottom, vs_anchorpoints[0], NextPartnerType.Bottom, types, thresholdOffset);
                if (vs == null)
                {
                    return null;
                }

                // When neither list has entries, nothing is added and resultList is returned
                // unchanged.
                if (hs.Count > 0 && vs.Count > 0)
                {
                    for (int i = 0; i < hs.Count; i++)
                    {
                        for (int j = 0; j < vs.Count; j++)
                        {
                            // The closing type follows from the pair: Edge_Top with Edge_Top_Left
                            // gives Edge_Top, Edge_Top with Edge_Bottom_Left gives Edge_Left,
                            // Edge_Right with Edge_Top_Left gives Edge_Right, and Edge_Right with
                            // Edge_Bottom_Left gives Edge_Top_Right.
                            types.Clear();
                            if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                            }
                            else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Left);
                            }
                            else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Right && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Right);
                            }
                            else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Right && vs[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Left)
                            {
                                types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Right);
                            }

                            // The closing point is searched from the Right partner toward Bottom
                            // and from the Bottom partner toward Right.
                            anchorpoints_hs = SearchNextAnchorPoint(anchorpointlist, hs[i], NextPartnerType.Bottom, vs[j], NextPartnerType.Right, types, thresholdOffset);
                            // A null here discards the whole result with a null return, even after
                            // earlier pairs were already passed on.
                            if (anchorpoints_hs == null)
                            {
                                return null;
                            }
                            // Each closing point found yields one combination; otherwise the pair
                            // is still recorded with an Undefined placeholder as the last
                            // argument.
                            if (anchorpoints_hs.Count > 0)
                            {
                                for (int k = 0; k < anchorpoints_hs.Count; k++)
                                {
                                    AddToResultList(ref resultList, vs_anchorpoints[0], hs[i], vs[j], anchorpoints_hs[k], minDistCombination);
                                }
                            }
                            else
                            {
                                ConnectedLines emptyAnchorPoint = new ConnectedLines();
                                emptyAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Undefined;
                                AddToResultList(ref resultList, vs_anchorpoints[0], hs[i], vs[j], emptyAnchorPoint, minDistCombination);
                            }
                        }
                    }
                }
                else if (hs.Count > 0 && vs.Count <= 0)
                {
                    // Only Right partners exist, so the Bottom slot gets an Undefined placeholder
                    // and the closing point is searched toward Bottom from each Right partner.
                    for (int i = 0; i < hs.Count; i++)
                    {
                        types.Clear();
                        // Both closing types the table allows are requested; for example, Edge_Top
                        // allows Edge_Top (with Edge_Top_Left) or Edge_Left (with
                        // Edge_Bottom_Left).
                        if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Left);
                        }
                        else if (hs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Right)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Right);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Right);
                        }

                        anchorpoints_hs = SearchNextAnchorPoint(anchorpointlist, hs[i], NextPartnerType.Bottom, hs[i], NextPartnerType.Bottom, types, thresholdOffset);
                        if (anchorpoints_hs == null)
                        {
                            return null;
                        }
                        // A Right partner with no closing point adds nothing here.
                        for (int j = 0; j < anchorpoints_hs.Count; j++)
                        {
                            ConnectedLines emptyAnchorPoint = new ConnectedLines();
                            emptyAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Undefined;
                            AddToResultList(ref resultList, vs_anchorpoints[0], hs[i], emptyAnchorPoint, anchorpoints_hs[j], minDistCombination);
                        }
                    }
                }
                else if (hs.Count <= 0 && vs.Count > 0)
                {
                    // Only Bottom partners exist, so the Right slot gets an Undefined placeholder
                    // and the closing point is searched toward Right from each Bottom partner.
                    for (int i = 0; i < vs.Count; i++)
                    {
                        types.Clear();
                        // Edge_Top_Left allows Edge_Top or Edge_Right, and Edge_Bottom_Left allows
                        // Edge_Left or Edge_Top_Right, matching the pairing table above.
                        if (vs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Top_Left)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Right);
                        }
                        else if (vs[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Edge_Bottom_Left)
                        {
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Left);
                            types.Add(AnchorPointDetection.AnchorPointType.Edge_Top_Right);
                        }

                        anchorpoints_hs = SearchNextAnchorPoint(anchorpointlist, vs[i], NextPartnerType.Right, vs[i], NextPartnerType.Right, types, thresholdOffset);
                        if (anchorpoints_hs == null)
                        {
                            return null;
                        }
                        // No closing point found means no combination for that Bottom partner.
                        for (int j = 0; j < anchorpoints_hs.Count; j++)
                        {
                            ConnectedLines emptyAnchorPoint = new ConnectedLines();
                            emptyAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Undefined;
                            AddToResultList(ref resultList, vs_anchorpoints[0], emptyAnchorPoint, vs[i], anchorpoints_hs[j], minDistCombination);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged with the signature and full text and become a null return,
                // just like a null search result.
                safeTrace("SearchConnectedAnchorPointReferences_edge_left(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            // The returned reference is the one the caller's ref variable now holds.
            return resultList;
        }
    }
}
