/*
 * Takes one anchor point and looks for anchor points to its left (TopLeft or BottomLeft) and above
 * it (PartnerTop or PartnerTopLeft) through SearchNextAnchorPoint. For each combination it then
 * searches for a third point, whose expected type depends on which pair was found, and records
 * each group through AddToResultList into the caller's resultList. When only one direction yields
 * candidates, the third point is searched from that side alone, and a new ConnectedLines of type
 * BOTTOM fills the empty slot. A null from any search, or any exception, makes the method return
 * null at once, even if entries were already added to resultList.
 */
using BRAROZO.X4D.LineDetection;
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.Design2.Utilities
{
    public partial class AnchorPoints
    {

        /// <summary>
        /// search connected anchor point references of the current anchor point bottom right search
        /// </summary>
        /// <param name="resultList">datacontainer of anchor pairs (ref)</param>
        /// <param name="anchorpointlist">anchor point list which contains all anchor points</param>
        /// <param name="anchorpoint">current anchor point to search</param>
        /// <param name="minDistCombination">minimal distance between the points</param>
        /// <param name="thresholdOffset">offset of the threshold</param>
        static AnchorPointCombinationList SearchConnectedAnchorPointReferences_bottom_right
        (ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {
            // templist holds the left-side candidates, temptop the upper ones, and temppairedList
            // the result of the latest third-point search; each search replaces these empty
            // starting lists.
            AnchorPointList templist = new AnchorPointList();
            AnchorPointList temppairedList = new AnchorPointList();
            AnchorPointList temptop = new AnchorPointList();
            try
            {
                // This list only ever holds the starting anchor point, and every call reads it
                // back as element 0.
                List<ConnectedLines> temp_ConnectedPartnerIDs = new List<ConnectedLines>(); ;
                
                //Suche alle AP auf der linken Seite
                temp_ConnectedPartnerIDs.Add(anchorpoint);
                // The type filter is reused for every search and cleared before each refill, so a
                // call sees only the types added since the last Clear.
                List<AnchorPointDetection.AnchorPointType> searchedAPType = new List<AnchorPointDetection.AnchorPointType>();
                searchedAPType.Add(AnchorPointDetection.AnchorPointType.TopLeft);
                searchedAPType.Add(AnchorPointDetection.AnchorPointType.BottomLeft);
              

                // Both reference slots get the starting point with direction Left, so this is a
                // one-sided search to its left, limited to the two types just added;
                // thresholdOffset is passed through unchanged.
                templist = SearchNextAnchorPoint(anchorpointlist, temp_ConnectedPartnerIDs[0], NextPartnerType.Left, temp_ConnectedPartnerIDs[0], NextPartnerType.Left, searchedAPType, thresholdOffset);
                // A null result from the search aborts the whole method with null rather than
                // being treated as "nothing found".
                if (templist == null) { return null; }

                searchedAPType.Clear();
                searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerTop);
                searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerTopLeft);

                // The same one-sided pattern runs upward from the starting point, now filtered to
                // PartnerTop and PartnerTopLeft.
                temptop = SearchNextAnchorPoint(anchorpointlist, temp_ConnectedPartnerIDs[0], NextPartnerType.Top, temp_ConnectedPartnerIDs[0], NextPartnerType.Top, searchedAPType, thresholdOffset);
                if (temptop == null) { return null; }

                // The branches below cover both lists filled, only the upper one, or only the left
                // one; when both are empty none runs and resultList is returned unchanged.
                if (temptop.Count > 0 && templist.Count > 0)
                {
                    for (int toplistcounter = 0; toplistcounter < temptop.Count; toplistcounter++)
                    {
                        for (int listcounter = 0; listcounter < templist.Count; listcounter++)
                        {
                            searchedAPType.Clear();

                            // The pair decides the third type: PartnerTop with TopLeft gives
                            // PartnerBottomLeft, PartnerTop with BottomLeft gives PartnerRight,
                            // PartnerTopLeft with TopLeft gives PartnerLeft, and PartnerTopLeft
                            // with BottomLeft gives PartnerBottom; any other pairing leaves the
                            // filter empty after Clear.
                            if (temptop[toplistcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.PartnerTop && templist[listcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.TopLeft)
                            {
                                searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerBottomLeft);
                            }
                            else if (temptop[toplistcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.PartnerTop && templist[listcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.BottomLeft)
                            {
                                searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerRight);
                            }
                            else if (temptop[toplistcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.PartnerTopLeft && templist[listcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.TopLeft)
                            {
                                searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerLeft);
                            }
                            else if (temptop[toplistcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.PartnerTopLeft && templist[listcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.BottomLeft)
                            {
                                searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerBottom);
                            }

                            // Searches to the left of the upper point and above the left point, so
                            // the third point is looked for where those two directions meet.
                            temppairedList = SearchNextAnchorPoint(anchorpointlist, temptop[toplistcounter], NextPartnerType.Left, templist[listcounter], NextPartnerType.Top, searchedAPType, thresholdOffset);

                            if (temppairedList == null) { return null; }

                            if (temppairedList.Count > 0)
                            {
                                for (int pairedlistcounter = 0; pairedlistcounter < temppairedList.Count; pairedlistcounter++)
                                {
                                    // Arguments go in the order third point, upper point, left
                                    // point, starting point, so each found third point forms its
                                    // own entry with the same pair.
                                    AddToResultList(ref resultList, temppairedList[pairedlistcounter], temptop[toplistcounter], templist[listcounter], temp_ConnectedPartnerIDs[0], minDistCombination);
                                }
                            }
                            else
                            {
                                // When no third point is found, the pair is still recorded, with a
                                // new ConnectedLines typed BOTTOM standing in the third slot.
                                ConnectedLines temp_ConnectedLines = new ConnectedLines();
                                temp_ConnectedLines.AnchorPointType = AnchorPointDetection.AnchorPointType.BOTTOM;
                                AddToResultList(ref resultList, temp_ConnectedLines, temptop[toplistcounter], templist[listcounter], temp_ConnectedPartnerIDs[0], minDistCombination);
                            }
                        }
                    }
                }
                else if (temptop.Count > 0 && templist.Count <= 0)
                {
                    // With only upper candidates, each one is searched to its left with two
                    // allowed types, since no left point narrows the choice.
                    for (int toplistcounter = 0; toplistcounter < temptop.Count; toplistcounter++)
                    {
                        searchedAPType.Clear();
                        // PartnerTop allows PartnerRight or PartnerBottomLeft, PartnerTopLeft
                        // allows PartnerBottom or PartnerLeft; these are the two outcomes the
                        // paired case would pick between.
                        if (temptop[toplistcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.PartnerTop)
                        {
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerRight);
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerBottomLeft);

                        }
                        else if (temptop[toplistcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.PartnerTopLeft)
                        {
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerBottom);
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerLeft);
                        }

                        // Both reference slots are the same upper point with direction Left,
                        // making this a one-sided search from it.
                        temppairedList = SearchNextAnchorPoint(anchorpointlist, temptop[toplistcounter], NextPartnerType.Left, temptop[toplistcounter], NextPartnerType.Left, searchedAPType, thresholdOffset);

                        if (temppairedList == null) { return null; }

                        // Unlike the paired case, an empty result here adds nothing to resultList.
                        for (int pairedlistcounter = 0; pairedlistcounter < temppairedList.Count; pairedlistcounter++)
                        {
                            ConnectedLines temp_ConnectedLines = new ConnectedLines();
                            temp_ConnectedLines.AnchorPointType = AnchorPointDetection.AnchorPointType.BOTTOM;
                            // The BOTTOM placeholder takes the left-point slot, so the upper point
                            // and the starting point keep their usual positions.
                            AddToResultList(ref resultList, temppairedList[pairedlistcounter], temptop[toplistcounter], temp_ConnectedLines, temp_ConnectedPartnerIDs[0], minDistCombination);
                        }
                    }
                }
                else if (temptop.Count <= 0 && templist.Count > 0)
                {
                    // Mirrors the upper-only branch: each left candidate is searched upward with
                    // two allowed types.
                    for (int listcounter = 0; listcounter < templist.Count; listcounter++)
                    {
                        searchedAPType.Clear();
                        // TopLeft allows PartnerLeft or PartnerBottomLeft, BottomLeft allows
                        // PartnerBottom or PartnerRight, matching the outcomes of the paired table
                        // for that left type.
                        if (templist[listcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.TopLeft)
                        {
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerLeft);
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerBottomLeft);

                        }
                        else if (templist[listcounter].AnchorPointType == AnchorPointDetection.AnchorPointType.BottomLeft)
                        {
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerBottom);
                            searchedAPType.Add(AnchorPointDetection.AnchorPointType.PartnerRight);
                        }

                        // Both reference slots are the same left point with direction Top, making
                        // this a one-sided search above it.
                        temppairedList = SearchNextAnchorPoint(anchorpointlist, templist[listcounter], NextPartnerType.Top, templist[listcounter], NextPartnerType.Top, searchedAPType, thresholdOffset);

                        if (temppairedList == null) { return null; }

                        for (int pairedlistcounter = 0; pairedlistcounter < temppairedList.Count; pairedlistcounter++)
                        {
                            ConnectedLines temp_ConnectedLines = new ConnectedLines();
                            temp_ConnectedLines.AnchorPointType = AnchorPointDetection.AnchorPointType.BOTTOM;
                            // Here the BOTTOM placeholder takes the upper-point slot, and the left
                            // point keeps its own.
                            AddToResultList(ref resultList, temppairedList[pairedlistcounter], temp_ConnectedLines, templist[listcounter], temp_ConnectedPartnerIDs[0], minDistCombination);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The exception text is passed to safeTrace together with the method's signature,
                // and the method then returns null.
                safeTrace("SearchConnectedAnchorPointReferences_bottom_right(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + ex.ToString());
                return null;
            }

            // Returns the same list object the caller passed by ref, now holding any entries
            // AddToResultList added.
            return resultList;
        }
    }
}
