/*
 * Builds four-corner anchor-point combinations around one start point and hands each to
 * AddToResultList, which adds to a shared result list. The first pass puts the start point in the
 * corner from which a Right search and a Bottom search begin. It then looks for the diagonal
 * corner, reached Bottom from the right partner and Right from the bottom partner, and fills any
 * corner it cannot find with a new ConnectedLines of type Empty. Only if that pass adds nothing
 * does a mirrored pass run, with the start point as the corner whose partners lie Top and Left of
 * it. Each search goes through SearchNextAnchorPoint with a list of expected types, and a null
 * from it or any exception makes the method return null.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using BRAROZO.X4D.Design2.Utilities;
using BRAROZO.X4D.LineDetection;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.PEXParameters;
using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2.Utilities
{
    public partial class AnchorPoints
    {

        #region private methods


        /// <summary>
        /// resultList is changed through ref and also returned. A null return means a search failed
        /// or an exception was caught, and combinations already handed to AddToResultList before
        /// that point are not removed here. minDistCombination is only forwarded to
        /// AddToResultList, and thresholdOffset only to SearchNextAnchorPoint.
        /// </summary>
        private static AnchorPointCombinationList SearchConnectedAnchorPointReferences_cross(ref AnchorPointCombinationList resultList, AnchorPointList anchorpointlist, ConnectedLines anchorpoint, double minDistCombination, double thresholdOffset)
        {

            // Slot for partners found by the Bottom search in the first pass or by the Left search
            // in the second; always the third argument to AddToResultList.
            AnchorPointList SearchListAnchorPoint_1 = new AnchorPointList(); // bottom or left side search
            // Slot for partners found by the Right search in the first pass or by the Top search
            // in the second; always the second argument to AddToResultList.
            AnchorPointList SearchListAnchorPoint_2 = new AnchorPointList(); // right or top side search
            // Slot for the diagonal corners found in the first pass, and for the start point
            // itself in the second; always the fourth argument to AddToResultList.
            AnchorPointList SearchListAnchorPoint_3 = new AnchorPointList();
            // Holds the start point in the first pass and the diagonal corners found in the
            // second; always the first argument to AddToResultList.
            AnchorPointList SearchListAnchorPoint_4 = new AnchorPointList();

            // Any exception inside the search is traced and turned into a null return.
            try
            {

                #region variable declaration

                // Set whenever at least one combination reaches AddToResultList in the first pass;
                // it alone decides whether the mirrored second pass runs.
                bool isResultAdd = false;

                // Placeholder for a corner that was not found. A fresh instance with type Empty is
                // created for every such combination, so no two entries share one placeholder
                // object.
                ConnectedLines tempAnchorPoint;
                // One list reused for every search and cleared before each refill, so the types
                // expected by one search do not carry over to the next.
                List<AnchorPointDetection.AnchorPointType> SearchingCriterias = new List<AnchorPointDetection.AnchorPointType>();

                #endregion

                #region searching procedure

                // search right side
                SearchListAnchorPoint_4.Add(anchorpoint);
                // A partner to the Right of the start point must be of type Vertical_Left_Down or
                // T_Structure_Left_Missing.
                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing);
                // The same point and direction are passed twice because only one reference point
                // exists here; the diagonal searches further down pass two different points and
                // directions.
                SearchListAnchorPoint_2 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_4[0], NextPartnerType.Right, SearchListAnchorPoint_4[0], NextPartnerType.Right, SearchingCriterias, thresholdOffset);
                // Null is treated as failure and aborts the whole method, unlike an empty list,
                // which only means no partner was found.
                if (SearchListAnchorPoint_2 == null) { return null; }

                // search bottom side
                SearchingCriterias.Clear();
                // Partners below the start point may be Vertical_Left_Down or Vertical_Right_Down.
                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Right_Down);
                SearchListAnchorPoint_1 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_4[0], NextPartnerType.Bottom, SearchListAnchorPoint_4[0], NextPartnerType.Bottom, SearchingCriterias, thresholdOffset);
                if (SearchListAnchorPoint_1 == null) { return null; }

                // combine the by search found elements
                if (SearchListAnchorPoint_2.Count > 0 && SearchListAnchorPoint_1.Count > 0)
                {
                    // Every right partner is paired with every bottom partner. For example, 2
                    // right and 3 bottom candidates give 6 diagonal searches and at least 6
                    // combinations, because a pair without a diagonal corner is still added with
                    // an Empty corner.
                    for (int i = 0; i < SearchListAnchorPoint_2.Count; i++)
                    {
                        for (int j = 0; j < SearchListAnchorPoint_1.Count; j++)
                        {
                            SearchingCriterias.Clear();

                            // The expected type of the diagonal corner follows from the pair. For
                            // example, a right partner of T_Structure_Left_Missing with a bottom
                            // partner of Vertical_Right_Down asks for T_Structure_Right_Missing.
                            // If the pair matches none of the four cases, the criteria list stays
                            // empty for this search.
                            if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                            { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down); }
                            else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Right_Down)
                            { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Right_Down); }
                            else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                            { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing); }
                            else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Right_Down)
                            { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Right_Missing); }

                            // search bottom right corner
                            SearchListAnchorPoint_3 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_2[i], NextPartnerType.Bottom, SearchListAnchorPoint_1[j], NextPartnerType.Right, SearchingCriterias, thresholdOffset);
                            if (SearchListAnchorPoint_3 == null) { return null; }

                            // The diagonal was searched Bottom from the right partner and Right
                            // from the bottom partner; each candidate found yields its own
                            // combination with the start point and the current pair.
                            if (SearchListAnchorPoint_3.Count > 0)
                            {
                                for (int k = 0; k < SearchListAnchorPoint_3.Count; k++) { AddToResultList(ref resultList, anchorpoint, SearchListAnchorPoint_2[i], SearchListAnchorPoint_1[j], SearchListAnchorPoint_3[k], minDistCombination); }
                                isResultAdd = true;
                            }
                            else
                            {
                                // With no diagonal corner the pair is still recorded, with an
                                // Empty point in the fourth slot. This counts as a result, so the
                                // second pass is skipped.
                                tempAnchorPoint = new ConnectedLines();
                                tempAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Empty;
                                AddToResultList(ref resultList, anchorpoint, SearchListAnchorPoint_2[i], SearchListAnchorPoint_1[j], tempAnchorPoint, minDistCombination);
                                isResultAdd = true;
                            }

                        }
                    }
                }
                else if (SearchListAnchorPoint_2.Count > 0 && SearchListAnchorPoint_1.Count <= 0)
                {
                    // Only right partners exist. The diagonal is searched straight Bottom from
                    // each right partner, and the bottom-partner slot is filled with Empty.
                    for (int i = 0; i < SearchListAnchorPoint_2.Count; i++)
                    {
                        SearchingCriterias.Clear();

                        // A Vertical_Left_Down right partner accepts a diagonal of
                        // Vertical_Left_Down or Vertical_Right_Down, and a
                        // T_Structure_Left_Missing one accepts the two matching T-structure types.
                        // Any other type leaves the criteria empty.
                        if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                        {
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Right_Down);
                        }
                        else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing)
                        {
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing);
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Right_Missing);
                        }

                        SearchListAnchorPoint_3 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_2[i], NextPartnerType.Bottom, SearchListAnchorPoint_2[i], NextPartnerType.Bottom, SearchingCriterias, thresholdOffset);
                        if (SearchListAnchorPoint_3 == null) { return null; }

                        // Unlike the two-partner case, nothing is added when this search finds no
                        // diagonal. isResultAdd may then stay false and lead to the second pass.
                        for (int j = 0; j < SearchListAnchorPoint_3.Count; j++)
                        {
                            tempAnchorPoint = new ConnectedLines();
                            tempAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Empty;
                            AddToResultList(ref resultList, anchorpoint, SearchListAnchorPoint_2[i], tempAnchorPoint, SearchListAnchorPoint_3[j], minDistCombination);
                            isResultAdd = true;
                        }

                    }
                }
                else if (SearchListAnchorPoint_2.Count <= 0 && SearchListAnchorPoint_1.Count > 0)
                {
                    // Only bottom partners exist. The diagonal is searched Right of each bottom
                    // partner, and the right-partner slot is filled with Empty.
                    for (int i = 0; i < SearchListAnchorPoint_1.Count; i++)
                    {
                        SearchingCriterias.Clear();
                        // A Vertical_Left_Down bottom partner accepts Vertical_Left_Down or
                        // T_Structure_Left_Missing, and a Vertical_Right_Down one accepts
                        // Vertical_Right_Down or T_Structure_Right_Missing.
                        if (SearchListAnchorPoint_1[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                        {
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Left_Missing);
                        }
                        else if (SearchListAnchorPoint_1[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Right_Down)
                        {
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Right_Down);
                            SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Right_Missing);
                        }
                        SearchListAnchorPoint_3 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_1[i], NextPartnerType.Right, SearchListAnchorPoint_1[i], NextPartnerType.Right, SearchingCriterias, thresholdOffset);
                        if (SearchListAnchorPoint_3 == null) { return null; }

                        // As in the right-only branch, an empty search adds nothing and leaves
                        // isResultAdd unchanged.
                        for (int j = 0; j < SearchListAnchorPoint_3.Count; j++)
                        {
                            tempAnchorPoint = new ConnectedLines();
                            tempAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Empty;
                            AddToResultList(ref resultList, anchorpoint, tempAnchorPoint, SearchListAnchorPoint_1[i], SearchListAnchorPoint_3[j], minDistCombination);
                            isResultAdd = true;
                        }

                    }
                }

                // clear the candidates, if no new possible updated combination is found
                if (!isResultAdd)
                {
                    // Nothing was added, either because no partner was found in either direction
                    // or because the single-side searches found no diagonal. All four slots are
                    // emptied before the mirrored search starts.
                    SearchListAnchorPoint_4.Clear();
                    SearchListAnchorPoint_2.Clear();
                    SearchListAnchorPoint_1.Clear();
                    SearchListAnchorPoint_3.Clear();

                    // The start point now sits in slot 3, so it becomes the fourth argument of
                    // every combination built in this pass.
                    SearchListAnchorPoint_3.Add(anchorpoint);
                    SearchingCriterias.Clear();
                    // Partners above the start point must be Vertical_Left_Down or
                    // T_Structure_Bottom_Missing.
                    SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                    SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing);
                    SearchListAnchorPoint_2 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_3[0], NextPartnerType.Top, SearchListAnchorPoint_3[0], NextPartnerType.Top, SearchingCriterias, thresholdOffset);
                    if (SearchListAnchorPoint_2 == null) { return null; }

                    // Partners to the Left of the start point must be Vertical_Left_Down or
                    // Vertical_Left_Top.
                    SearchingCriterias.Clear();
                    SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                    SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Top);
                    SearchListAnchorPoint_1 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_3[0], NextPartnerType.Left, SearchListAnchorPoint_3[0], NextPartnerType.Left, SearchingCriterias, thresholdOffset);
                    if (SearchListAnchorPoint_1 == null) { return null; }

                    // combine the by search found elements
                    if (SearchListAnchorPoint_2.Count > 0 && SearchListAnchorPoint_1.Count > 0)
                    {
                        // Same cross-pairing as the first pass, mirrored: each top partner is
                        // paired with each left partner.
                        for (int i = 0; i < SearchListAnchorPoint_2.Count; i++)
                        {
                            for (int j = 0; j < SearchListAnchorPoint_1.Count; j++)
                            {
                                SearchingCriterias.Clear();

                                // The diagonal type again follows from the pair. For example, a
                                // top partner of T_Structure_Bottom_Missing with a left partner of
                                // Vertical_Left_Top asks for T_Structure_Top_Missing. An unmatched
                                // pair leaves the criteria empty.
                                if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                                { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down); }
                                else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Top)
                                { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Top); }
                                else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                                { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing); }
                                else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing && SearchListAnchorPoint_1[j].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Top)
                                { SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Top_Missing); }

                                // search top left corner
                                SearchListAnchorPoint_4 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_2[i], NextPartnerType.Left, SearchListAnchorPoint_1[j], NextPartnerType.Top, SearchingCriterias, thresholdOffset);
                                // The diagonal corner was looked for Left of the top partner and
                                // Top of the left partner; a null result aborts as in the first
                                // pass.
                                if (SearchListAnchorPoint_4 == null) { return null; }

                                if (SearchListAnchorPoint_4.Count > 0)
                                {
                                    // Found diagonals fill the first slot, the place the start
                                    // point held in the first pass.
                                    for (int k = 0; k < SearchListAnchorPoint_4.Count; k++) { AddToResultList(ref resultList, SearchListAnchorPoint_4[k], SearchListAnchorPoint_2[i], SearchListAnchorPoint_1[j], SearchListAnchorPoint_3[0], minDistCombination); }
                                    isResultAdd = true;
                                }
                                else
                                {
                                    // A pair without a diagonal corner is still recorded, with an
                                    // Empty point in the first slot.
                                    tempAnchorPoint = new ConnectedLines();
                                    tempAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Empty;
                                    AddToResultList(ref resultList, tempAnchorPoint, SearchListAnchorPoint_2[i], SearchListAnchorPoint_1[j], SearchListAnchorPoint_3[0], minDistCombination);
                                    isResultAdd = true;
                                }

                            }
                        }
                    }
                    else if (SearchListAnchorPoint_2.Count > 0 && SearchListAnchorPoint_1.Count <= 0)
                    {
                        // Only top partners exist. The diagonal is searched Left of each top
                        // partner, and the left-partner slot is filled with Empty.
                        for (int i = 0; i < SearchListAnchorPoint_2.Count; i++)
                        {
                            SearchingCriterias.Clear();

                            // A Vertical_Left_Down top partner accepts Vertical_Left_Down or
                            // Vertical_Left_Top, and a T_Structure_Bottom_Missing one accepts
                            // T_Structure_Bottom_Missing or T_Structure_Top_Missing.
                            if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                            {
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Top);
                            }
                            else if (SearchListAnchorPoint_2[i].AnchorPointType == AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing)
                            {
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing);
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Top_Missing);
                            }

                            SearchListAnchorPoint_4 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_2[i], NextPartnerType.Left, SearchListAnchorPoint_2[i], NextPartnerType.Left, SearchingCriterias, thresholdOffset);
                            if (SearchListAnchorPoint_4 == null) { return null; }

                            // An empty search adds nothing here; if the same happens in every
                            // branch of this pass, the start point ends without any combination.
                            for (int j = 0; j < SearchListAnchorPoint_4.Count; j++)
                            {
                                tempAnchorPoint = new ConnectedLines();
                                tempAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Empty;
                                AddToResultList(ref resultList, SearchListAnchorPoint_4[j], SearchListAnchorPoint_2[i], tempAnchorPoint, SearchListAnchorPoint_3[0], minDistCombination);
                                isResultAdd = true;
                            }

                        }
                    }
                    else if (SearchListAnchorPoint_2.Count <= 0 && SearchListAnchorPoint_1.Count > 0)
                    {
                        // Only left partners exist. The diagonal is searched Top of each left
                        // partner, and the top-partner slot is filled with Empty.
                        for (int i = 0; i < SearchListAnchorPoint_1.Count; i++)
                        {
                            SearchingCriterias.Clear();
                            // A Vertical_Left_Down left partner accepts Vertical_Left_Down or
                            // T_Structure_Bottom_Missing, and a Vertical_Left_Top one accepts
                            // Vertical_Left_Top or T_Structure_Top_Missing.
                            if (SearchListAnchorPoint_1[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Down)
                            {
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Down);
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Bottom_Missing);
                            }
                            else if (SearchListAnchorPoint_1[i].AnchorPointType == AnchorPointDetection.AnchorPointType.Vertical_Left_Top)
                            {
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.Vertical_Left_Top);
                                SearchingCriterias.Add(AnchorPointDetection.AnchorPointType.T_Structure_Top_Missing);
                            }
                            SearchListAnchorPoint_4 = SearchNextAnchorPoint(anchorpointlist, SearchListAnchorPoint_1[i], NextPartnerType.Top, SearchListAnchorPoint_1[i], NextPartnerType.Top, SearchingCriterias, thresholdOffset);
                            if (SearchListAnchorPoint_4 == null) { return null; }

                            for (int j = 0; j < SearchListAnchorPoint_4.Count; j++)
                            {
                                tempAnchorPoint = new ConnectedLines();
                                tempAnchorPoint.AnchorPointType = AnchorPointDetection.AnchorPointType.Empty;
                                // The left partner keeps the third slot and the start point the
                                // fourth, with Empty standing in for the missing top partner.
                                AddToResultList(ref resultList, SearchListAnchorPoint_4[j], tempAnchorPoint, SearchListAnchorPoint_1[i], SearchListAnchorPoint_3[0], minDistCombination);
                                isResultAdd = true;
                            }

                        }
                    }
                }

                #endregion
            }
            catch (Exception e)
            {
                // The exception text is passed to safeTrace together with the method signature,
                // and null is returned just as for a failed search.
                safeTrace("SearchConnectedAnchorPointReferences_cross(ref AnchorPointCombinationList, AnchorPointList, ConnectedLines, double, double)", "exception occurs\r\n" + e.ToString());
                return null;
            }

            // Reached on success even when no combination was added; in that case no
            // AddToResultList call was made for this start point.
            return resultList;

        }


        #endregion

    }
}
