/*
 * Matches text recognised on a photographed page against text from a design and derives the scale
 * and offset that map one onto the other. DetermineParametersTextpoints drives the work:
 * CreateCombinationsTextPoints sorts both lists by each edge, FilterList trims them in place,
 * CreateCombinations builds four-point combinations ordered by span, and
 * FindBiggestMatchingTriangleOrBox picks the first pair whose bounds and texts agree. CreateRect
 * turns that pair into rectangles for the arithmetic. Every public method traces exceptions and
 * returns null or false instead of throwing.
 */
using BRAROZO.X4D.CAT.FreeTextBuilder;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows;

namespace BRAROZO.X4D.Design2.Utilities
{
    /// <summary>
    /// Class descirption: Provides useful functions about selecting and comparing TextPoints.
    /// </summary>
    public class TextPoints
    {
        #region private vars

        /// <summary>
        /// Similarity cut-off used by CompareText: two texts match when (reference length minus
        /// edit distance) divided by reference length reaches this value. Like the other fields, it
        /// is read from Parameters once, when the static fields are initialised.
        /// </summary>
        private static double _THRESHOLD_TEXT_COMPARISON = Parameters.THRESHOLD_TEXT_COMPARISON;

        /// <summary>
        /// Upper bound for the retry loops in CreateCombinationsTextPoints and
        /// DetermineParametersTextpoints; each retry starts the candidate window one index further
        /// along the sorted lists.
        /// </summary>
        private static int _MAX_ITERATION_RETRY = Parameters.MAX_ITERATION_RETRY;

        /// <summary>
        /// Width of the index window taken from each sorted list: callers pass stopIndex as
        /// startIndex plus this value, and the window fix-up slides the window back so it keeps
        /// this many entries where the list is long enough.
        /// </summary>
        private static int _MAX_ITERATIONS = Parameters.MAX_ITERATIONS;

        /// <summary>
        /// Minimum Text length kept by FindRelevantTextPoints; shorter text points are dropped
        /// before any character counting.
        /// </summary>
        private static int _MIN_TEXT_LENGTH = Parameters.MIN_TEXT_LENGTH;

        #endregion

        #region methods

        /// <summary>
        /// Writes one tagged line to the trace listeners; every catch block in the class reports
        /// through here before returning its failure value.
        /// </summary>
        private static void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities::TextPoints: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Compares a combination of textpoints with a reference combination of textpoints.
        /// </summary>
        /// <param name="combination_reference">the reference combination</param>
        /// <param name="combination_compare">the combination to compare with</param>
        /// <returns></returns>
        public static bool CompareTextpointCombination(TextPointList combination_reference, TextPointList combination_compare)
        {
            // Counts consecutive matching positions from the start; the combinations count as
            // equal only if this reaches the reference count, so one mismatch fails the whole
            // comparison.
            int same_doctSections_count = 0;
            try
            {
                // Both rectangles come from GeometryAndMath.GetRect; a result equal to
                // Int32Rect.Empty, whose four values are zero, ends the comparison with false
                // before any text is read.
                Int32Rect referenceTextpointListRect = GeometryAndMath.GetRect(combination_reference);
                if (referenceTextpointListRect == Int32Rect.Empty) { return false; }
                Int32Rect compareTextpointListRect = GeometryAndMath.GetRect(combination_compare);
                if (compareTextpointListRect == Int32Rect.Empty) { return false; }

                string text_reference;
                string text_compare;

                // Texts are compared only when CompareBoundingBoxes accepts the two rectangles, so
                // the Levenshtein work runs only for pairs that pass the geometry test.
                if(GeometryAndMath.CompareBoundingBoxes(referenceTextpointListRect, compareTextpointListRect))
                {
                    for (int index = 0; index < combination_reference.Count; index++)
                    {
                        // take the text from both textpoints
                        text_reference = combination_reference[index].Text;
                        // The compare list is indexed by the reference position, so the
                        // combinations are matched slot by slot, top with top, left with left and
                        // so on, as CreateCombinations fills them; a shorter compare list throws
                        // and the catch returns false.
                        text_compare = combination_compare[index].Text;

                        // comparing texts
                        if (!CompareText(text_reference, text_compare, _THRESHOLD_TEXT_COMPARISON)) { break; }

                        same_doctSections_count++;
                    }

                    // After the break above the count is smaller, so the method falls through to
                    // false.
                    if (same_doctSections_count == combination_reference.Count) { return true; }
                }
            }
            catch (Exception ex)
            {
                safeTrace("CompareTextpointCombination(TextPointList, TextPointList)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return false;
            }

            return false;
        }

        /// <summary>
        /// Creates combinations from the two given TextPointLists. Each combination contains exactly 4 textpoints,
        /// one from top, one from left, one from right and one from bottom.
        /// </summary>
        /// <param name="textPointListFinal_design">Design textpoints list</param>
        /// <param name="textPointListFinal_page">Textpointlist containing textpoints from the photographed page</param>
        /// <param name="retryCount">how often this function has already been run</param>
        /// <returns>a list containing the design combinations and the page combinations, if a match was found</returns>
        public static List<TextPointCombinationList> CreateCombinationsTextPoints(TextPointList textPointListFinal_design, TextPointList textPointListFinal_page, int retryCount)
        {
            // Returns a two-element list holding the design combinations then the page
            // combinations when some pair matches, an empty list when no pass finds a match, and
            // null when an exception is caught. Only the full combination lists are returned, not
            // the matched indexes, so callers search them again.
            List<double> distances = new List<double>();
            List<TextPointCombinationList> resultList = new List<TextPointCombinationList>();
            bool valueWasAdded;
            int indexOfCompareSD, indexOfReferenceSD;

            TextPointCombinationList combinations_reference = new TextPointCombinationList();
            TextPointCombinationList combinations_compare = new TextPointCombinationList();

            TextPointList sortedList_top_design = new TextPointList();
            TextPointList sortedList_left_design = new TextPointList();
            TextPointList sortedList_bottom_design = new TextPointList();
            TextPointList sortedList_right_design = new TextPointList();

            TextPointList sortedList_top_page = new TextPointList();
            TextPointList sortedList_left_page = new TextPointList();
            TextPointList sortedList_bottom_page = new TextPointList();
            TextPointList sortedList_right_page = new TextPointList();

            try
            {

                // retryCount is passed by value, so advancing it here leaves the caller's counter
                // unchanged; each pass moves the window used by FilterList and CreateCombinations
                // to start at the new retryCount.
                for (; retryCount < _MAX_ITERATION_RETRY; retryCount++)
                {
                    #region sorting of textpointlist design

                    // Sorting the textpoint lists into top,bottom,left,right  shape
                    sortedList_top_design.Clear();
                    // All eight sorted lists are cleared and rebuilt from the full inputs on every
                    // pass, because FilterList removes entries from them in place; without
                    // clearing, the previous pass's survivors would be duplicated.
                    sortedList_left_design.Clear();
                    sortedList_right_design.Clear();
                    sortedList_bottom_design.Clear();
                    // Insertion sort into four orderings at once: top ascending by Y, left
                    // ascending by X, right descending by X plus Width, bottom descending by Y
                    // plus Height. A point goes before the first entry it strictly beats, so equal
                    // keys keep input order; Y values 50, 20, 50 give top order 20, then the first
                    // 50, then the second.
                    for (int index = 0; index < textPointListFinal_design.Count; index++)
                    {
                        valueWasAdded = false;

                        #region sorting to top
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_top_design.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_design[index].BoundingBox.Y < sortedList_top_design[innerSortIndex].BoundingBox.Y)
                            {
                                sortedList_top_design.Insert(innerSortIndex, textPointListFinal_design[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        // No entry had a smaller key, or the list was still empty, so the point
                        // belongs at the end.
                        if (!valueWasAdded)
                        {
                            sortedList_top_design.Add(textPointListFinal_design[index]);
                        }
                        #endregion
                        #region sorting to left
                        valueWasAdded = false;
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_left_design.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_design[index].BoundingBox.X < sortedList_left_design[innerSortIndex].BoundingBox.X)
                            {
                                sortedList_left_design.Insert(innerSortIndex, textPointListFinal_design[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_left_design.Add(textPointListFinal_design[index]);
                        }
                        #endregion
                        #region sorting to right
                        valueWasAdded = false;
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_right_design.Count; innerSortIndex++)
                        {
                            // The right list puts the largest right edge first, so index 0 is the
                            // text reaching furthest right; the bottom list does the same with the
                            // lowest bottom edge.
                            if (textPointListFinal_design[index].BoundingBox.X + textPointListFinal_design[index].BoundingBox.Width
                                > sortedList_right_design[innerSortIndex].BoundingBox.X + sortedList_right_design[innerSortIndex].BoundingBox.Width)
                            {
                                sortedList_right_design.Insert(innerSortIndex, textPointListFinal_design[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_right_design.Add(textPointListFinal_design[index]);
                        }
                        #endregion
                        #region sorting to bottom
                        valueWasAdded = false;
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_bottom_design.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_design[index].BoundingBox.Y + textPointListFinal_design[index].BoundingBox.Height
                                > sortedList_bottom_design[innerSortIndex].BoundingBox.Y + sortedList_bottom_design[innerSortIndex].BoundingBox.Height)
                            {
                                sortedList_bottom_design.Insert(innerSortIndex, textPointListFinal_design[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_bottom_design.Add(textPointListFinal_design[index]);
                        }
                        #endregion
                    }

                    #endregion
                    #region sorting of textpointlist page

                    // Sorting the textpoint lists into top,bottom,left,right shape

                    sortedList_top_page.Clear();
                    sortedList_left_page.Clear();
                    sortedList_right_page.Clear();
                    sortedList_bottom_page.Clear();
                    // The page list gets the identical four sorts, so index i in a page list and
                    // in the matching design list hold the same rank along the same edge.
                    for (int index = 0; index < textPointListFinal_page.Count; index++)
                    {
                        valueWasAdded = false;

                        #region sorting to top
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_top_page.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_page[index].BoundingBox.Y < sortedList_top_page[innerSortIndex].BoundingBox.Y)
                            {
                                sortedList_top_page.Insert(innerSortIndex, textPointListFinal_page[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_top_page.Add(textPointListFinal_page[index]);
                        }
                        #endregion
                        #region sorting to left
                        valueWasAdded = false;
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_left_page.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_page[index].BoundingBox.X < sortedList_left_page[innerSortIndex].BoundingBox.X)
                            {
                                sortedList_left_page.Insert(innerSortIndex, textPointListFinal_page[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_left_page.Add(textPointListFinal_page[index]);
                        }
                        #endregion
                        #region sorting to right
                        valueWasAdded = false;
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_right_page.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_page[index].BoundingBox.X + textPointListFinal_page[index].BoundingBox.Width
                                > sortedList_right_page[innerSortIndex].BoundingBox.X + sortedList_right_page[innerSortIndex].BoundingBox.Width)
                            {
                                sortedList_right_page.Insert(innerSortIndex, textPointListFinal_page[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_right_page.Add(textPointListFinal_page[index]);
                        }
                        #endregion
                        #region sorting to bottom
                        valueWasAdded = false;
                        for (int innerSortIndex = 0; innerSortIndex < sortedList_bottom_page.Count; innerSortIndex++)
                        {
                            if (textPointListFinal_page[index].BoundingBox.Y + textPointListFinal_page[index].BoundingBox.Height
                                > sortedList_bottom_page[innerSortIndex].BoundingBox.Y + sortedList_bottom_page[innerSortIndex].BoundingBox.Height)
                            {
                                sortedList_bottom_page.Insert(innerSortIndex, textPointListFinal_page[index]);
                                valueWasAdded = true;
                                break;
                            }
                        }
                        if (!valueWasAdded)
                        {
                            sortedList_bottom_page.Add(textPointListFinal_page[index]);
                        }
                        #endregion
                    }
                    #endregion

                    // filter textpointlists for texts that are in both lists
                    FilterList(sortedList_top_page, sortedList_top_design, sortedList_left_page, sortedList_left_design,
                            sortedList_right_page, sortedList_right_design, sortedList_bottom_page, sortedList_bottom_design,
                            retryCount, retryCount + _MAX_ITERATIONS);

                    // create combinations using best matching (biggest area) textpoints from the sorted textpointlists
                    combinations_reference = (CreateCombinations(sortedList_top_design, sortedList_left_design, sortedList_right_design, sortedList_bottom_design,
                            retryCount, retryCount + _MAX_ITERATIONS));
                    // Both calls get the same window, so design and page combinations are drawn
                    // from the same rank ranges. A null from either call makes the Count check
                    // below throw, and the catch then returns null.
                    combinations_compare = (CreateCombinations(sortedList_top_page, sortedList_left_page, sortedList_right_page, sortedList_bottom_page,
                            retryCount, retryCount + _MAX_ITERATIONS));

                    // A side with no combination stops the retries and returns the still-empty
                    // resultList.
                    if (combinations_reference.Count <= 0 || combinations_compare.Count <= 0)
                    {
                        break;
                    }
                    //FindBiggestMatchingTriangle finds the box/combination from Page (combinations_compare) to Design (combinations_reference)    
                    int[] indexOfMatchingTriangle = FindBiggestMatchingTriangleOrBox(combinations_reference, combinations_compare);
                    indexOfCompareSD = indexOfMatchingTriangle[0];
                    indexOfReferenceSD = indexOfMatchingTriangle[1];

                    // FindBiggestMatchingTriangleOrBox gives -1 indexes when no pair matches,
                    // which moves on to the next pass; a null return would already have thrown on
                    // the indexing above and ended in the catch.
                    if (indexOfCompareSD != -1 && indexOfReferenceSD != -1)
                    {
                        // Design combinations go first and page combinations second;
                        // DetermineParametersTextpoints reads them back in that order.
                        resultList.Add(combinations_reference);
                        resultList.Add(combinations_compare);

                        break;
                    }

                }
            }
            catch (Exception ex)
            {
                safeTrace("CreateCombinationsTextPoints(TextPointList, TextPointList, int)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return null;
            }

            return resultList;
        }

        /// <summary>
        /// Creates a textpoint list from an abstract freetext object.
        /// </summary>
        /// <param name="abstractFreetext">an abstract freetext object containing textpoints</param>
        /// <returns>textpoint list</returns>
        public static TextPointList CreateTextPointList(AbstractFreeText abstractFreetext)
        {
            // Only the first entry of the first entry of the free text is read, and each of its
            // recognition items becomes one list element. A failing lookup or conversion is caught
            // and yields null.
            RecoResult recoResult_1;
            TextPointList TextPointList = new TextPointList();

            try
            {
                //select the best result (index:0)
                recoResult_1 = abstractFreetext[0][0];

                //for each textpoint
                for (int i = 0; i < recoResult_1.Count; i++)
                {
                    //create a new xFuzzyString textpoint and add it to the list
                    xFuzzyString xFuzzyString_1 = new xFuzzyString();
                    // TransformFuzzyString's return value replaces the newly created instance, so
                    // the list holds whatever that call returns for each recognition item.
                    xFuzzyString_1 = xFuzzyString_1.TransformFuzzyString(recoResult_1[i]);
                    TextPointList.Add(xFuzzyString_1);
                }
            }
            catch (Exception ex)
            {
                safeTrace("CreateTextPointList(AbstractFreeText)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return null;
            }

            return TextPointList;
        }

        /// <summary>
        /// Finds the right scaling, offset parameters using matching combinations of textpoints.
        /// </summary>
        /// <param name="textPointList_reference">reference list</param>
        /// <param name="textPointList_compare">list to compare with reference list</param>
        /// <param name="dpiX_reference">reference image x-resolution</param>
        /// <param name="dpiY_reference">reference image y-resolution</param>
        /// <param name="dpiX_compare">list image x-resolution</param>
        /// <param name="dpiY_compare">lis image y-resolution</param>
        /// <returns>A parameter set containing the required scaling and offset values</returns>
        public static ScalingOffsetParameters DetermineParametersTextpoints
            (TextPointList textPointList_reference, TextPointList textPointList_compare, int dpiX_reference, int dpiY_reference, int dpiX_compare, int dpiY_compare)
        {
            // Returns null when a DPI value is zero or negative, when matching hits an exception
            // or a null result, or when a matched combination gives an empty rectangle. When no
            // match is found it still returns parameters holding just the two DPI ratios.
            double dpiFactorX, dpiFactorY, scalingFactorX, scalingFactorY;
            int indexOfMatchingTriangle_cs, indexOfMatchingTriangle_sd, offset_x, offset_y;
            int[] indexOfBiggestMatch;
            Int32Rect referenceRect, compareRect;

            TextPointCombinationList combinationList_compare = new TextPointCombinationList();
            TextPointCombinationList combinationList_reference = new TextPointCombinationList();
            List<TextPointCombinationList> textpointCombinationLists = new List<TextPointCombinationList>();

            // parameters
            ScalingOffsetParameters ScalingOffsetParameters = new ScalingOffsetParameters();

            try
            {
                #region Checks
                // Non-positive DPI values would later be divisors; the exceptions thrown here are
                // turned into a null result by the catch below.
                if (dpiX_reference <= 0 || dpiY_reference <= 0)
                {
                    throw new Exception("The reference DPI value is below zero.");
                }
                if (dpiX_compare <= 0 || dpiY_compare <= 0)
                {
                    throw new Exception("The comparision DPI value is below zero.");
                }
                #endregion

                // Each outer pass hands retryCount to CreateCombinationsTextPoints, which runs its
                // own retries from that value up to _MAX_ITERATION_RETRY and returns two lists
                // only once a match exists; fewer lists end this loop.
                for (int retryCount = 0; retryCount < _MAX_ITERATION_RETRY; retryCount++)
                {
                    // create combinations using two lists of textpoints
                    textpointCombinationLists = CreateCombinationsTextPoints(textPointList_reference, textPointList_compare, retryCount);
                    if (textpointCombinationLists == null)
                    {
                        return null;
                    }
                    if (textpointCombinationLists.Count < 2)
                    {
                        break;
                    }
                    combinationList_reference = textpointCombinationLists[0];
                    combinationList_compare = textpointCombinationLists[1];
                    if (combinationList_reference.Count <= 0 || combinationList_compare.Count <= 0)
                    {
                        break;
                    }

                    // find the biggest combination from position 1 to 2
                    indexOfBiggestMatch = FindBiggestMatchingTriangleOrBox(combinationList_reference, combinationList_compare);
                    // The matched pair's indexes are searched for again here, because
                    // CreateCombinationsTextPoints returns only the lists.
                    if (indexOfBiggestMatch == null)
                    {
                        return null;
                    }
                    // Index 0 refers to the design list and index 1 to the page list. In the
                    // rectangles below, compareRect is built from the design combination and
                    // referenceRect from the page combination.
                    indexOfMatchingTriangle_cs = indexOfBiggestMatch[1];
                    indexOfMatchingTriangle_sd = indexOfBiggestMatch[0];

                    // if a match is found, calculate the right parameters
                    if (indexOfMatchingTriangle_cs != -1 && indexOfMatchingTriangle_sd != -1)
                    {
                        // determining the dpiFactorX 
                        dpiFactorX = (double)dpiX_reference / dpiX_compare;

                        // determining the dpiFactorY
                        dpiFactorY = (double)dpiY_reference / dpiY_compare;


                        // create rects from the found combinations
                        compareRect = CreateRect(combinationList_reference[indexOfMatchingTriangle_sd]);
                        // CreateRect returns an all-zero rectangle for an empty combination or on
                        // error; it equals Int32Rect.Empty and aborts with null.
                        if (compareRect == Int32Rect.Empty)
                        {
                            return null;
                        }
                        referenceRect = CreateRect(combinationList_compare[indexOfMatchingTriangle_cs]);
                        if (referenceRect == Int32Rect.Empty)
                        {
                            return null;
                        }

                        // find the scaling factor
                        scalingFactorX = compareRect.Width / (referenceRect.Width * dpiFactorX);
                        // Scale maps page size to design size after removing the resolution
                        // difference: design width divided by page width times dpiFactorX.
                        // Example: design rect width 800, page rect width 200, design at 300 DPI
                        // and page at 150 DPI give dpiFactorX 2.0, so scalingFactorX = 800 / (200
                        // × 2.0) = 2.0.
                        scalingFactorY = compareRect.Height / (referenceRect.Height * dpiFactorY);


                        // acount for scaling to right offset
                        offset_x = (int)Math.Round((referenceRect.X * dpiFactorX * scalingFactorX) - compareRect.X);
                        // Offset is where the scaled page corner lands minus the design corner,
                        // rounded to whole pixels. Continuing the example with page X 60 and
                        // design X 200: 60 × 2.0 × 2.0 − 200 = 40.
                        offset_y = (int)Math.Round((referenceRect.Y * dpiFactorY * scalingFactorY) - compareRect.Y);


                        ScalingOffsetParameters = new ScalingOffsetParameters(
                            dpiFactorX,
                            dpiFactorY,
                            scalingFactorX,
                            scalingFactorY,
                            offset_x,
                            offset_y);
                        // Only the first matched pair is used; break ends the retry loop.
                        break;
                    }
                }

                // When no pass set parameters, the result is rebuilt with only the DPI ratios
                // assigned, so a caller still gets the resolution scaling while the other values
                // stay as the parameterless constructor leaves them.
                if (!ScalingOffsetParameters.IsSet)
                {
                    ScalingOffsetParameters = new ScalingOffsetParameters();
                    ScalingOffsetParameters.DpiFactor_x = (double)dpiX_reference / dpiX_compare;
                    ScalingOffsetParameters.DpiFactor_y = (double)dpiY_reference / dpiY_compare;
                }
            }
            catch (Exception ex)
            {
                safeTrace("DetermineParametersTextpoints(TextPointList, TextPointList, int, int, int, int)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return null;
            }

            return ScalingOffsetParameters;
        }

        /// <summary>
        /// Finds textpoints that do not intersect with any other textpoints.
        /// </summary>
        /// <param name="textPointList">the list containing textpoints to filter</param>
        /// <returns>a list of textpoints</returns>
        public static TextPointList FindRelevantTextPoints(TextPointList textPointList)
        {
            // Filtering runs on the list returned by textPointList.Copy() in three passes: drop
            // short or noisy texts, flag overlapping rectangles, then remove the flagged points.
            // Returns null if GetRect yields an empty rectangle or an exception is caught.
            xFuzzyString currentTextPoint = new xFuzzyString();
            xFuzzyString compareTextPoint = new xFuzzyString();

            int rejectCharCount;
            int discardCharCount;
            int[] flags;
            Int32Rect currentTextPointRect, compareTextPointRect;
            string[] discardChars;

            TextPointList textPointListFiltered = new TextPointList();

            try
            {
                // copying elements from parameter to private list
                textPointListFiltered = textPointList.Copy();

                #region removing unwanted text points
                // remove textpoints with texts shorter than _MIN_TEXT_LENGTH and too many unnecessarychars
                for (int currentTextPointIndex = 0; currentTextPointIndex < textPointListFiltered.Count; currentTextPointIndex++)
                {
                    // Removing at the current index shifts the next element into it, so the index
                    // is stepped back before continue to examine that element.
                    if (textPointListFiltered[currentTextPointIndex].Text.Length < _MIN_TEXT_LENGTH)
                    {
                        textPointListFiltered.RemoveAt(currentTextPointIndex);
                        currentTextPointIndex--;
                        continue;
                    }
                    rejectCharCount = 0;
                    discardCharCount = 0;

                    // Digits and these punctuation marks count as discard characters; reject
                    // symbols from xFuzzyString are counted separately below.
                    discardChars = new string[]{ "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", ",", ".", "/", "#", "|", "_", "-", "+"};
                    for (int i = 0; i < textPointListFiltered[currentTextPointIndex].Text.Length; i++)
                    {
                        if (textPointListFiltered[currentTextPointIndex].Text[i] == xFuzzyString.RejectSymbol)
                        {
                            rejectCharCount++;
                        }
                        
                        if (discardChars.Contains(textPointListFiltered[currentTextPointIndex].Text[i].ToString()))
                        {
                            discardCharCount++;
                        }
                    }

                    // A text is dropped when either share reaches one half. Example: "AB12" has 2
                    // discard characters of 4, 0.5, and is removed; "ABC12" has 2 of 5, 0.4, and
                    // stays.
                    if ((double)rejectCharCount / (double)textPointListFiltered[currentTextPointIndex].Text.Length >= 0.5 ||
                        (double)discardCharCount / (double)textPointListFiltered[currentTextPointIndex].Text.Length >= 0.5)
                    {
                        textPointListFiltered.RemoveAt(currentTextPointIndex);
                        currentTextPointIndex--;
                        continue;
                    }
                }
                #endregion

                // flag array to flag textpoints that intersect
                flags = Enumerable.Repeat(0, textPointListFiltered.Count).ToArray();

                // flag textpoints that have an intersection
                for (int currentTextPointIndex = 0; currentTextPointIndex < textPointListFiltered.Count; currentTextPointIndex++)
                {
                    // get boundingbox of current textpoint
                    currentTextPointRect = GeometryAndMath.GetRect(textPointListFiltered[currentTextPointIndex]);
                    if (currentTextPointRect == Int32Rect.Empty) { return null; }
                    // Each point is tested only against later points and stops at its first
                    // overlap, marking both points of that pair; an empty rectangle from GetRect
                    // makes the whole method return null.
                    for (int compareTextPointIndex = currentTextPointIndex + 1; compareTextPointIndex < textPointListFiltered.Count; compareTextPointIndex++)
                    {
                        // get boundingbox of comparison textpoint
                        compareTextPointRect = GeometryAndMath.GetRect(textPointListFiltered[compareTextPointIndex]);
                        if (compareTextPointRect == Int32Rect.Empty) { return null; }
                        if (GeometryAndMath.IntersectsWith(currentTextPointRect, compareTextPointRect))
                        {
                            // flag textpoints that intersect
                            flags[currentTextPointIndex] = 1;
                            flags[compareTextPointIndex] = 1;
                            break;
                        }
                    }
                }

                // filter out textpoints that intersect
                for (int currentTextPointIndex = textPointListFiltered.Count - 1; currentTextPointIndex >= 0; currentTextPointIndex--)
                {
                    // Removal runs from the end so the remaining indexes still line up with their
                    // flags after each RemoveAt.
                    if (flags[currentTextPointIndex] == 1) { textPointListFiltered.RemoveAt(currentTextPointIndex); }
                }
            }
            catch (Exception ex)
            {
                safeTrace("FindRelevantTextPoints(TextPointList)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return null;
            }

            return textPointListFiltered;
        }

        /// <summary>
        /// Compares two strings.
        /// </summary>
        /// <param name="text_reference">the reference string for comparison</param>
        /// <param name="text_compare">the string to compare to the reference</param>
        /// <param name="threshold">the threshold decides whether both strings are equal or not</param>
        /// <returns></returns>
        private static bool CompareText(string text_reference, string text_compare, double threshold)
        {
            // Similarity is measured against the reference length only: (reference length −
            // distance) / reference length. Example: "INVOICE" against "INV0ICE" has distance 1,
            // giving 6/7 ≈ 0.857, which passes a threshold of 0.8. Argument order matters because
            // the denominator comes from the first string.
            int distance;

            try
            {
                distance = GetLevenshteinDistance(text_reference, text_compare);

                // -1 is GetLevenshteinDistance's error value, returned when it catches an
                // exception such as one from a null string.
                if (distance == -1)
                {
                    return false;
                }
                else
                {
                    // The cast makes this a floating-point division, so an empty reference gives
                    // NaN or negative infinity instead of throwing, and neither reaches a finite
                    // threshold.
                    if ((double)(text_reference.Length - distance) / text_reference.Length >= threshold)
                    {
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                safeTrace("CompareText(string, string, double)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return false;
            }

            return false;
        }

        /// <summary>
        /// Creates combinations of textpoints, one from above, left, right and below.
        /// </summary>
        /// <param name="sortedList_top">textpoint list sorted from top</param>
        /// <param name="sortedList_left">textpoint list sorted from left</param>
        /// <param name="sortedList_right">textpoint list sorted from  right</param>
        /// <param name="sortedList_bottom">textpoint list sorted from below</param>
        /// <param name="startIndex">index from where to start</param>
        /// <param name="stopIndex">index from where to stop</param>
        /// <returns></returns>
        private static TextPointCombinationList CreateCombinations(TextPointList sortedList_top, TextPointList sortedList_left, TextPointList sortedList_right, TextPointList sortedList_bottom, int startIndex, int stopIndex)
        {
            // distances of the combinations
            List<double> distances = new List<double>();

            // Returns four-point combinations, one point from each sorted list, ordered by
            // GetDistanceConnectedTextPoints from largest to smallest. An empty input list gives
            // an empty result; an exception or a -1 distance gives null.
            bool valueWasAdded;
            double tmpMag;
            int min_SD, max_SD, min_DC, max_DC, min_CS, max_CS, min_TL, max_TL;
            Rectangle rect;
            TextPointList tmpList = new TextPointList();
            TextPointCombinationList resultList = new TextPointCombinationList();

            try
            {
                // debug for empty sorted textpoint lists
                if (sortedList_top.Count > 0 && sortedList_left.Count > 0 && sortedList_right.Count > 0 && sortedList_bottom.Count > 0)
                {
                    // determining the index for positions in each list to keep combinations big enough
                    min_SD = Math.Min(startIndex, sortedList_top.Count);
                    max_SD = Math.Min(stopIndex, sortedList_top.Count);
                    // The window is [min, max) clipped to the list; when it holds fewer than
                    // _MAX_ITERATIONS entries, min moves back so it covers the last
                    // _MAX_ITERATIONS entries, or the whole list if shorter. Example with
                    // _MAX_ITERATIONS 3, startIndex 2 and 4 entries: max = min(5, 4) = 4, 4 − 2 =
                    // 2 < 3, so min becomes 1 and the window is [1, 4).
                    if (max_SD - startIndex < _MAX_ITERATIONS)
                    {
                        min_SD = Math.Max(0, sortedList_top.Count - _MAX_ITERATIONS);
                    }

                    // The other three lists test max − min instead of max − startIndex; min equals
                    // startIndex unless startIndex is past the end, where both tests give the same
                    // result for a positive _MAX_ITERATIONS.
                    min_DC = Math.Min(startIndex, sortedList_bottom.Count);
                    max_DC = Math.Min(stopIndex, sortedList_bottom.Count);
                    if (max_DC - min_DC < _MAX_ITERATIONS)
                    {
                        min_DC = Math.Max(0, sortedList_bottom.Count - _MAX_ITERATIONS);
                    }

                    min_CS = Math.Min(startIndex, sortedList_left.Count);
                    max_CS = Math.Min(stopIndex, sortedList_left.Count);
                    if (max_CS - min_CS < _MAX_ITERATIONS)
                    {
                        min_CS = Math.Max(0, sortedList_left.Count - _MAX_ITERATIONS);
                    }

                    min_TL = Math.Min(startIndex, sortedList_right.Count);
                    max_TL = Math.Min(stopIndex, sortedList_right.Count);
                    if (max_TL - min_TL < _MAX_ITERATIONS)
                    {
                        min_TL = Math.Max(0, sortedList_right.Count - _MAX_ITERATIONS);
                    }

                    // calculate the best rectangular fit to work with easier.
                    // set the size by comparing the size with the four given textpoints instead of a triangle to cut out less useful text points (e.g. watermarks)
                    rect = new Rectangle(sortedList_left[min_CS].BoundingBox.Left, sortedList_top[min_SD].BoundingBox.Top, 
                        sortedList_right[min_TL].BoundingBox.Right - sortedList_left[min_CS].BoundingBox.Left, sortedList_bottom[min_DC].BoundingBox.Bottom - sortedList_top[min_SD].BoundingBox.Top);

                    // only accept textpoints that are in the first half of the triangle (left side for left and right, top side for top and bottom), will be used to skip overproduction of combinations and
                    // check sizing
                    double threshold_height_max = rect.Height * 0.5;
                    // The frame is bounded by the first entry of each window, the outermost text
                    // on each edge within it, and all four cut-offs are half its height or width.
                    // Example: frame top 100 and height 400 reject any top candidate whose Top
                    // exceeds 300.
                    double threshold_height_min = rect.Height * 0.5;
                    double threshold_width_max = rect.Width * 0.5;
                    double threshold_width_min = rect.Width * 0.5;


                    // The nested loops try every index combination inside the four windows, up to
                    // _MAX_ITERATIONS to the fourth power candidates per call when all windows are
                    // full.
                    for (int SD_index = min_SD; SD_index < max_SD; SD_index++)
                    {
                        for (int CS_index = min_CS; CS_index < max_CS; CS_index++)
                        {
                            for (int TL_index = min_TL; TL_index < max_TL; TL_index++)
                            {
                                for (int DC_index = min_DC; DC_index < max_DC; DC_index++)
                                {
                                    //if text is too close to the middle then break
                                    if (sortedList_top[SD_index].BoundingBox.Top > rect.Top + threshold_height_max) { break; }
                                    // Every check, even one on an outer-loop point, breaks only
                                    // the innermost loop, so a failing top, left or right
                                    // candidate skips the remaining bottom candidates for this
                                    // triple while the outer loops go on.
                                    if (sortedList_left[CS_index].BoundingBox.Left > rect.Left + threshold_width_min) { break; }
                                    if (sortedList_right[TL_index].BoundingBox.Right < rect.Right - threshold_width_max) { break; }
                                    if (sortedList_bottom[DC_index].BoundingBox.Bottom < rect.Bottom - threshold_height_min) { break; }

                                    // create combination
                                    tmpList = new TextPointList();
                                    // The order top, left, right, bottom is relied on by
                                    // GetDistanceConnectedTextPoints and by the slot-by-slot text
                                    // comparison in CompareTextpointCombination.
                                    tmpList.Add(sortedList_top[SD_index]); 
                                    tmpList.Add(sortedList_left[CS_index]); 
                                    tmpList.Add(sortedList_right[TL_index]); 
                                    tmpList.Add(sortedList_bottom[DC_index]);
                                     
                                    // evaluate combinations distance
                                    tmpMag = GetDistanceConnectedTextPoints(tmpList);
                                    // -1 is the error value of GetDistanceConnectedTextPoints; it
                                    // abandons all combinations built so far and returns null.
                                    if (tmpMag == -1) { return null; }

                                    // if the distance is bigger than the last distance then save combination in list at the right position
                                    valueWasAdded = false;
                                    // Insertion keeps distances and resultList parallel and in
                                    // descending order, with an equal distance placed after the
                                    // existing one. resultList[0] is therefore the widest
                                    // combination, which FindBiggestMatchingTriangleOrBox tries
                                    // first.
                                    for (int i = 0; i < distances.Count; i++)
                                    {
                                        if (tmpMag > distances[i])
                                        {
                                            distances.Insert(i, tmpMag);
                                            resultList.Insert(i, tmpList);
                                            valueWasAdded = true;
                                            break;
                                        }
                                    }
                                    // if it's the smaller than all combinations then add the combination at the end
                                    if (!valueWasAdded)
                                    {
                                        distances.Add(tmpMag);
                                        resultList.Add(tmpList);
                                    }
                                    
                                }
                            }
                            
                        }
                    }
                }



            }
            catch (Exception ex)
            {
                safeTrace("CreateCombinations(TextPointList, TextPointList, TextPointList, TextPointList, int, int)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return null;
            }

            return resultList;
        }

        /// <summary>
        /// Creates a Rect the fits all textpoints.
        /// </summary>
        /// <param name="textpointcombinationlist">combination of textpoints</param>
        /// <returns>a rect</returns>
        private static Int32Rect CreateRect(TextPointList textpointcombinationlist)
        {
            // Sentinel extremes let the first point set every bound; width_min ends up holding the
            // largest right edge and height_min the largest bottom edge.
            int height_min = Int32.MinValue;
            int left_min = Int32.MaxValue;
            int width_min = Int32.MinValue;
            int top_min = Int32.MaxValue;
            Int32Rect result = new Int32Rect();

            try
            {
                for (int i = 0; i < textpointcombinationlist.Count; i++)
                {
                    // searching for the minimum left boundingbox
                    if (textpointcombinationlist[i].BoundingBox.X < left_min)
                    {
                        left_min = textpointcombinationlist[i].BoundingBox.X;
                    }
                    // searching for the minimum top boundingbox
                    if (textpointcombinationlist[i].BoundingBox.Y < top_min)
                    {
                        top_min = textpointcombinationlist[i].BoundingBox.Y;
                    }
                    // searching for the maximum width
                    if (textpointcombinationlist[i].BoundingBox.X + textpointcombinationlist[i].BoundingBox.Width > width_min)
                    {
                        width_min = textpointcombinationlist[i].BoundingBox.X + textpointcombinationlist[i].BoundingBox.Width;
                    }
                    // searching for the maximum height
                    if (textpointcombinationlist[i].BoundingBox.Y + textpointcombinationlist[i].BoundingBox.Height > height_min)
                    {
                        height_min = textpointcombinationlist[i].BoundingBox.Y + textpointcombinationlist[i].BoundingBox.Height;
                    }
                }

                // recalculate it in the width, height instead of x1, x2, y1, y2 shape
                if (height_min != Int32.MinValue && left_min != Int32.MaxValue && width_min != Int32.MinValue && top_min != Int32.MaxValue)
                {
                    // Converts the edges to X, Y, width and height. Example: boxes (10, 20, 30, 5)
                    // and (50, 8, 20, 6) as X, Y, Width, Height give left 10, top 8, right 70 and
                    // bottom 25, so the result is (10, 8, 60, 17).
                    result = new Int32Rect(left_min, top_min, width_min - left_min, height_min - top_min);
                }
                else
                {
                    // An empty list leaves the sentinels untouched and yields an all-zero rect
                    // equal to Int32Rect.Empty, which DetermineParametersTextpoints treats as
                    // failure; the catch returns the same value.
                    result = new Int32Rect(0, 0, 0, 0);
                }
            }
            catch (Exception ex)
            {
                safeTrace("CreateRect(TextPointList)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return new Int32Rect();
            }

            return result;
        }

        /// <summary>
        /// Filters textpointlists to contain only textpoints that are contained in each list.
        /// </summary>
        /// <param name="sortedList_top">page textpointlist sorted from top</param>
        /// <param name="sortedList_top_ref">design textpointlist sorted to top</param>
        /// <param name="sortedList_left">page textpointlist sorted from left</param>
        /// <param name="sortedList_left_ref">design textpointlist sorted from left</param>
        /// <param name="sortedList_right">page textpointlist sorted from right</param>
        /// <param name="sortedList_right_ref">design textpointlist sorted to right</param>
        /// <param name="sortedList_bottom">page textpointlist sorted from below</param>
        /// <param name="sortedList_bottom_ref">design textpointlist sorted to below</param>
        /// <param name="startIndex">index from where to start</param>
        /// <param name="stopIndex">index from where to stop</param>
        private static void FilterList(TextPointList sortedList_top, TextPointList sortedList_top_ref, TextPointList sortedList_left, TextPointList sortedList_left_ref,
            TextPointList sortedList_right, TextPointList sortedList_right_ref, TextPointList sortedList_bottom, TextPointList sortedList_bottom_ref,
            int startIndex, int stopIndex)
        {
            // All eight lists are changed in place: points lying in the wrong half of each edge's
            // frame are dropped, first from the page lists and then from the design lists, and
            // afterwards each list keeps only points whose text matches one in its counterpart.
            // Only the page lists are checked for emptiness, and an exception is traced, leaving
            // the lists filtered only as far as the work got.
            try
            {
                // debug for empty sorted lists
                if (sortedList_top.Count > 0 && sortedList_left.Count > 0 && sortedList_right.Count > 0 && sortedList_bottom.Count > 0)
                {
                    int min_SD, max_SD;
                    int min_DC, max_DC;
                    int min_CS, max_CS;
                    int min_TL, max_TL;
                    double heightThreshold_upper, heightThreshold_lower, widthThreshold_upper, widthThreshold_lower;

                    // calculate the indices for the rect to keep the combinations big enough
                    // at least has to be one combination, used for the SD textpoints 
                    min_SD = Math.Min(startIndex, sortedList_top.Count);
                    // These window indexes come from the page lists' counts and are reused for the
                    // design frame below, so a design list too short for them throws into the
                    // catch after the page lists have already been trimmed.
                    max_SD = Math.Min(stopIndex, sortedList_top.Count);
                    if (max_SD - startIndex < _MAX_ITERATIONS)
                    {
                        min_SD = Math.Max(0, sortedList_top.Count - _MAX_ITERATIONS);
                    }
                    // used for the DC textpoints
                    min_DC = Math.Min(startIndex, sortedList_bottom.Count);
                    max_DC = Math.Min(stopIndex, sortedList_bottom.Count);
                    if (max_DC - startIndex < _MAX_ITERATIONS)
                    {
                        min_DC = Math.Max(0, sortedList_bottom.Count - _MAX_ITERATIONS);
                    }
                    // used for the CS textpoints
                    min_CS = Math.Min(startIndex, sortedList_left.Count);
                    max_CS = Math.Min(stopIndex, sortedList_left.Count);
                    if (max_CS - startIndex < _MAX_ITERATIONS)
                    {
                        min_CS = Math.Max(0, sortedList_left.Count - _MAX_ITERATIONS);
                    }
                    // used for the TL textpoints
                    min_TL = Math.Min(startIndex, sortedList_right.Count);
                    max_TL = Math.Min(stopIndex, sortedList_right.Count);
                    if (max_TL - startIndex < _MAX_ITERATIONS)
                    {
                        min_TL = Math.Max(0, sortedList_right.Count - _MAX_ITERATIONS);
                    }

                    // Calculate triangle 
                    Rectangle rect = new Rectangle(
                        sortedList_left[min_CS].BoundingBox.Left, 
                        sortedList_top[min_SD].BoundingBox.Top, 
                        sortedList_right[min_TL].BoundingBox.Right - sortedList_left[min_CS].BoundingBox.Left, 
                        sortedList_bottom[min_DC].BoundingBox.Bottom - sortedList_top[min_SD].BoundingBox.Top);

                    // set thresholds for height and width
                    // to filter out textpoints lying in the middle
                    heightThreshold_upper = rect.Height * 0.5;
                    // Example: a frame with top 100 and height 400 has a cut-off at 300, so a
                    // top-list point with Top 320 is removed while one at 280 stays.
                    heightThreshold_lower = rect.Height *0.5;
                    widthThreshold_upper = rect.Width * 0.5;
                    widthThreshold_lower = rect.Width * 0.5;

                    #region filtering

                    // Filter sorted lists to only contain points that are not in the middle of the 
                    // text block
                    for (int i = 0; i < sortedList_top.Count; i++)
                    {
                        if (sortedList_top[i].BoundingBox.Top > rect.Top + heightThreshold_upper)
                        {
                            // RemoveAt shifts the following points down, so i is decremented to
                            // check the same slot again.
                            sortedList_top.RemoveAt(i);
                            i--;
                        }
                    }
                   
                    for (int i = 0; i < sortedList_left.Count; i++)
                    {
                        if (sortedList_left[i].BoundingBox.Left > rect.Left + widthThreshold_lower)
                        {
                            sortedList_left.RemoveAt(i);
                            i--;
                        }
                    }

                    for (int i = 0; i < sortedList_right.Count; i++)
                    {
                        if (sortedList_right[i].BoundingBox.Right < rect.Right - widthThreshold_upper)
                        {
                            sortedList_right.RemoveAt(i);
                            i--;
                        }
                    }
                    
                    for (int i = 0; i < sortedList_bottom.Count; i++)
                    {
                        if (sortedList_bottom[i].BoundingBox.Bottom < rect.Bottom - heightThreshold_lower)
                        {
                            sortedList_bottom.RemoveAt(i);
                            i--;
                        }
                    }
                    #endregion

                    #region filter_ref
                    // filter reference lists
                    Rectangle refRect = new Rectangle(
                        sortedList_left_ref[min_CS].BoundingBox.Left, 
                        sortedList_top_ref[min_SD].BoundingBox.Top, 
                        sortedList_right_ref[min_TL].BoundingBox.Right - sortedList_left_ref[min_CS].BoundingBox.Left, 
                        sortedList_bottom_ref[min_DC].BoundingBox.Bottom - sortedList_top_ref[min_SD].BoundingBox.Top);

                    // The design frame is built the same way from the design lists at the
                    // page-derived indexes, with its own half-size thresholds.
                    heightThreshold_upper = refRect.Height * 0.5;
                    heightThreshold_lower = refRect.Height * 0.5;
                    widthThreshold_upper = refRect.Width * 0.5;
                    widthThreshold_lower = refRect.Width * 0.5;

                    for (int i = 0; i < sortedList_top_ref.Count; i++)
                    {
                        if (sortedList_top_ref[i].BoundingBox.Top > refRect.Top + heightThreshold_upper)
                        {
                            sortedList_top_ref.RemoveAt(i);
                            i--;
                        }
                    }
                    for (int i = 0; i < sortedList_left_ref.Count; i++)
                    {
                        if (sortedList_left_ref[i].BoundingBox.Left > refRect.Left + widthThreshold_lower)
                        {
                            sortedList_left_ref.RemoveAt(i);
                            i--;
                        }
                    }

                    for (int i = 0; i < sortedList_right_ref.Count; i++)
                    {
                        if (sortedList_right_ref[i].BoundingBox.Right < refRect.Right - widthThreshold_upper)
                        {
                            sortedList_right_ref.RemoveAt(i);
                            i--;
                        }
                    }
                    for (int i = 0; i < sortedList_bottom_ref.Count; i++)
                    {
                        if (sortedList_bottom_ref[i].BoundingBox.Bottom < refRect.Bottom - heightThreshold_lower)
                        {
                            sortedList_bottom_ref.RemoveAt(i);
                            i--;
                        }
                    }
                    #endregion

                    #region st

                    // within one pattern, gets textpoint in list and removes textpoints in other list
                    FilterListWithList(sortedList_top, sortedList_top_ref);
                    // The cross-filter runs both ways for each edge; the second call compares
                    // against the already reduced first list, so a design point survives only if
                    // it matches a page point that itself found a design match.
                    FilterListWithList(sortedList_top_ref, sortedList_top);

                    FilterListWithList(sortedList_left, sortedList_left_ref);
                    FilterListWithList(sortedList_left_ref, sortedList_left);

                    FilterListWithList(sortedList_right, sortedList_right_ref);
                    FilterListWithList(sortedList_right_ref, sortedList_right);

                    FilterListWithList(sortedList_bottom, sortedList_bottom_ref);
                    FilterListWithList(sortedList_bottom_ref, sortedList_bottom);
                    #endregion
                }
            }
            catch (Exception ex)
            {
                safeTrace("FilterList(TextPointList, TextPointList, TextPointList, TextPointList, TextPointList" +
                    ", TextPointList, TextPointList, TextPointList, int, int)", ("exception occurs" + Environment.NewLine + ex.ToString()));
            }
        }
        
        /// <summary>
        /// Filters a list so it only contains textpoints that are in a comparison list.
        /// </summary>
        /// <param name="listToBeFiltered">the list that gets filtered</param>
        /// <param name="list_compare">the list to compare with</param>
        private static void FilterListWithList(TextPointList listToBeFiltered, TextPointList list_compare)
        {
            // Keeps an entry only if CompareText accepts it against some entry of list_compare;
            // the compare entry is passed first, so similarity is scaled by the compare text's
            // length. An exception stops the filtering part way and is only traced.
            bool textPointFound;

            try
            {
                // compare each TextPointList texts to each other
                for (int outerTextPointListIndex = 0; outerTextPointListIndex < listToBeFiltered.Count; outerTextPointListIndex++)
                {
                    string text = listToBeFiltered[outerTextPointListIndex].Text;
                    textPointFound = false;
                    for (int innerTextPointListIndex = 0; innerTextPointListIndex < list_compare.Count; innerTextPointListIndex++)
                    {
                        // if textpoints are found stop comparing
                        if (CompareText(list_compare[innerTextPointListIndex].Text, text, _THRESHOLD_TEXT_COMPARISON))
                        {
                            textPointFound = true;
                            break;
                        }
                    }
                    // if text was not found in any other textpoint, remove textpoint at the current position

                    if (!textPointFound)
                    {
                        // Stepping the index back re-examines the entry that moved into this slot.
                        listToBeFiltered.RemoveAt(outerTextPointListIndex);
                        outerTextPointListIndex--;
                    }
                }
            }
            catch (Exception ex)
            {
                safeTrace("FilterListWithList(TextPointList, TextPointList)", ("exception occurs" + Environment.NewLine + ex.ToString()));
            }
        }

        /// <summary>
        /// Finds the biggest matching combination of two TextPointCombinationLists.
        /// </summary>
        /// <param name="list_reference">reference list: design</param>
        /// <param name="list_comparing">comparing list: page</param>
        /// <returns></returns>
        private static int[] FindBiggestMatchingTriangleOrBox(TextPointCombinationList list_reference, TextPointCombinationList list_comparing)
        {
            // The array holds the design index first and the page index second; -1 in both means
            // no pair matched.
            int[] indexes = new int[2]{ -1, -1};

            try
            {
                TextPointList tpClist, tpSDlist; 

                // Design combinations are scanned in stored order, widest first as
                // CreateCombinations sorts them, and the first accepted pair is returned. The
                // result is the widest design combination that has any match, paired with the
                // first page combination accepted for it.
                for (int currentReferenceIndex = 0; currentReferenceIndex < list_reference.Count; currentReferenceIndex++)
                {
                    tpSDlist = list_reference[currentReferenceIndex];
                    for (int currentCompareIndex = 0; currentCompareIndex < list_comparing.Count; currentCompareIndex++)
                    {
                        tpClist = list_comparing[currentCompareIndex];

                        // comparing combination to each other
                        if (CompareTextpointCombination(tpSDlist, tpClist))
                        {
                            indexes[0] = currentReferenceIndex;
                            indexes[1] = currentCompareIndex;
                            return indexes;
                        }
                    }

                }
            }
            catch (Exception ex)
            {
                safeTrace("FindBiggestMatchingTriangleOrBox(TextPointCombinationList, TextPointCombinationList)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return null;
            }

            return indexes;
        }

        /// <summary>
        /// Calculates the total distance of connected textpoints.
        /// </summary>
        /// <param name="textpointlist">a list of textpoints</param>
        /// <returns>the distance</returns>
        private static double GetDistanceConnectedTextPoints(TextPointList textpointlist)
        {
            // Returns -1 unless the list has exactly four points, read as top, left, right and
            // bottom in the order CreateCombinations adds them.
            double distance = -1;

            try
            {
                if (textpointlist.Count == 4)
                {
                    int min_y, min_x, max_x;

                    min_y = textpointlist[0].BoundingBox.Top;
                    min_x = textpointlist[1].BoundingBox.Left;
                    max_x = textpointlist[2].BoundingBox.Right;
                    // All operands are int, so the sum is halved with integer division before it
                    // is stored as double. Example: top 100, bottom 401, left 50 and right 550
                    // give (301 + 500) / 2 = 400, not 400.5.
                    distance = ((textpointlist[3].BoundingBox.Bottom - min_y) + (max_x - min_x)) / 2;

                }
            }
            catch (Exception ex)
            {
                safeTrace("GetDistanceConnectedTextPoints(TextPointList)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return -1;
            }

            return distance;
        }

        /// <summary>
        /// Calculates the levenshtein distance, a measure of similarity of two strings.
        /// </summary>
        /// <param name="s">a string</param>
        /// <param name="t">a second string</param>
        /// <returns></returns>
        private static int GetLevenshteinDistance(string s, string t)
        {
            // Edit distance by dynamic programming: d[i, j] is the fewest single-character
            // insertions, deletions or substitutions that turn the first i characters of s into
            // the first j of t. Returns -1 if an exception is caught, such as one from a null
            // string. Example: "kitten" to "sitting" gives 3.
            int levenshteinDistance;
            int m;
            int n;
            int[,] d;                // matrix
            int cost;                // cost

            try
            {
                // Step 1
                n = s.Length;
                m = t.Length;
                // The matrix has (n + 1) × (m + 1) cells, so time and memory grow with the product
                // of the two lengths; it is allocated before the empty-string shortcuts.
                d = new int[n + 1, m + 1];

                // Step 2
                if (n == 0)
                {
                    // With one string empty, the distance is the other string's length: that many
                    // insertions or deletions.
                    levenshteinDistance = m;
                }
                else if (m == 0)
                {
                    levenshteinDistance = n;
                }
                else
                {
                    // Step 3
                    for (int i = 0; i <= n; d[i, 0] = i++) { }
                    // The first row and column hold the cost of reaching each prefix from nothing.
                    // The empty loop bodies do their work in the increment clause, storing i or j
                    // and then advancing it.
                    for (int j = 0; j <= m; d[0, j] = j++) { }

                    // Step 4
                    for (int i = 1; i <= n; i++)
                    {
                        //Step 5
                        for (int j = 1; j <= m; j++)
                        {
                            // Step 6
                            cost = (t[j - 1] == s[i - 1]) ? 0 : 1;

                            // Step 7
                            d[i, j] = Math.Min(Math.Min(d[i - 1, j] + 1, d[i, j - 1] + 1), d[i - 1, j - 1] + cost);
                        }
                    }
                    // Step 8
                    levenshteinDistance = d[n, m];
                }
            }
            catch (Exception ex)
            {
                safeTrace("GetLevenshteinDistance(string, string)", ("exception occurs" + Environment.NewLine + ex.ToString()));

                return -1;
            }

            return levenshteinDistance;
        }

        #endregion
    }
}
