/*
 * Finds groups of up to four anchor points that form a rectangle around a reference point taken as
 * the top-left or top-right corner, and adds each group to a shared combination list. Each corner
 * method first looks for the reference's horizontal partner and its bottom partner. If both are
 * found, it pairs them and looks for the diagonal fourth corner. If only one is found, it looks
 * for the missing corner from that partner and fills the gap with a placeholder of type None.
 * SearchNextAnchorPoint does every single lookup: a candidate must have an allowed type and must
 * lie within thresholdOffset of two reference points in the given directions.
 */
using BRAROZO.X4D.LineDetection;
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.Design2.Utilities
{
    public partial class AnchorPoints
    {
        #region enum -> NextPartnerType
        /// <summary>
        /// this enum describes the direction in which a partner of a reference anchorpoint is searched
        /// for the calculation of the next neighbors.
        /// </summary>
        public enum NextPartnerType { Top, Left, Right, Bottom }
        #endregion

        /// <summary>
        /// this method looks for the four anchor points with respect to the top left corner
        /// </summary>
        /// <param name="resultList">ref - the result list </param>
        /// <param name="anchorpointlist">the available anchorpoints list</param>
        /// <param name="anchorpoint">The anchorpoint that serves as the top left reference</param>
        /// <param name="minDistCombination">the threshold for the found anchor point combination.</param>
        /// <param name="thresholdOffset">an offset to use on check for the next smallest line part.</param>
        /// <returns>the result list or null in case of an error</returns>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_top_left(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            AnchorPointList rightConnectedAnchorpoints = new AnchorPointList();
            AnchorPointList bottomConnectedAnchorpoints = new AnchorPointList();
            AnchorPointList ReferencePointTopRight = new AnchorPointList();
            AnchorPointList ReferencePointBottomLeft = new AnchorPointList();

            try
            {
                //search connected points and selected point...
                List<AnchorPointDetection.AnchorPointType> possibleAnchors = new List<AnchorPointDetection.AnchorPointType>();

                // ReferencePointBottomLeft holds only the passed anchorpoint, as its single entry.
                // Element 0 fills the first corner slot of every AddToResultList call below.
                ReferencePointBottomLeft.Add(anchorpoint);
                //1. search for the right connected points of referencepoint...
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_right);
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_right);//are also possible..
                // Both reference arguments are the same point with the same direction, so a
                // candidate only has to pass the same right-of test twice. The result is an empty
                // list when nothing matches, and null only on error or abort.
                ReferencePointTopRight = SearchNextAnchorPoint(anchorpointlist, ReferencePointBottomLeft[0], NextPartnerType.Right, ReferencePointBottomLeft[0], NextPartnerType.Right, possibleAnchors, thresholdOffset);
                // Nothing has been added to resultList yet, so a null here leaves the caller's
                // list untouched.
                if (ReferencePointTopRight == null) { return null; }

                //2. search for the bottom connected points of referencepoint...
                possibleAnchors.Clear();
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_top);
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_bot);//are also possible..
                // Bottom partners of the reference are searched independently of the right
                // partners. Which branch runs below depends on which of the two lists has entries.
                bottomConnectedAnchorpoints = SearchNextAnchorPoint(anchorpointlist, ReferencePointBottomLeft[0], NextPartnerType.Bottom, ReferencePointBottomLeft[0], NextPartnerType.Bottom, possibleAnchors, thresholdOffset);
                if (bottomConnectedAnchorpoints == null) { return null; }
                //check whether ReferencePointTopRight and bottomConnectedAnchorpoints both contain points
                if (ReferencePointTopRight.Count > 0 && bottomConnectedAnchorpoints.Count > 0)
                {
                    #region compute top bottom gate...
                    // Every right partner is paired with every bottom partner. For example, 2
                    // right and 3 bottom partners give 6 fourth-corner searches, and each search
                    // adds at least one combination.
                    for (int i = 0; i < ReferencePointTopRight.Count; i++)
                    {
                        for (int k = 0; k < bottomConnectedAnchorpoints.Count; k++)
                        {
                            // possibleAnchors is reused for every pair, so it must be cleared
                            // before the type table below refills it. Otherwise types from the
                            // previous pair would stay allowed.
                            possibleAnchors.Clear();
                            //check whether the  ReferencePointTopRight[i] and the  bottomConnectedAnchorpoints[k] point to each other...
                            if (ReferencePointTopRight[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_right && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_top)//yes ok...
                            {
                                // The type of the fourth corner follows from the types of the two
                                // partners. Since the first two searches allow only two types
                                // each, one of these four branches always matches.
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_bottom);
                            }
                            else if (ReferencePointTopRight[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_right && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_bot)//yes ok...
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_left);
                            }
                            else if (ReferencePointTopRight[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_right && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_top)//yes ok...
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_top);
                            }
                            else if (ReferencePointTopRight[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_right && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_bot)//yes ok...
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Cross);
                            }
                            // The fourth corner must lie below the top-right partner and to the
                            // right of the bottom partner, both within thresholdOffset.
                            AnchorPointList otherPoint = SearchNextAnchorPoint(anchorpointlist, ReferencePointTopRight[i], NextPartnerType.Bottom, bottomConnectedAnchorpoints[k], NextPartnerType.Right, possibleAnchors, thresholdOffset);
                            // Combinations added for earlier pairs stay in the caller's
                            // resultList, because it is passed by ref, even though null is
                            // returned.
                            if (otherPoint == null) { return null; }
                            if (otherPoint.Count > 0)//so we found a corresponding point for the current anchorpoint
                            {
                                for (int u = 0; u < otherPoint.Count; u++)//add all found connectors to the result list
                                {
                                    // Slot order is the same in every call of this method:
                                    // reference, top-right, bottom-left, bottom-right. One
                                    // combination is added per fourth-corner candidate.
                                    AddToResultList(ref resultList, ReferencePointBottomLeft[0], ReferencePointTopRight[i], bottomConnectedAnchorpoints[k], otherPoint[u], minDistCombination);
                                }
                            }
                            else//we found only the top right and bottom left partners so we have to add an empty anchorpoint
                            {
                                // A point of type None marks a corner that was not found, so the
                                // combination still records the three known corners.
                                ConnectedLines emptyPoint = new ConnectedLines(); emptyPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.None;
                                AddToResultList(ref resultList, ReferencePointBottomLeft[0], ReferencePointTopRight[i], bottomConnectedAnchorpoints[k], emptyPoint, minDistCombination);
                            }
                        }//end for k..
                    }//end for i.. 
                    #endregion
                }
                else //only one of both partners was found, so look for the point opposite to the reference point from that partner....
                {
                    //so we found only the top right anchor points... lets search their bottom partners
                    if (ReferencePointTopRight.Count > 0 && bottomConnectedAnchorpoints.Count <= 0)
                    {
                        // Only right partners exist, so each one is used as a new reference to
                        // find the bottom-right corner directly below it.
                        for (int i = 0; i < ReferencePointTopRight.Count; i++)
                        {
                            //set the possibles for the search of the bottom partner...
                            possibleAnchors.Clear();
                            // Allowed types for the corner below the top-right partner depend on
                            // that partner's type. A partner of any other type leaves the list
                            // empty, and the search then returns an empty list.
                            if (ReferencePointTopRight[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_right)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_left);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_bottom);
                            }
                            else if (ReferencePointTopRight[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_right)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Cross);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_top);
                            }
                            // Reassigning bottomConnectedAnchorpoints is harmless here: it was
                            // empty in this branch, and the loop runs over ReferencePointTopRight.
                            bottomConnectedAnchorpoints = SearchNextAnchorPoint(anchorpointlist, ReferencePointTopRight[i], NextPartnerType.Bottom, ReferencePointTopRight[i], NextPartnerType.Bottom, possibleAnchors, thresholdOffset);
                            if (bottomConnectedAnchorpoints == null) { return null; }
                            for (int k = 0; k < bottomConnectedAnchorpoints.Count; k++)
                            {
                                ConnectedLines emptyPoint = new ConnectedLines(); emptyPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.None;
                                // The bottom-left slot gets the placeholder, and each point found
                                // below the top-right partner goes into the bottom-right slot.
                                AddToResultList(ref resultList, ReferencePointBottomLeft[0], ReferencePointTopRight[i], emptyPoint, bottomConnectedAnchorpoints[k], minDistCombination);
                            }
                        }//end for i..
                    }
                    else if (ReferencePointTopRight.Count <= 0 && bottomConnectedAnchorpoints.Count > 0)
                    {
                        // Only bottom partners exist, so each one is used to find the bottom-right
                        // corner to its right.
                        for (int i = 0; i < bottomConnectedAnchorpoints.Count; i++)
                        {
                            //set the possibles for the search of the right partner...
                            possibleAnchors.Clear();
                            if (bottomConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_top)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_bottom);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_top);
                            }
                            else if (bottomConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_bot)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_left);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Cross);
                            }
                            // ReferencePointTopRight was empty in this branch and is now reused to
                            // hold the bottom-right candidates for bottom partner i.
                            ReferencePointTopRight = SearchNextAnchorPoint(anchorpointlist, bottomConnectedAnchorpoints[i], NextPartnerType.Right, bottomConnectedAnchorpoints[i], NextPartnerType.Right, possibleAnchors, thresholdOffset);
                            if (ReferencePointTopRight == null) { return null; }
                            for (int y = 0; y < ReferencePointTopRight.Count; y++)
                            {
                                ConnectedLines emptyPoint = new ConnectedLines(); emptyPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.None;
                                // The top-right slot gets the placeholder, and each found point
                                // goes into the bottom-right slot.
                                AddToResultList(ref resultList, ReferencePointBottomLeft[0], emptyPoint, bottomConnectedAnchorpoints[i], ReferencePointTopRight[y], minDistCombination);
                            }
                        }//end for i.....
                    }
                }
            }
            catch (Exception ex) { safeTrace("SearchConnectedAnchorPointReferences_top_left(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + ex.ToString()); return null; }
            // When neither right nor bottom partners were found, no branch adds anything and
            // resultList is returned unchanged.
            return resultList;
        }

        /// <summary>
        /// Mirror of the top-left search for a reference taken as the top-right corner: it uses
        /// left and bottom partners and the bottom-left diagonal. Slot order in AddToResultList is
        /// the same: top-left, top-right, bottom-left, bottom-right, so the reference always fills
        /// the second slot. It returns resultList, or null on error.
        /// </summary>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_top_right(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            AnchorPointList leftConnectedAnchorpoints = new AnchorPointList();
            AnchorPointList bottomConnectedAnchorpoints = new AnchorPointList();
            AnchorPointList referencePointTopLeft = new AnchorPointList();
            AnchorPointList referencePointBottomRight = new AnchorPointList();

            try
            {
                //search connected points and selected point...
                List<AnchorPointDetection.AnchorPointType> possibleAnchors = new List<AnchorPointDetection.AnchorPointType>();
                // referencePointTopLeft holds only the passed anchorpoint. Element 0 fills the
                // top-right slot of every AddToResultList call in this method.
                referencePointTopLeft.Add(anchorpoint);
                //1. search for the left connected points of referencepoint...
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_left);
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_right);//are also possible..
                // The left-partner search uses the reference as both anchors, so a candidate must
                // pass the same left-of test twice.
                leftConnectedAnchorpoints = SearchNextAnchorPoint(anchorpointlist, referencePointTopLeft[0], NextPartnerType.Left, referencePointTopLeft[0], NextPartnerType.Left, possibleAnchors, thresholdOffset);
                // A null here means SearchNextAnchorPoint failed or aborted, and nothing has been
                // added to resultList yet.
                if (leftConnectedAnchorpoints == null) { return null; }
                //2. search for the bottom connected points of referencepoint...
                possibleAnchors.Clear();
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_bottom);
                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_left);//are also possible..
                // Bottom partners are searched independently. The counts of the two lists choose
                // one of the three branches below.
                bottomConnectedAnchorpoints = SearchNextAnchorPoint(anchorpointlist, referencePointTopLeft[0], NextPartnerType.Bottom, referencePointTopLeft[0], NextPartnerType.Bottom, possibleAnchors, thresholdOffset);
                if (bottomConnectedAnchorpoints == null) { return null; }

                //check whether leftConnectedAnchorpoints and bottomConnectedAnchorpoints both contain points
                if (leftConnectedAnchorpoints.Count > 0 && bottomConnectedAnchorpoints.Count > 0)
                {
                    // Every left partner is paired with every bottom partner. For example, 1 left
                    // and 2 bottom partners give 2 searches for the bottom-left corner.
                    for (int i = 0; i < leftConnectedAnchorpoints.Count; i++)
                    {
                        for (int k = 0; k < bottomConnectedAnchorpoints.Count; k++)
                        {
                            possibleAnchors.Clear();
                            // The bottom-left corner's type is derived from the left and bottom
                            // partner types. The four branches cover every pairing of the two
                            // allowed types per list.
                            if (leftConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_left && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_bottom)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_top);
                            }
                            else if (leftConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_left && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_left)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_bot);
                            }
                            else if (leftConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_right && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_bottom)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_top);
                            }
                            else if (leftConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_right && bottomConnectedAnchorpoints[k].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_left)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Cross);
                            }
                            // The bottom-left corner must lie below the left partner and to the
                            // left of the bottom partner, each within thresholdOffset.
                            AnchorPointList otherPoint = SearchNextAnchorPoint(anchorpointlist, leftConnectedAnchorpoints[i], NextPartnerType.Bottom, bottomConnectedAnchorpoints[k], NextPartnerType.Left, possibleAnchors, thresholdOffset);
                            // Combinations already added for earlier pairs remain in resultList
                            // when null is returned.
                            if (otherPoint == null) { return null; }
                            if (otherPoint.Count > 0)//so we found another point
                            {
                                for (int u = 0; u < otherPoint.Count; u++)
                                {
                                    // The left partner is the top-left corner, the found point is
                                    // the bottom-left, and the bottom partner is the bottom-right.
                                    AddToResultList(ref resultList, leftConnectedAnchorpoints[i], referencePointTopLeft[0], otherPoint[u], bottomConnectedAnchorpoints[k], minDistCombination);
                                }
                            }
                            else//we found only the left and bottom partners so we have to add an empty anchorpoint
                            {
                                // The placeholder of type None fills the bottom-left slot when no
                                // diagonal corner was found.
                                ConnectedLines emptyPoint = new ConnectedLines(); emptyPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.None;
                                AddToResultList(ref resultList, leftConnectedAnchorpoints[i], referencePointTopLeft[0], emptyPoint, bottomConnectedAnchorpoints[k], minDistCombination);

                            }
                        }//end for k...
                    }//end for i..
                }
                else
                {
                    //so we found only the left partners..
                    if (leftConnectedAnchorpoints.Count > 0 && bottomConnectedAnchorpoints.Count <= 0)
                    {
                        // Only left partners exist, so the bottom-left corner is searched directly
                        // below each one.
                        for (int i = 0; i < leftConnectedAnchorpoints.Count; i++)
                        {
                            possibleAnchors.Clear();
                            // Allowed types for the bottom-left corner follow from the left
                            // partner's type.
                            if (leftConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_left)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_top);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_bot);
                            }
                            else if (leftConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_right)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_top);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Cross);
                            }
                            // bottomConnectedAnchorpoints was empty in this branch and now holds
                            // the bottom-left candidates for left partner i.
                            bottomConnectedAnchorpoints = SearchNextAnchorPoint(anchorpointlist, leftConnectedAnchorpoints[i], NextPartnerType.Bottom, leftConnectedAnchorpoints[i], NextPartnerType.Bottom, possibleAnchors, thresholdOffset);
                            if (bottomConnectedAnchorpoints == null) { return null; }
                            for (int k = 0; k < bottomConnectedAnchorpoints.Count; k++)
                            {
                                ConnectedLines emptyPoint = new ConnectedLines(); emptyPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.None;
                                // Each found point fills the bottom-left slot, and the
                                // bottom-right slot, which is the reference's own bottom partner,
                                // gets the placeholder.
                                AddToResultList(ref resultList, leftConnectedAnchorpoints[i], referencePointTopLeft[0], bottomConnectedAnchorpoints[k], emptyPoint, minDistCombination);
                            }
                        }//end for i..
                    }
                    else if (leftConnectedAnchorpoints.Count <= 0 && bottomConnectedAnchorpoints.Count > 0)
                    {
                        // Only bottom partners exist, so the bottom-left corner is searched to the
                        // left of each one.
                        for (int i = 0; i < bottomConnectedAnchorpoints.Count; i++)
                        {
                            possibleAnchors.Clear();
                            if (bottomConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Angle_bottom)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Angle_top);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_top);
                            }
                            else if (bottomConnectedAnchorpoints[i].AnchorPointType == AnchorPointDetection.AnchorPointType.DoublePeak_left)
                            {
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.DoublePeak_bot);
                                possibleAnchors.Add(AnchorPointDetection.AnchorPointType.Cross);
                            }
                            // leftConnectedAnchorpoints was empty in this branch and is reused for
                            // the bottom-left candidates of bottom partner i.
                            leftConnectedAnchorpoints = SearchNextAnchorPoint(anchorpointlist, bottomConnectedAnchorpoints[i], NextPartnerType.Left, bottomConnectedAnchorpoints[i], NextPartnerType.Left, possibleAnchors, thresholdOffset);
                            if (leftConnectedAnchorpoints == null) { return null; }
                            for (int y = 0; y < leftConnectedAnchorpoints.Count; y++)
                            {
                                ConnectedLines emptyPoint = new ConnectedLines(); emptyPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.None;
                                // The missing top-left corner gets the placeholder; the found
                                // point goes to the bottom-left slot and the bottom partner to the
                                // bottom-right.
                                AddToResultList(ref resultList, emptyPoint, referencePointTopLeft[0], leftConnectedAnchorpoints[y], bottomConnectedAnchorpoints[i], minDistCombination);
                            }
                        }
                    }
                }
            }
            catch (Exception ex) { safeTrace("SearchConnectedAnchorPointReferences_top_right(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + ex.ToString()); return null; }
            // When neither partner list had entries, resultList comes back unchanged.
            return resultList;
        }
        /// <summary>
        /// this method searches the next connected anchorpoints to two given reference anchorpoints with respect to a predefined geometric selection constraint. 
        /// 
        /// </summary>
        /// <param name="anchorpointlist">the available anchorpoint list</param>
        /// <param name="referenceAnchorPoint1">the reference anchorpoint</param>
        /// <param name="partnerTypeRef1">the partner type for the first anchorpoint</param>
        /// <param name="referenceAnchorPoint2">the second reference anchorpoint</param>
        /// <param name="partnerTypeRef2">the partner type for the second anchorpoint</param>
        /// <param name="nextPossibleTypes">deterimines the anchorpoint types that may fulfil the criteria...</param>
        /// <param name="thresholdOffset">an offset to choose the right candidate by choosin only the on with smallest distance deviances from from both reference points.</param>
        /// <returns>the present possible anchorpoints</returns>
        private static AnchorPointList SearchNextAnchorPoint(AnchorPointList anchorpointlist, ConnectedLines referenceAnchorPoint1, NextPartnerType partnerTypeRef1, ConnectedLines referenceAnchorPoint2, NextPartnerType partnerTypeRef2, List<AnchorPointDetection.AnchorPointType> nextPossibleTypes, double thresholdOffset)
        {
            // The returned list is empty when no candidate passes every test, including when
            // nextPossibleTypes is empty.
            AnchorPointList resultantAnchorpoints = new AnchorPointList();
            AnchorPointDetection.LineDirections directionReference1, directionReference2;
            // right, leftOrTop and OppositeDirection are declared outside the loop, but each is
            // set again for every candidate before it is read, so no value carries over between
            // candidates.
            bool right = false;
            bool leftOrTop = false;
            bool OppositeDirection = false;
            try
            {
                bool possibleTypeCheck = false;
                // Every entry of anchorpointlist is tested in order, so candidates are returned in
                // list order.
                for (int i = 0; i < anchorpointlist.Count; i++)
                {
                    //check whether the type of anchorpointlist[i] is one of the possible types
                    possibleTypeCheck = false;
                    // Linear membership test of the candidate's type against the allowed types;
                    // the loop stops at the first match.
                    for (int k = 0; k < nextPossibleTypes.Count; k++)
                    {
                        if (anchorpointlist[i].AnchorPointType == nextPossibleTypes[k])
                        {
                            possibleTypeCheck = true;
                            break;
                        }
                    }
                    // The candidate must have an allowed type and must not be either reference
                    // point itself, so a reference is never returned as its own partner.
                    if (possibleTypeCheck && !IsEqual(referenceAnchorPoint1, anchorpointlist[i]) && !IsEqual(referenceAnchorPoint2, anchorpointlist[i]))
                    {
                        //check coordinates for each reference point...
                        bool left_tmp = CheckCoordinates(referenceAnchorPoint1, anchorpointlist[i], partnerTypeRef1, thresholdOffset);
                        // Each reference is checked in its own direction. When both references and
                        // directions are the same, this is the same test repeated.
                        right = CheckCoordinates(referenceAnchorPoint2, anchorpointlist[i], partnerTypeRef2, thresholdOffset);
                        if (left_tmp && right)
                        {
                            //check deviation with respect to leftOrTop to find the corresponding point...
                            directionReference1 = GetDirection(referenceAnchorPoint1, anchorpointlist[i]);
                            // A single candidate without a usable direction aborts the whole
                            // search with null, and the corner methods then return null as well.
                            if (directionReference1 == AnchorPointDetection.LineDirections.None)
                            {
                                //there's no solution..
                                return null;
                            }
                            // A difference of -1 signals a failure and also aborts the whole
                            // search with null.
                            double dif1 = GetDifference(referenceAnchorPoint1, anchorpointlist[i], directionReference1);
                            if (dif1 == -1)
                            {
                                //simply returns null
                                return null;
                            }
                            // The comparison is strict. For example, with thresholdOffset 5 a
                            // difference of 4.9 passes, while 5 does not.
                            if (dif1 < thresholdOffset)
                            {
                                leftOrTop = true;
                            }
                            else
                            {
                                leftOrTop = false;
                            }
                            //check deviation with respect to rightOrBottom to find the corresponding point...
                            directionReference2 = GetDirection(referenceAnchorPoint2, anchorpointlist[i]);
                            if (directionReference2 == AnchorPointDetection.LineDirections.None)
                            {
                                //there's no solution..
                                return null;
                            }
                            // The same deviation test is repeated against the second reference in
                            // its direction.
                            double dif2 = GetDifference(referenceAnchorPoint2, anchorpointlist[i], directionReference2);
                            if (dif2 == -1)
                            {
                                //simply returns null
                                return null;
                            }
                            if (dif2 < thresholdOffset)
                            {
                                OppositeDirection = true;
                            }
                            else
                            {
                                OppositeDirection = false;
                            }
                            // A candidate is kept only if both differences are below
                            // thresholdOffset. For example, with threshold 5, differences 3 and 7
                            // reject the candidate.
                            if (leftOrTop && OppositeDirection)
                            {
                                resultantAnchorpoints.Add(anchorpointlist[i]);
                            }
                        }
                    }
                }
            }
            catch (Exception ex) { safeTrace("SearchNextAnchorPoint(AnchorPointList, ConnectedLines, NextPartnerType, ConnectedLines, NextPartnerType, List<AnchorPointDetection.AnchorPointType>, double)", "exception occurs\r\n" + ex.ToString()); return null; }
            // Any exception is traced and turned into null, which callers treat the same way as an
            // abort.
            return resultantAnchorpoints;
        }
    }
}
