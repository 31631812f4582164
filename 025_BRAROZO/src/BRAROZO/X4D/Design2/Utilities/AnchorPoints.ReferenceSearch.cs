/*
 * Tests corner anchor points for neighbours of fitting types and builds four-point combinations
 * around each anchor point. Every neighbour lookup goes through SearchNextAnchorPoint. It takes
 * the full list, two start points each paired with a direction, the allowed types and the offset
 * threshold. A null result from it is treated as an error and ends the current check.
 * SearchConnectedAnchorPointReferences walks the list and hands each point to a handler chosen by
 * its type; the handlers add into one AnchorPointCombinationList passed by ref, through
 * AddToResultList with minDistCombination. Errors are logged through safeTrace and returned as
 * false or null.
 */
using System;
using System.Collections.Generic;
using BRAROZO.X4D.LineDetection;
using AnchorPointType = BRAROZO.X4D.LineDetection.AnchorPointDetection.AnchorPointType;

namespace BRAROZO.X4D.Design2.Utilities {
    public partial class AnchorPoints {
        /// <summary>
        /// Has partner anchorpoint? If yes, then remove this anchorpoint.
        /// Type:AnchorPoint_top_left
        /// Find partner AnchorPoints [AnchorPoint_bottom_left, AnchorPoint_edge_left, AnchorPoint_top_right or AnchorPoint_edge_top]
        /// </summary>
        /// <param name="list">List for AnchorPoints.</param>
        /// <param name="anchorpoint">Anchorpoint to be verified if it has partner.</param>
        /// <param name="thresholdOffset">Threshold to find the partner of anchorpoint.</param>
        /// <returns>Flag: boolean. If yes, then return to true. If no, then return to false.</returns>
        private static bool HasPartnerAnchorPoints_AnchorPoint_top_left(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset) {
            // The partner test makes two lookups from the same point. One goes Bottom for
            // AnchorPoint_bottom_left or AnchorPoint_edge_left, the other goes Right for
            // AnchorPoint_top_right or AnchorPoint_edge_top. A hit in either direction is enough
            // for true.
            try {
                bool result = false;
                bool flag_bottom = false;
                bool flag_right = false;
                AnchorPointList searchResult_bottom;
                AnchorPointList searchResult_right;
                // One type list serves both lookups. It is filled for the Bottom lookup, then
                // cleared and refilled before the Right lookup, so that order must be kept.
                List<AnchorPointType> anchorpointType = new List<AnchorPointType>();
                anchorpointType.Add(AnchorPointType.AnchorPoint_bottom_left);
                anchorpointType.Add(AnchorPointType.AnchorPoint_edge_left);
                // The point and direction are given as both start pairs, so the lookup runs from
                // this one point in one direction.
                searchResult_bottom = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, anchorpointType, thresholdOffset);
                // A null result ends the test with false. An empty list only leaves flag_bottom
                // unset, and the second lookup still runs.
                if (searchResult_bottom == null) //there is an error exists...
                    return false;
                if (searchResult_bottom.Count > 0)
                    flag_bottom = true;

                // Clearing first keeps the Bottom types out of the Right lookup.
                anchorpointType.Clear();
                anchorpointType.Add(AnchorPointType.AnchorPoint_top_right);
                anchorpointType.Add(AnchorPointType.AnchorPoint_edge_top);
                searchResult_right = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Right, anchorpoint, NextPartnerType.Right, anchorpointType, thresholdOffset);
                // False is returned here even when a Bottom partner was already found, so an error
                // in this lookup outweighs the first result.
                if (searchResult_right == null) //there is an error exists...
                    return false;
                if (searchResult_right.Count > 0)
                    flag_right = true;

                //result value
                if (flag_bottom | flag_right)
                    result = true;
                // Example: one AnchorPoint_edge_left below and nothing to the right gives
                // flag_bottom true and flag_right false, so the result is true.
                return result;
            }
            catch (Exception ex) {
                // Any exception is logged with the method signature and reported as no partner.
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_top_left(AnchorPointList, ConnectedLines, double)", "exception occurs" + "\r\n" + ex.ToString());
                return false;
            }
        }
        /// <summary>
        /// Has partner anchorpoint? If yes, then remove this anchorpoint.
        /// Type:AnchorPoint_top_right
        /// Find partner AnchorPoints [AnchorPoint_bottom_right, AnchorPoint_edge_right, AnchorPoint_top_left or AnchorPoint_edge_top]
        /// </summary>
        /// <param name="list">List for AnchorPoints.</param>
        /// <param name="anchorpoint">Anchorpoint to be verified if it has partner.</param>
        /// <param name="thresholdOffset">Threshold to find the partner of anchorpoint.</param>
        /// <returns>Flag: boolean. If yes, then return to true. If no, then return to false.</returns>
        private static bool HasPartnerAnchorPoints_AnchorPoint_top_right(AnchorPointList list, ConnectedLines anchorpoint, double thresholdOffset) {
            // Mirror of the top-left test. The Bottom lookup accepts AnchorPoint_bottom_right or
            // AnchorPoint_edge_right, and the second lookup goes Left instead of Right.
            try {
                bool result = false;
                bool flag_bottom = false;
                bool flag_left = false;
                AnchorPointList searchResult_bottom;
                AnchorPointList searchResult_left;
                List<AnchorPointType> anchorpointType = new List<AnchorPointType>();

                // Types for the Bottom lookup.
                anchorpointType.Add(AnchorPointType.AnchorPoint_bottom_right);
                anchorpointType.Add(AnchorPointType.AnchorPoint_edge_right);
                searchResult_bottom = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Bottom, anchorpoint, NextPartnerType.Bottom, anchorpointType, thresholdOffset);
                if (searchResult_bottom == null) //there is an error exists...
                    return false;
                if (searchResult_bottom.Count > 0)
                    flag_bottom = true;

                // Reused list, cleared before the Left lookup as in the top-left test.
                anchorpointType.Clear();
                anchorpointType.Add(AnchorPointType.AnchorPoint_top_left);
                anchorpointType.Add(AnchorPointType.AnchorPoint_edge_top);
                // The lookup goes Left for AnchorPoint_top_left or AnchorPoint_edge_top.
                searchResult_left = SearchNextAnchorPoint(list, anchorpoint, NextPartnerType.Left, anchorpoint, NextPartnerType.Left, anchorpointType, thresholdOffset);
                // As before, a null here returns false even if a Bottom partner was found.
                if (searchResult_left == null) //there is an error exists...
                    return false;
                if (searchResult_left.Count > 0)
                    flag_left = true;

                //result value
                if (flag_bottom | flag_left)
                    result = true;
                // True when either direction found at least one point of an allowed type.
                return result;
            }
            catch (Exception ex) {
                // Exceptions are logged and reported as no partner.
                safeTrace("HasPartnerAnchorPoints_AnchorPoint_top_right(AnchorPointList, ConnectedLines, double)", "exception occurs" + "\r\n" + ex.ToString());
                return false;
            }
        }
        /// <summary>
        /// Search connected anchorpoints.
        /// </summary>
        /// <param name="anchorpointlist">Anchor point list</param>
        /// <param name="minDistCombination">Threshold for combination check</param>
        /// <returns>AnchorPointCombinationList</returns>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences(AnchorPointList anchorpointlist, double minDistCombination, double thresholdOffset) {
            AnchorPointDetection.AnchorPointType key;
            AnchorPointCombinationList result = new AnchorPointCombinationList();
            try {
                // Each point is visited once, in list order, and its type picks one handler. Types
                // without a branch here, such as AnchorPoint_edge_right_bottom, are skipped
                // without error.
                for (int i = 0; i < anchorpointlist.Count; i++) {
                    key = anchorpointlist[i].AnchorPointType;
                    if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_top_left) {
                        // Handlers write into result through ref, and their return values are not
                        // read. A null from one handler does not stop the loop.
                        SearchConnectedAnchorPointReferences_top_left(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_top_right) {
                        SearchConnectedAnchorPointReferences_top_right(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_bottom_left) {
                        SearchConnectedAnchorPointReferences_bottom_left(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_bottom_right) {
                        SearchConnectedAnchorPointReferences_bottom_right(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_cross) {
                        SearchConnectedAnchorPointReferences_cross(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_edge_top) {
                        SearchConnectedAnchorPointReferences_edge_top(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_edge_left) {
                        SearchConnectedAnchorPointReferences_edge_left(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_edge_right) {
                        SearchConnectedAnchorPointReferences_edge_right(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                    else if (key == AnchorPointDetection.AnchorPointType.AnchorPoint_edge_bottom) {
                        SearchConnectedAnchorPointReferences_edge_bottom(ref result, anchorpointlist, anchorpointlist[i], minDistCombination, thresholdOffset);
                    }
                }
            }
            catch (Exception ex) {
                // The exception is logged with this method's signature before the result is
                // dropped.
                safeTrace("SearchConnectedAnchorPointReferences(AnchorPointList, double, double)", "exception occurs" + "\r\n" + ex.ToString());
                // An exception discards all combinations gathered so far, and the caller gets
                // null.
                return null;
            }
            // An empty input list gives an empty, non-null result.
            return result;
        }
        /// <summary>
        /// Search connected anchorpoints.
        /// </summary>
        /// <param name="resultList">Result anchorpoint list</param>
        /// <param name="anchorpointlist">Anchor point list</param>
        /// <param name="anchorpoint">Specific anchorpoint</param>
        /// <param name="minDistCombination">threshold for distance</param>
        /// <returns>AnchorPointCombinationList</returns>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_bottom_left(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset) {
            // Holds only the point under test, so bottom_left[0] is that point everywhere below.
            AnchorPointList bottom_left = new AnchorPointList(); //current anchorpoint
            AnchorPointList right_bottom = new AnchorPointList();
            AnchorPointList searchResult_bottom = new AnchorPointList();
            AnchorPointList searchResult_right = new AnchorPointList();
            try {
                // A new ConnectedLines is made for each placeholder, so no two combinations share
                // one placeholder object.
                ConnectedLines temppointer;
                List<AnchorPointType> expectedType = new List<AnchorPointType>();
                bottom_left.Add(anchorpoint);

                // Types for the upward lookup below.
                expectedType.Add(AnchorPointDetection.AnchorPointType.AnchorPoint_top_left);
                expectedType.Add(AnchorPointDetection.AnchorPointType.AnchorPoint_edge_left);
                // searchResult_bottom holds points found Top of this point, of type
                // AnchorPoint_top_left or AnchorPoint_edge_left.
                searchResult_bottom = SearchNextAnchorPoint(anchorpointlist, bottom_left[0], NextPartnerType.Top, bottom_left[0], NextPartnerType.Top, expectedType, thresholdOffset);
                // On null the method returns null. Combinations already added through resultList
                // stay in the caller's list.
                if (searchResult_bottom == null) //there is an error exists...
                    return null;

                // The list is cleared so the Top types do not carry into the Right lookup.
                expectedType.Clear();
                expectedType.Add(AnchorPointDetection.AnchorPointType.AnchorPoint_bottom_right);
                expectedType.Add(AnchorPointDetection.AnchorPointType.AnchorPoint_edge_bottom);
                // searchResult_right holds points found Right of this point, of type
                // AnchorPoint_bottom_right or AnchorPoint_edge_bottom.
                searchResult_right = SearchNextAnchorPoint(anchorpointlist, bottom_left[0], NextPartnerType.Right, bottom_left[0], NextPartnerType.Right, expectedType, thresholdOffset);
                // Same error rule as the first lookup: return null and keep what was added.
                if (searchResult_right == null) //there is an error exists...
                    return null;

                //===================================================
                if ((searchResult_bottom.Count > 0) && (searchResult_right.Count > 0)) { //correct shape
                    // Every pair of Top and Right partners is tried. For example, 2 Top and 3
                    // Right partners give 6 searches for the diagonal point.
                    for (int i = 0; i < searchResult_bottom.Count; i++) {
                        for (int j = 0; j < searchResult_right.Count; j++) {
                            // The list is cleared per pair because the diagonal type depends on
                            // both partners. A pair outside the four cases below leaves it empty.
                            expectedType.Clear();
                            // Rule for the diagonal type: top_left with bottom_right needs
                            // top_right, top_left with edge_bottom needs edge_top, edge_left with
                            // bottom_right needs edge_right, and edge_left with edge_bottom needs
                            // cross.
                            if ((searchResult_bottom[i].AnchorPointType == AnchorPointType.AnchorPoint_top_left) && (searchResult_right[j].AnchorPointType == AnchorPointType.AnchorPoint_bottom_right)) {
                                expectedType.Add(AnchorPointType.AnchorPoint_top_right);
                            }
                            else if ((searchResult_bottom[i].AnchorPointType == AnchorPointType.AnchorPoint_top_left) && (searchResult_right[j].AnchorPointType == AnchorPointType.AnchorPoint_edge_bottom)) {
                                expectedType.Add(AnchorPointType.AnchorPoint_edge_top);
                            }
                            else if ((searchResult_bottom[i].AnchorPointType == AnchorPointType.AnchorPoint_edge_left) && (searchResult_right[j].AnchorPointType == AnchorPointType.AnchorPoint_bottom_right)) {
                                expectedType.Add(AnchorPointType.AnchorPoint_edge_right);
                            }
                            else if ((searchResult_bottom[i].AnchorPointType == AnchorPointType.AnchorPoint_edge_left) && (searchResult_right[j].AnchorPointType == AnchorPointType.AnchorPoint_edge_bottom)) {
                                expectedType.Add(AnchorPointType.AnchorPoint_cross);
                            }

                            // The diagonal point is sought from both known partners at once: Right
                            // of the Top partner and Top of the Right partner.
                            right_bottom = SearchNextAnchorPoint(anchorpointlist, searchResult_bottom[i], NextPartnerType.Right, searchResult_right[j], NextPartnerType.Top, expectedType, thresholdOffset);
                            // An error in any pair aborts the rest of the pairs.
                            if (right_bottom == null) //there is an error exists...
                                return null;
                            if (right_bottom.Count > 0) {
                                for (int k = 0; k < right_bottom.Count; k++) {
                                    // Every AddToResultList call here keeps one argument order:
                                    // Top partner, diagonal point, this point, Right partner. Each
                                    // diagonal match adds its own combination.
                                    AddToResultList(ref resultList, searchResult_bottom[i], right_bottom[k], bottom_left[0], searchResult_right[j], minDistCombination);
                                }
                            }
                            else { //final only. [assume that there is no any shape for it]
                                // When no diagonal point is found, a fresh ConnectedLines typed
                                // AnchorPoint_edge_right_bottom fills the diagonal slot, so the
                                // pair is still recorded.
                                temppointer = new ConnectedLines();
                                temppointer.AnchorPointType = AnchorPointType.AnchorPoint_edge_right_bottom;
                                AddToResultList(ref resultList, searchResult_bottom[i], temppointer, bottom_left[0], searchResult_right[j], minDistCombination);
                            }
                        }
                    }
                }
                else if ((searchResult_bottom.Count > 0) && (searchResult_right.Count <= 0)) { //imperfect shape and final
                    // Only Top partners exist. The diagonal point is looked for Right of each Top
                    // partner, with two allowed types chosen by that partner's type.
                    for (int i = 0; i < searchResult_bottom.Count; i++) {
                        expectedType.Clear();
                        // A Top partner of type AnchorPoint_top_left allows AnchorPoint_top_right
                        // or AnchorPoint_edge_top Right of it.
                        if (searchResult_bottom[i].AnchorPointType == AnchorPointType.AnchorPoint_top_left) {
                            expectedType.Add(AnchorPointType.AnchorPoint_top_right);
                            expectedType.Add(AnchorPointType.AnchorPoint_edge_top);
                        }
                        else if (searchResult_bottom[i].AnchorPointType == AnchorPointType.AnchorPoint_edge_left) {
                            // A Top partner of type AnchorPoint_edge_left allows AnchorPoint_cross
                            // or AnchorPoint_edge_right instead.
                            expectedType.Add(AnchorPointType.AnchorPoint_cross);
                            expectedType.Add(AnchorPointType.AnchorPoint_edge_right);
                        }
                        // Single-direction lookup: the Top partner is given as both start points.
                        right_bottom = SearchNextAnchorPoint(anchorpointlist, searchResult_bottom[i], NextPartnerType.Right, searchResult_bottom[i], NextPartnerType.Right, expectedType, thresholdOffset);

                        if (right_bottom == null) //there is an error exists...
                            return null;
                        // The placeholder takes the Right-partner slot. When no diagonal point is
                        // found, nothing is added for this Top partner.
                        for (int k = 0; k < right_bottom.Count; k++) {
                            temppointer = new ConnectedLines();
                            temppointer.AnchorPointType = AnchorPointType.AnchorPoint_edge_right_bottom;
                            AddToResultList(ref resultList, searchResult_bottom[i], right_bottom[k], bottom_left[0], temppointer, minDistCombination);
                        }
                    }
                }
                else if ((searchResult_bottom.Count <= 0) && (searchResult_right.Count > 0)) { //imperfect shape and final
                    // Only Right partners exist. The diagonal point is looked for Top of each
                    // Right partner.
                    for (int j = 0; j < searchResult_right.Count; j++) {
                        expectedType.Clear();
                        // AnchorPoint_bottom_right allows AnchorPoint_edge_right or
                        // AnchorPoint_top_right above it. AnchorPoint_edge_bottom allows
                        // AnchorPoint_cross or AnchorPoint_edge_top.
                        if (searchResult_right[j].AnchorPointType == AnchorPointType.AnchorPoint_bottom_right) {
                            expectedType.Add(AnchorPointType.AnchorPoint_edge_right);
                            expectedType.Add(AnchorPointType.AnchorPoint_top_right);
                        }
                        else if (searchResult_right[j].AnchorPointType == AnchorPointType.AnchorPoint_edge_bottom) {
                            expectedType.Add(AnchorPointType.AnchorPoint_cross);
                            expectedType.Add(AnchorPointType.AnchorPoint_edge_top);
                        }
                        // Single-direction lookup: the Right partner is given as both start
                        // points.
                        right_bottom = SearchNextAnchorPoint(anchorpointlist, searchResult_right[j], NextPartnerType.Top, searchResult_right[j], NextPartnerType.Top, expectedType, thresholdOffset);

                        if (right_bottom == null) //there is an error exists...
                            return null;
                        for (int k = 0; k < right_bottom.Count; k++) {
                            temppointer = new ConnectedLines();
                            temppointer.AnchorPointType = AnchorPointType.AnchorPoint_edge_right_bottom;
                            // The placeholder takes the Top-partner slot, keeping the argument
                            // order of the other branches.
                            AddToResultList(ref resultList, temppointer, right_bottom[k], bottom_left[0], searchResult_right[j], minDistCombination);
                        }
                    }
                }
            }
            catch (Exception ex) {
                // Exceptions are logged and turned into null. Additions already made through
                // resultList are not undone.
                safeTrace("SearchConnectedAnchorPointReferences_bottom_left(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs" + "\r\n" + ex.ToString());
                return null;
            }
            // With neither partner found, nothing is added and resultList is returned unchanged.
            // The return value is the same list the caller passed by ref.
            return resultList;
        }
    }
}
