/*
 * Finds field values in recognised page text and writes them into result regions. Key segments are
 * matched by regular expression or by table, a value is then sought to their right or in the lines
 * below, and the candidates are scored so that either the best one or every good one is stored.
 * SearchField chooses the pages, guards the field-weight budget and, unless a trained value is
 * reloaded, calls FindField per page. FindField runs FindKeys, then FindAdditionalKeys, AsDict and
 * ValueCands4Keys on a cloned page, and ranks what they return. SearchFieldInTable runs
 * SearchField into a scratch field, then places values into table rows by learned geometric
 * offsets.
 */
using System;
using System.Linq;
using System.Xml;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.Collections.Generic;
using System.Drawing;

using Zendelor.DRID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DFingerprint.Interop;
using Zendelor.Verify.Interop;
using Zendelor.LibDGraph2.Interop;
using ERegionType = Zendelor.DRID.Interop.ERegionType;
using ITable = Zendelor.DRID.Interop.ITable;

namespace DContextEngine.Finders
{
    /// <summary>
    /// All instance methods read pages through the EnhancedText field, which both constructors set.
    /// The static methods build their own free text from the SuperDoc they receive and do not use
    /// it.
    /// </summary>
    public class FieldFinder
    {
        // Instance of Enhalced Text
        private CEnhancedText EnhancedText;

        /// <summary>
        /// Wraps an already built CEnhancedText, so page text and segment merging come from the
        /// caller's object.
        /// </summary>
        internal FieldFinder(CEnhancedText Freetext)
        {
            EnhancedText = Freetext;
        }

        /// <summary>
        /// Builds the text from SD: free text extracted with gClassifierPrefix is loaded into a
        /// fresh CRecoText through Reset, which receives the same prefix, and the result is then
        /// wrapped in a CEnhancedText.
        /// </summary>
        public FieldFinder(SuperDoc SD)
        {
            CRecoText txt = new CRecoText();

            txt.Reset(new CFreeText(Externals.FreeText.FromSD(SD, ContextGlobals.gClassifierPrefix)), ContextGlobals.gClassifierPrefix);

            EnhancedText = new CEnhancedText(txt);

        }

        /// <summary>
        /// Tests whether box 1 (l1,t1,r1,b1) falls in search area 2. The vertical extents must
        /// reach MatchRatioY and the horizontal extents must reach MatchRatioX, both measured by
        /// modBase.GetLinePercentageCoverage. Every caller in this class passes 0.3 across and 0.7
        /// down, so vertical agreement has to reach the larger ratio.
        /// </summary>
        private bool MatchValueToSearchArea(int l1, int t1, int r1, int b1, int l2, int t2, int r2, int b2, double MatchRatioX, double MatchRatioY)
        {
            try
            {

                // Each axis is tried with its intervals in both argument orders and passes if
                // either order reaches the ratio. The horizontal test runs only after the vertical
                // one has passed.
                if (modBase.GetLinePercentageCoverage(t1, b1, t2, b2) >= MatchRatioY || modBase.GetLinePercentageCoverage(t2, b2, t1, b1) >= MatchRatioY)
                {
                    if (modBase.GetLinePercentageCoverage(l1, r1, l2, r2) >= MatchRatioX || modBase.GetLinePercentageCoverage(l2, r2, l1, r1) >= MatchRatioX)
                    {
                        return true;
                    }
                }

                return false;
            }
            catch (Exception e)
            {
                System.String tststr = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Cuts a segment that holds a leading text part glued to a value into two new fields, nf1
        /// and nf2, and returns true. It returns false and leaves nf1 and nf2 untouched when the
        /// key has no table, the value has no regular expression, the whole segment already matches
        /// as a value, or the split pattern does not report the required positions.
        /// </summary>
        private bool SplitField(CMatchParams KeyMatchParams, CMatchParams ValueMatchParams, field objField, ref field nf1, ref field nf2)
        {
            int c1;
            int c2;
            string s1;
            string s2;
            System.String szV = "";


            try
            {
                double q;
                int rid;
                bool result = false;
                // Splitting runs only for table-based keys whose value has a regular expression;
                // on any other search FindAdditionalKeys gets false back and keeps the original
                // segment.
                if (KeyMatchParams.Table.Length > 0 && ValueMatchParams.RegExp.Length > 0)
                {
                    s1 = objField.value;
                    // A segment that already matches as a complete value is not split, so whole
                    // values are never broken apart.
                    if (Matching.Value(ValueMatchParams, s1, out q, out rid, ref szV, false))
                        return result;

                    // Group 1 takes a run of letters, the characters of RegBase.RejectCharRE and
                    // the listed punctuation and umlauts, and group 2 is the value expression. The
                    // pattern therefore matches a text prefix that is directly followed by a
                    // value.
                    s2 = "([[\\]a-zA-Z,.+" + RegBase.RejectCharRE
                             + ":;/\\\\=äöüÄÖÜß#&§$%'!|\"_*~{}@-]*)("
                             + ValueMatchParams.RegExp + ")";

                    // GetSubfieldByRE is asked for subgroup 1 and reports c1 and c2. The split
                    // happens only when c1 is 1 and c2 is above 1.
                    if(RegBase.GetSubfieldByRE(s2, 1, true, ref objField.value, out c1, out c2)) {
                        if (c1 == 1 && c2 > 1)
                        {
                            // The first c2 characters form the left part; for example, c2 = 3 on
                            // "Nr.12345" gives s1 = "Nr.". The remainder comes from
                            // ConvertTo.Substring starting at c2.
                            s1 = objField.value.Substring(0, c2);
                            szV = ConvertTo.Substring(objField.value, c2);
                            modDebug.log_debug2("axSplitField", "Split '" + objField.value + " -> '" + s1 + "' '" + szV + "'");
                            nf1 = new field();
                            // AssignLeft and AssignRight build the two halves from objField with
                            // the given texts; FindAdditionalKeys then puts nf1 and nf2 in place
                            // of objField in its new segment list.
                            nf1.AssignLeft(objField, s1);
                            nf2 = new field();
                            nf2.AssignRight(objField, szV);
                            result = true;
                        }
                    }

                }

                return result;

            }
            catch (Exception e)
            {
                System.String tststr = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Fills sf.TargetField in each row of the position table. Value candidates found in the
        /// document are related to each row's PosTotalNetAmount field, the offset confirmed most
        /// often is chosen, and each row takes the candidate lying at that offset. Returns true
        /// when a relation was chosen or the table attribute already marks the field as done, and
        /// false when nothing could be decided.
        /// </summary>
        public bool SearchFieldInTable(SuperDoc SuperDoc, RID Result, CSearchField sf)
        {
            bool bResult;
            RID target_rid = null;
            try
            {
                bResult = false;
                modDebug.log_debug("AxSearchFieldInTable", sf.TargetField + ", " + sf.KeyMatchParams.PreFormatExp + ", " + sf.KeyMatchParams.RegExp + ", " + sf.ValueMatchParams.RegExp);
                
                // Both modes are overwritten on the caller's sf. Every candidate is then kept as
                // an alternative, and pages are scanned first to last, which also lets SearchField
                // take its trained-field path.
                sf.KeySearchMode = CSearchField.EKeySearchMode.All;
                sf.DocSearchMode = CSearchField.EDocSearchMode.AllFirstToLast;
                IField irid;
                IField irid2;
                IField irid3;
                IRow  irow;
                IRow  irowNext;
                // The position table is the region that gFieldMapping.TableOfPositionData names in
                // Result; a table without rows ends the search at once with false.
                ITable pegr_td = (ITable)modBase.GetOutputRegion(Result, ContextBase.gFieldMapping.TableOfPositionData);
                if (pegr_td.Rows.Count == 0)
                    return false;

                // A non-empty "TSF:" attribute for the target field ends the call with true before
                // any candidate search runs or any field weight is charged.
                string str = pegr_td.get_Attribute("TSF:" + sf.TargetField);

                // Has been already set
                if (!string.IsNullOrEmpty(str))
                    return true;

                // The search runs into a scratch RID and a field named after the target, so the
                // value candidates are collected as alternatives of irid. Passing CountWeight as
                // true makes SearchField check and charge the field-weight budget.
                target_rid = new RIDClass();
                irid = (IField)target_rid.Regions.Create(sf.TargetField, ERegionType.rrtField);
                SearchField(SuperDoc, Result, sf, irid, true);
                // With no candidate there is nothing to distribute, so false is returned.
                if (irid.Alternatives.Count == 0)
                    return bResult;
                if (pegr_td.Rows.Count == 0)
                    throw new ApplicationException("Rows.Count = 0");
                if (irid.Alternatives.Count == 0)
                    throw new ApplicationException("Alternatives.Count = 0");
                // Each alternative gets one above relation and one below relation. As default
                // structs they start with Valid and IsOnNextPage false and with all offsets and
                // counts at 0.
                TGeomRelation[] aboveRelations = new TGeomRelation[irid.Alternatives.Count];
                TGeomRelation[] belowRelations = new TGeomRelation[irid.Alternatives.Count];
                // The first alternative seeds the above cursor and the last alternative seeds the
                // below cursor, so the two passes start at opposite ends of the table.
                IValue ivalue = irid.Alternatives[0];
                IRow irowP1 = null;
                IRow irowP2 = null;
                IRow irowN1 = null;
                IRow irowN2 = null;
                modDebug.log_debug2("AxSearchFieldInTable", "Init above row");
                modDebug.log_debug2("AxSearchFieldInTable", "Value: 0" + modDebug.PrintIValue(ivalue));
                // The above pass starts at the first row whose bottom is at or below the first
                // alternative's top on the same sheet, or at the first row on a later sheet;
                // irowP2 holds the row after it. If no row qualifies, irowP1 stays null and every
                // above relation ends up invalid.
                int topRowIndex = 0;
                while (topRowIndex <= pegr_td.Rows.Count - 1)
                {
                    if (ivalue.BoundingBox.Top <= pegr_td.Rows[topRowIndex].BoundingBox.Bottom && ivalue.SheetIndex == pegr_td.Rows[topRowIndex].SheetIndex || ivalue.SheetIndex < pegr_td.Rows[topRowIndex].SheetIndex)
                    {
                        irowP1 = pegr_td.Rows[topRowIndex];
                        modDebug.log_debug2("AxSearchFieldInTable", "Start above row: " + topRowIndex.ToString() + modDebug.PrintRowBBox(irowP1));
                        if (pegr_td.Rows.Count > topRowIndex + 1)
                        {
                            irowP2 = pegr_td.Rows[topRowIndex + 1];
                            break;
                        }
                        else
                        {
                            irowP2 = null;
                            break;
                        }
                    }
                    else
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Skip row: " + topRowIndex.ToString() + modDebug.PrintRowBBox(pegr_td.Rows[topRowIndex]));
                        topRowIndex++;
                    }
                }
                // The below pass mirrors the start from the end. Using the last alternative, it
                // walks back to the last row whose top is at or above the value's bottom on the
                // same sheet, or that lies on an earlier sheet, and irowN2 holds the row before
                // it.
                ivalue = irid.Alternatives[irid.Alternatives.Count - 1];
                modDebug.log_debug2("AxSearchFieldInTable", "Init below row");
                modDebug.log_debug2("AxSearchFieldInTable", "Value: " + (irid.Alternatives.Count - 1).ToString() + modDebug.PrintIValue(ivalue));
                int bottomRowIndex = pegr_td.Rows.Count - 1;
                while (bottomRowIndex >= 0)
                {
                    if (ivalue.BoundingBox.Bottom >= pegr_td.Rows[bottomRowIndex].BoundingBox.Top && ivalue.SheetIndex == pegr_td.Rows[bottomRowIndex].SheetIndex || ivalue.SheetIndex > pegr_td.Rows[bottomRowIndex].SheetIndex)
                    {
                        irowN1 = pegr_td.Rows[bottomRowIndex];
                        modDebug.log_debug2("AxSearchFieldInTable", "Start below row: " + bottomRowIndex.ToString() + modDebug.PrintRowBBox(irowN1));
                        if (bottomRowIndex > 0)
                        {
                            irowN2 = pegr_td.Rows[bottomRowIndex - 1];
                            break;
                        }
                        else
                        {
                            irowN2 = null;
                            break;
                        }
                    }
                    else
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Skip row: " + bottomRowIndex.ToString() + modDebug.PrintRowBBox(pegr_td.Rows[bottomRowIndex]));
                        bottomRowIndex--;
                    }
                }
                modDebug.log_debug2("AxSearchFieldInTable", "Calculate all above relations");
                int aboveValueIndex = 0;
                // Alternatives are taken in list order. The row cursor irowP1 only moves forward
                // and carries over to the next alternative, so each value gets the first row from
                // the cursor that reaches down to its top, or a nearer row after it.
                while (aboveValueIndex <= irid.Alternatives.Count - 1)
                {
                    ivalue = irid.Alternatives[aboveValueIndex];
                    modDebug.log_debug2("AxSearchFieldInTable", "Value: " + aboveValueIndex.ToString() + modDebug.PrintIValue(ivalue));
                    while (irowP1 != null)
                    {
                        // When the value lies below the current row on the same sheet, or on a
                        // later sheet, the cursor steps to the next row and fetches the one after
                        // it; with no further row the cursor becomes null.
                        if (ivalue.BoundingBox.Top > irowP1.BoundingBox.Bottom && ivalue.SheetIndex == irowP1.SheetIndex || ivalue.SheetIndex > irowP1.SheetIndex)
                        {
                            irowP1 = irowP2;
                            if (irowP1 != null)
                                modDebug.log_debug2("AxSearchFieldInTable", "Switch (1) to row: " + irowP1.Index.ToString() + modDebug.PrintRowBBox(irowP1));
                            if (irowP1 != null)
                            {
                                if (pegr_td.Rows.Count > irowP1.Index + 1)
                                {
                                    irowP2 = pegr_td.Rows[irowP1.Index + 1];
                                }
                                else
                                {
                                    irowP2 = null;
                                }
                            }
                            continue;
                        }
                        // The cursor also steps on when the next row still reaches down to the
                        // value's top and its bottom lies closer to the value's bottom. For
                        // example, with a value bottom of 520, a current row bottom of 560 and a
                        // next row bottom of 530, 10 < 40, so the next row is taken.
                        if (irowP2 != null)
                        {
                            if (ivalue.BoundingBox.Top <= irowP2.BoundingBox.Bottom && ivalue.SheetIndex == irowP2.SheetIndex && Math.Abs((double)(ivalue.BoundingBox.Bottom - irowP2.BoundingBox.Bottom)) < Math.Abs((double)(ivalue.BoundingBox.Bottom - irowP1.BoundingBox.Bottom)))
                            {
                                irowP1 = irowP2;
                                if (irowP1 != null)
                                    modDebug.log_debug2("AxSearchFieldInTable", "Switch (2) to row: " + irowP1.Index.ToString() + modDebug.PrintRowBBox(irowP1));
                                if (irowP1 != null)
                                {
                                    if (pegr_td.Rows.Count > irowP1.Index + 1)
                                    {
                                        irowP2 = pegr_td.Rows[irowP1.Index + 1];
                                        continue;
                                    }
                                    else
                                    {
                                        irowP2 = null;
                                        continue;
                                    }
                                }
                                else
                                    continue;
                            }
                        }
                        // When neither condition holds, the current row is the one for this value.
                        break;
                    }
                    // An exhausted cursor means the value lies after every row, so it gets no
                    // above relation.
                    if (irowP1 == null)
                    {
                        aboveRelations[aboveValueIndex].Valid = false;
                    }
                    else
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Selected above row: " + irowP1.Index.ToString() + modDebug.PrintRowBBox(irowP1));
                        aboveRelations[aboveValueIndex].Valid = true;
                        aboveRelations[aboveValueIndex].RowIndex = irowP1.Index;
                        aboveRelations[aboveValueIndex].MatchCount = 0;
                        // A row on a different sheet than the value only sets IsOnNextPage. Its
                        // offsets stay at 0, and such relations are skipped in elimination and
                        // scoring.
                        if (irowP1.SheetIndex != ivalue.SheetIndex)
                        {
                            aboveRelations[aboveValueIndex].IsOnNextPage = true;
                            modDebug.log_debug2("AxSearchFieldInTable", "-> row on next page");
                        }
                        else
                        {
                            // Offsets are measured from the row's PosTotalNetAmount value box:
                            // Left and Right against its right edge, Top and Bottom against its
                            // bottom edge. For example, an amount box with right 1800 and bottom
                            // 900 and a value box of 1500,880,1700,910 give Left -300, Top -20,
                            // Right -100 and Bottom 10.
                            irid2 = (IField)irowP1.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                            aboveRelations[aboveValueIndex].Left = ivalue.BoundingBox.Left - irid2.Value.BoundingBox.Right;
                            aboveRelations[aboveValueIndex].Top = ivalue.BoundingBox.Top - irid2.Value.BoundingBox.Bottom;
                            aboveRelations[aboveValueIndex].Right = ivalue.BoundingBox.Right - irid2.Value.BoundingBox.Right;
                            aboveRelations[aboveValueIndex].Bottom = ivalue.BoundingBox.Bottom - irid2.Value.BoundingBox.Bottom;
                        }
                    }
                    aboveValueIndex++;
                }
                modDebug.log_debug2("AxSearchFieldInTable", "Calculate all below relations");
                // The below pass takes alternatives from last to first, with irowN1 moving only
                // toward the first row. Each value gets the last row that starts at or above its
                // bottom, or a preceding row that lies nearer.
                int belowValueIndex = irid.Alternatives.Count - 1;
                while (belowValueIndex >= 0)
                {
                    ivalue = irid.Alternatives[belowValueIndex];
                    modDebug.log_debug2("AxSearchFieldInTable", "Value: " + belowValueIndex.ToString() + modDebug.PrintIValue(ivalue));
                    while (irowN1 != null)
                    {
                        // When the value lies above the current row on the same sheet, or on an
                        // earlier sheet, the cursor moves to the preceding row.
                        if (ivalue.BoundingBox.Bottom < irowN1.BoundingBox.Top && ivalue.SheetIndex == irowN1.SheetIndex || ivalue.SheetIndex < irowN1.SheetIndex)
                        {
                            irowN1 = irowN2;
                            if (irowN1 != null)
                                modDebug.log_debug2("AxSearchFieldInTable", "Switch (1) to row: " + irowN1.Index.ToString() + modDebug.PrintRowBBox(irowN1));
                            if (irowN1 != null)
                            {
                                if (irowN1.Index > 0)
                                {
                                    irowN2 = pegr_td.Rows[irowN1.Index - 1];
                                }
                                else
                                {
                                    irowN2 = null;
                                }
                            }
                            continue;
                        }
                        // The cursor also moves up when the value still reaches the current row's
                        // top on the same sheet and the value's top is nearer to the preceding
                        // row's top than to the current row's top.
                        if (irowN2 != null)
                        {
                            if (ivalue.BoundingBox.Bottom >= irowN1.BoundingBox.Top && ivalue.SheetIndex == irowN1.SheetIndex && Math.Abs((double)(ivalue.BoundingBox.Top - irowN2.BoundingBox.Top)) < Math.Abs((double)(ivalue.BoundingBox.Top - irowN1.BoundingBox.Top)))
                            {
                                irowN1 = irowN2;
                                if (irowN1 != null)
                                    modDebug.log_debug2("AxSearchFieldInTable", "Switch (2) to row: " + irowN1.Index.ToString() + modDebug.PrintRowBBox(irowN1));
                                if (irowN1 != null)
                                {
                                    if (irowN1.Index > 0)
                                    {
                                        irowN2 = pegr_td.Rows[irowN1.Index - 1];
                                        continue;
                                    }
                                    else
                                    {
                                        irowN2 = null;
                                        continue;
                                    }
                                }
                                else
                                    continue;
                            }
                        }
                        break;
                    }
                    // Running past the first row leaves the value without a below relation.
                    if (irowN1 == null)
                    {
                        belowRelations[belowValueIndex].Valid = false;
                    }
                    else
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Selected below row: " + irowN1.Index.ToString() + modDebug.PrintRowBBox(irowN1));
                        belowRelations[belowValueIndex].Valid = true;
                        belowRelations[belowValueIndex].RowIndex = irowN1.Index;
                        belowRelations[belowValueIndex].MatchCount = 0;
                        // A row on a different sheet only sets IsOnNextPage, as in the above pass.
                        if (irowN1.SheetIndex != ivalue.SheetIndex)
                        {
                            belowRelations[belowValueIndex].IsOnNextPage = true;
                            modDebug.log_debug2("AxSearchFieldInTable", "-> row on next page");
                        }
                        else
                        {
                            irid2 = (IField)irowN1.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                            belowRelations[belowValueIndex].Left = ivalue.BoundingBox.Left - irid2.Value.BoundingBox.Right;
                            belowRelations[belowValueIndex].Top = ivalue.BoundingBox.Top - irid2.Value.BoundingBox.Bottom;
                            belowRelations[belowValueIndex].Right = ivalue.BoundingBox.Right - irid2.Value.BoundingBox.Right;
                            belowRelations[belowValueIndex].Bottom = ivalue.BoundingBox.Bottom - irid2.Value.BoundingBox.Bottom;
                        }
                    }
                    belowValueIndex--;
                }
                // An alternative counts as inside a row when its above pass and below pass settled
                // on the same row. When bit 2 of PositionSearchMode is set, alternatives that are
                // not inside a row lose both of their relations.
                int valuesInsideRow = 0;
                int insideValueIndex = 0;
                while (insideValueIndex <= irid.Alternatives.Count - 1)
                {
                    if (aboveRelations[insideValueIndex].Valid && belowRelations[insideValueIndex].Valid && aboveRelations[insideValueIndex].RowIndex == belowRelations[insideValueIndex].RowIndex)
                    {
                        valuesInsideRow++;
                    }
                    else if ((sf.PositionSearchMode & 2) == 2)
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "PositionSearchMode 2: Relations " + insideValueIndex.ToString() + " outside rows => deleted");
                        aboveRelations[insideValueIndex].Valid = false;
                        belowRelations[insideValueIndex].Valid = false;
                    }
                    insideValueIndex++;
                }
                modDebug.log_debug2("AxSearchFieldInTable", "Ratio of values inside row: " + Math.Round((double)valuesInsideRow / (double)pegr_td.Rows.Count, 2, MidpointRounding.AwayFromZero).ToString());
                // With bit 2 set and no alternative inside any row, no relation is left to learn
                // from, so false is returned.
                if ((sf.PositionSearchMode & 2) == 2 && valuesInsideRow == 0)
                    return bResult;
                int bestRowPattern = -1;
                int bestRowPatternMatches = 0;
                int rowPatternCount = 0;
                TGeomRelation[] rowPatterns;
                TGeomRelation relAbove;
                TGeomRelation relBelow;
                TGeomRelation relSel;
                // Row patterns describe the step from one row's amount field to the next row's,
                // one slot per adjacent pair. With fewer than two rows the array is empty and
                // bestRowPattern stays -1.
                if (pegr_td.Rows.Count < 2)
                {
                    rowPatterns = new TGeomRelation[0];
                }
                else
                {
                    rowPatterns = new TGeomRelation[pegr_td.Rows.Count - 1];
                    int pairIndex = 0;
                    while (pairIndex <= pegr_td.Rows.Count - 2)
                    {
                        irow = pegr_td.Rows[pairIndex];
                        irowNext = pegr_td.Rows[pairIndex + 1];
                        // Only pairs on the same sheet count toward rowPatternCount; a pair that
                        // straddles a sheet keeps the default Valid false.
                        if (irow.SheetIndex == irowNext.SheetIndex)
                        {
                            rowPatternCount++;
                            irid2 = (IField)irow.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                            irid3 = (IField)irowNext.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                            rowPatterns[pairIndex].Valid = false;
                            if (irid2 != null && irid3 != null)
                            {
                                // The offset runs from this row's amount value box to the next
                                // row's amount field box, using the same edges as the value
                                // relations: left and right against the right edge, top and bottom
                                // against the bottom edge.
                                rowPatterns[pairIndex].Left = irid3.BoundingBox.Left - irid2.Value.BoundingBox.Right;
                                rowPatterns[pairIndex].Top = irid3.BoundingBox.Top - irid2.Value.BoundingBox.Bottom;
                                rowPatterns[pairIndex].Right = irid3.BoundingBox.Right - irid2.Value.BoundingBox.Right;
                                rowPatterns[pairIndex].Bottom = irid3.BoundingBox.Bottom - irid2.Value.BoundingBox.Bottom;
                                rowPatterns[pairIndex].Valid = true;
                            }
                        }
                        pairIndex++;
                    }
                    // Each valid pattern is scored by the number of same-sheet pairs it predicts:
                    // the next row's amount field must meet the predicted area under the ratios
                    // 0.3 and 0.7.
                    int patternIndex = 0;
                    while (patternIndex <= pegr_td.Rows.Count - 2)
                    {
                        relSel = rowPatterns[patternIndex];
                        if (relSel.Valid)
                        {
                            int scoredPairIndex = 0;
                            while (scoredPairIndex <= pegr_td.Rows.Count - 2)
                            {
                                irow = pegr_td.Rows[scoredPairIndex];
                                irowNext = pegr_td.Rows[scoredPairIndex + 1];
                                if (irow.SheetIndex == irowNext.SheetIndex)
                                {
                                    irid2 = (IField)irow.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                                    irid3 = (IField)irowNext.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                                    if (irid2 != null && irid3 != null)
                                    {
                                        // The predicted area is this row's amount field box
                                        // shifted by the pattern: its right edge plus Left and
                                        // plus Right, and its bottom edge plus Top and plus
                                        // Bottom.
                                        int Value1 = irid2.BoundingBox.Right + relSel.Left;
                                        int Value2 = irid2.BoundingBox.Bottom + relSel.Top;
                                        int Value3 = irid2.BoundingBox.Right + relSel.Right;
                                        int n = irid2.BoundingBox.Bottom + relSel.Bottom;
                                        if (MatchValueToSearchArea(irid3.BoundingBox.Left, irid3.BoundingBox.Top, irid3.BoundingBox.Right, irid3.BoundingBox.Bottom, Value1, Value2, Value3, n, 0.3, 0.7))
                                            rowPatterns[patternIndex].MatchCount++;
                                    }
                                }
                                scoredPairIndex++;
                            }
                        }
                        // Invalid patterns, from pairs that cross a sheet or that lack an amount
                        // field, are only logged.
                        if (!rowPatterns[patternIndex].Valid)
                        {
                            modDebug.log_debug2("AxSearchFieldInTable", "Row pattern " + patternIndex.ToString() + ": - Page break -");
                        }
                        else
                        {
                            modDebug.log_debug2("AxSearchFieldInTable", "Row pattern " + patternIndex.ToString() + ": Matched rows " + rowPatterns[patternIndex].MatchCount.ToString());
                            // The comparison is strict, so the earliest pattern wins a tie, and a
                            // pattern with no match never becomes best.
                            if (rowPatterns[patternIndex].MatchCount > bestRowPatternMatches)
                            {
                                bestRowPattern = patternIndex;
                                bestRowPatternMatches = rowPatterns[patternIndex].MatchCount;
                            }
                        }
                        patternIndex++;
                    }
                }
                modDebug.log_debug2("AxSearchFieldInTable", "Rows: " + pegr_td.Rows.Count.ToString() + ", Row pattern count: " + rowPatternCount.ToString());
                // Without any same-sheet pair there is no usable pattern, and bestRowPattern is
                // reset to -1.
                if (rowPatternCount > 0)
                {
                    // A pattern is kept only if it fits at least 80 percent of the same-sheet
                    // pairs. For example, 4 of 5 gives 0.8 and is kept, while 3 of 5 gives 0.6 and
                    // is dropped.
                    if ((double)bestRowPatternMatches / (double)rowPatternCount >= 0.8)
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Selected row pattern: " + bestRowPattern.ToString());
                    }
                    else
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Ratio to low, no row pattern selected");
                        bestRowPattern = -1;
                    }
                }
                else
                    bestRowPattern = -1;
                // A later alternative's relation is dropped when an earlier alternative's relation
                // of the same kind covers nearly the same offset rectangle, with coverage at least
                // 0.8. Each repeated offset is therefore scored only once.
                int laterValueIndex = 0;
                while (laterValueIndex <= irid.Alternatives.Count - 1)
                {
                    int earlierValueIndex = 0;
                    while (earlierValueIndex <= laterValueIndex - 1)
                    {
                        relAbove = aboveRelations[laterValueIndex];
                        relBelow = belowRelations[laterValueIndex];
                        // Adding 10000 to every coordinate moves both offset rectangles by the
                        // same amount, so a negative offset such as -300 becomes 9700 before
                        // tGetRectPercentageCoverage compares the rectangles.
                        if (relAbove.Valid && !relAbove.IsOnNextPage && (aboveRelations[earlierValueIndex].Valid && !aboveRelations[earlierValueIndex].IsOnNextPage) && (double)modBase.tGetRectPercentageCoverage(relAbove.Left + 10000, relAbove.Top + 10000, relAbove.Right + 10000, relAbove.Bottom + 10000, aboveRelations[earlierValueIndex].Left + 10000, aboveRelations[earlierValueIndex].Top + 10000, aboveRelations[earlierValueIndex].Right + 10000, aboveRelations[earlierValueIndex].Bottom + 10000) >= 0.8)
                        {
                            aboveRelations[laterValueIndex].Valid = false;
                            modDebug.log_debug2("AxSearchFieldInTable", "Eliminate above relation " + laterValueIndex.ToString() + " due to relation " + earlierValueIndex.ToString());
                        }
                        // Below relations are eliminated by the same rule, comparing each against
                        // the below relations of earlier alternatives.
                        if (relBelow.Valid && !relBelow.IsOnNextPage && (belowRelations[earlierValueIndex].Valid && !belowRelations[earlierValueIndex].IsOnNextPage) && (double)modBase.tGetRectPercentageCoverage(relBelow.Left + 10000, relBelow.Top + 10000, relBelow.Right + 10000, relBelow.Bottom + 10000, belowRelations[earlierValueIndex].Left + 10000, belowRelations[earlierValueIndex].Top + 10000, belowRelations[earlierValueIndex].Right + 10000, belowRelations[earlierValueIndex].Bottom + 10000) >= 0.8)
                        {
                            belowRelations[laterValueIndex].Valid = false;
                            modDebug.log_debug2("AxSearchFieldInTable", "Eliminate below relation " + laterValueIndex.ToString() + " due to relation " + earlierValueIndex.ToString());
                        }
                        earlierValueIndex++;
                    }
                    laterValueIndex++;
                }
                // Rows are visited through a three-row window of irowAbove, irowAtPos and
                // irowBelow. For each row with an amount field, every surviving relation scores
                // one match for each alternative found where that relation predicts a value.
                IRow irowAbove = null;
                // The window starts with no row above and with the second row, if there is one,
                // below.
                IRow irowAtPos = pegr_td.Rows[0];
                IRow irowBelow = pegr_td.Rows.Count <= 1 ? null : pegr_td.Rows[1];
                int rowIndex = 0;
                while (rowIndex <= pegr_td.Rows.Count - 1)
                {
                    // A row without an amount field scores nothing but still moves the window on.
                    irid2 = (IField)irowAtPos.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                    if (irid2 != null)
                    {
                        // Calc Above (Row - 1) to this Row, if Ralation is working, search a value inside Row
                        int relationIndex = 0;
                        while (relationIndex <= irid.Alternatives.Count - 1)
                        {
                            relAbove = aboveRelations[relationIndex];
                            relBelow = belowRelations[relationIndex];
                            // The above side walks the alternatives in list order and leaves the
                            // loop once it reaches a value on a later sheet than the row.
                            if (relAbove.Valid && !relAbove.IsOnNextPage)
                            {
                                foreach (IValue ivalue1 in irid.Alternatives)
                                {
                                    if (ivalue1.SheetIndex == irowAtPos.SheetIndex)
                                    {
                                        // A value that reaches into this row scores only if it
                                        // does not also reach up to the row above on the same
                                        // sheet, so one value is not credited to two neighbouring
                                        // rows.
                                        if (ivalue1.BoundingBox.Top <= irowAtPos.BoundingBox.Bottom)
                                        {
                                            bool outsideNeighbourRow = true;
                                            if (irowAbove != null)
                                            {
                                                if (ivalue1.BoundingBox.Top <= irowAbove.BoundingBox.Bottom && ivalue1.SheetIndex == irowAbove.SheetIndex)
                                                {
                                                    outsideNeighbourRow = false;
                                                }
                                            }
                                            if (outsideNeighbourRow)
                                            {
                                                int Value1 = irid2.BoundingBox.Right + relAbove.Left;
                                                int Value2 = irid2.BoundingBox.Bottom + relAbove.Top;
                                                int Value3 = irid2.BoundingBox.Right + relAbove.Right;
                                                int n = irid2.BoundingBox.Bottom + relAbove.Bottom;
                                                if (MatchValueToSearchArea(ivalue1.BoundingBox.Left, ivalue1.BoundingBox.Top, ivalue1.BoundingBox.Right, ivalue1.BoundingBox.Bottom, Value1, Value2, Value3, n, 0.3, 0.7))
                                                {
                                                    // A relation gains one count per matching value per
                                                    // row, so its count can exceed the number of rows.
                                                    aboveRelations[relationIndex].MatchCount++;
                                                    modDebug.log_debug2("AxSearchFieldInTable", "Row " + irowAtPos.Index.ToString() + ": Matched Value " + ivalue1.Text + ", above relation " + relationIndex.ToString());
                                                }
                                            }
                                        }
                                        else if (ivalue1.BoundingBox.Top > irowAtPos.BoundingBox.Bottom)
                                        {
                                            // A value below this row is tried against a virtual
                                            // next row only when a row pattern was kept and the
                                            // following row lies on the next sheet. The virtual
                                            // row is this row shifted by the pattern's Right
                                            // offset across and its Bottom offset down. Any other
                                            // case ends the loop over alternatives for this
                                            // relation.
                                            if (irowBelow == null || bestRowPattern == -1)
                                                break;
                                            if (irowBelow.SheetIndex != irowAtPos.SheetIndex + 1)
                                                break;
                                            relSel = rowPatterns[bestRowPattern];
                                            int Value1 = irid2.BoundingBox.Right + relSel.Right + relAbove.Left;
                                            int Value2 = irid2.BoundingBox.Bottom + relSel.Bottom + relAbove.Top;
                                            int Value3 = irid2.BoundingBox.Right + relSel.Right + relAbove.Right;
                                            int n = irid2.BoundingBox.Bottom + relSel.Bottom + relAbove.Bottom;
                                            if (MatchValueToSearchArea(ivalue1.BoundingBox.Left, ivalue1.BoundingBox.Top, ivalue1.BoundingBox.Right, ivalue1.BoundingBox.Bottom, Value1, Value2, Value3, n, 0.3, 0.7))
                                            {
                                                aboveRelations[relationIndex].MatchCount++;
                                                modDebug.log_debug2("AxSearchFieldInTable", "Virtual row " + irowAtPos.Index.ToString() + " + 1: Matched Value " + ivalue1.Text + ", above relation " + relationIndex.ToString());
                                            }
                                        }
                                    }
                                    else if (ivalue1.SheetIndex > irowAtPos.SheetIndex)
                                        break;
                                }
                            }
                            // The below side mirrors the above side, walking from the last
                            // alternative backward. A value reaching this row's top scores unless
                            // it also reaches the next row on the same sheet, and a value above
                            // the row is tried against a virtual row one pattern step up when the
                            // previous row lies on the previous sheet.
                            if (relBelow.Valid && !relBelow.IsOnNextPage)
                            {
                                int alternativeIndex = irid.Alternatives.Count - 1;
                                while (alternativeIndex >= 0)
                                {
                                    ivalue = irid.Alternatives[alternativeIndex];
                                    if (ivalue.SheetIndex == irowAtPos.SheetIndex)
                                    {
                                        if (ivalue.BoundingBox.Bottom >= irowAtPos.BoundingBox.Top)
                                        {
                                            bool outsideNeighbourRow = true;
                                            if (irowBelow != null)
                                            {
                                                if (ivalue.BoundingBox.Bottom >= irowBelow.BoundingBox.Top && ivalue.SheetIndex == irowBelow.SheetIndex)
                                                {
                                                    outsideNeighbourRow = false;
                                                }
                                            }
                                            if (outsideNeighbourRow)
                                            {
                                                int Value1 = irid2.BoundingBox.Right + relBelow.Left;
                                                int Value2 = irid2.BoundingBox.Bottom + relBelow.Top;
                                                int Value3 = irid2.BoundingBox.Right + relBelow.Right;
                                                int n = irid2.BoundingBox.Bottom + relBelow.Bottom;
                                                if (MatchValueToSearchArea(ivalue.BoundingBox.Left, ivalue.BoundingBox.Top, ivalue.BoundingBox.Right, ivalue.BoundingBox.Bottom, Value1, Value2, Value3, n, 0.3, 0.7))
                                                {
                                                    belowRelations[relationIndex].MatchCount++;
                                                    modDebug.log_debug2("AxSearchFieldInTable", "Row " + irowAtPos.Index.ToString() + ": Matched Value " + ivalue.Text + ", below relation " + relationIndex.ToString());
                                                }
                                            }
                                        }
                                        else if (ivalue.BoundingBox.Bottom < irowAtPos.BoundingBox.Top)
                                        {
                                            if (irowAbove == null || bestRowPattern == -1)
                                                break;
                                            if (irowAbove.SheetIndex + 1 != irowAtPos.SheetIndex)
                                                break;
                                            relSel = rowPatterns[bestRowPattern];
                                            int Value1 = irid2.BoundingBox.Right + relSel.Right + relBelow.Left;
                                            // Vertically the pattern's Bottom is subtracted here,
                                            // which moves the virtual row up, while across the
                                            // page its Right is still added.
                                            int Value2 = irid2.BoundingBox.Bottom - relSel.Bottom + relBelow.Top;
                                            int Value3 = irid2.BoundingBox.Right + relSel.Right + relBelow.Right;
                                            int n = irid2.BoundingBox.Bottom - relSel.Bottom + relBelow.Bottom;
                                            if (MatchValueToSearchArea(ivalue.BoundingBox.Left, ivalue.BoundingBox.Top, ivalue.BoundingBox.Right, ivalue.BoundingBox.Bottom, Value1, Value2, Value3, n, 0.3, 0.7))
                                            {
                                                belowRelations[relationIndex].MatchCount++;
                                                modDebug.log_debug2("AxSearchFieldInTable", "Row " + irowAtPos.Index.ToString() + ": Matched Value " + ivalue.Text + ", below relation " + relationIndex.ToString());
                                            }
                                        }
                                    }
                                    else if (ivalue.SheetIndex < irowAtPos.SheetIndex)
                                        break;
                                    alternativeIndex--;
                                }
                            }
                            relationIndex++;
                        }
                    }
                    // The window slides one row down; irowBelow becomes null once rowIndex + 2
                    // runs past the table.
                    irowAbove = irowAtPos;
                    irowAtPos = irowBelow;
                    irowBelow = pegr_td.Rows.Count <= rowIndex + 2 ? null : pegr_td.Rows[rowIndex + 2];
                    rowIndex++;
                }
                // The best above relation and the best below relation are those with the most
                // matches. Only valid relations with at least one match are considered, and on a
                // tie a later relation replaces the current best if its above and below relations
                // point to the same row.
                int bestAbove = -1;
                int bestBelow = -1;
                int bestAboveMatches = -1;
                int bestBelowMatches = -1;
                int candidateIndex = 0;
                while (candidateIndex <= irid.Alternatives.Count - 1)
                {
                    relAbove = aboveRelations[candidateIndex];
                    relBelow = belowRelations[candidateIndex];
                    if (relAbove.Valid && relAbove.MatchCount > 0)
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Above relation " + candidateIndex.ToString() + ": Match count " + relAbove.MatchCount.ToString());
                        if (relAbove.MatchCount > bestAboveMatches)
                        {
                            bestAbove = candidateIndex;
                            bestAboveMatches = relAbove.MatchCount;
                        }
                        else if (relAbove.MatchCount == bestAboveMatches && relBelow.Valid && relAbove.RowIndex == relBelow.RowIndex)
                        {
                            bestAbove = candidateIndex;
                            bestAboveMatches = relAbove.MatchCount;
                        }
                    }
                    if (relBelow.Valid && relBelow.MatchCount > 0)
                    {
                        modDebug.log_debug2("AxSearchFieldInTable", "Below relation " + candidateIndex.ToString() + ": Match count " + relBelow.MatchCount.ToString());
                        if (relBelow.MatchCount > bestBelowMatches)
                        {
                            bestBelow = candidateIndex;
                            bestBelowMatches = relBelow.MatchCount;
                        }
                        else if (relBelow.MatchCount == bestBelowMatches && relAbove.Valid && relBelow.RowIndex == relAbove.RowIndex)
                        {
                            bestBelow = candidateIndex;
                            bestBelowMatches = relBelow.MatchCount;
                        }
                    }
                    candidateIndex++;
                }
                // The side with more matches wins. MatchCount grows only for valid relations that
                // are not on the next page, so relSel always carries real offsets.
                if (bestAboveMatches > bestBelowMatches)
                {
                    relSel = aboveRelations[bestAbove];
                    modDebug.log_debug2("AxSearchFieldInTable", "Selected above relation " + bestAbove.ToString());
                }
                else if (bestBelowMatches > bestAboveMatches)
                {
                    relSel = belowRelations[bestBelow];
                    modDebug.log_debug2("AxSearchFieldInTable", "Selected below relation " + bestBelow.ToString());
                }
                else if (bestAbove > -1 && bestBelow > -1)
                {
                    // Equal counts are accepted only when both bests belong to the same
                    // alternative and both relations point to the same row. Otherwise, or when no
                    // relation matched at all, the method returns false rather than choose.
                    if (belowRelations[bestBelow].RowIndex == aboveRelations[bestAbove].RowIndex && bestBelow == bestAbove)
                    {
                        relSel = aboveRelations[bestAbove];
                        modDebug.log_debug2("AxSearchFieldInTable", "Selected inside relation " + bestAbove.ToString());
                    }
                    else
                    {
                        modDebug.log_debug("AxSearchFieldInTable", "Equal matches for above relation " + bestAbove.ToString() + " and below relation " + bestBelow.ToString() + "! For safety reasons, no matching will be done");
                        return bResult;
                    }
                }
                else
                    return bResult;
                // Each row with an amount field takes the first alternative on its sheet that lies
                // in the area predicted by relSel, and the text, geometry and sheet reference go
                // to that row's target field.
                IValue ivalue2 = null;
                foreach (IRow row in pegr_td.Rows)
                {
                    bool rowAssigned = false;
                    irid2 = (IField)row.Regions.get_Item(ContextBase.gFieldMapping.PosTotalNetAmount);
                    if (irid2 != null)
                    {
                        foreach (IValue ivalue1 in irid.Alternatives)
                        {
                            if (row.SheetIndex == ivalue1.SheetIndex)
                            {
                                // The predicted area is built as in scoring, from the row's amount
                                // field box plus the offsets of relSel.
                                int Value1 = irid2.BoundingBox.Right + relSel.Left;
                                int Value2 = irid2.BoundingBox.Bottom + relSel.Top;
                                int Value3 = irid2.BoundingBox.Right + relSel.Right;
                                int n = irid2.BoundingBox.Bottom + relSel.Bottom;
                                if (MatchValueToSearchArea(ivalue1.BoundingBox.Left, ivalue1.BoundingBox.Top, ivalue1.BoundingBox.Right, ivalue1.BoundingBox.Bottom, Value1, Value2, Value3, n, 0.3, 0.7))
                                {
                                    // The scan of alternatives for a row ends at the first match,
                                    // whether or not the row has a target field.
                                    irid3 = (IField)row.Regions.get_Item(sf.TargetField);
                                    if (irid3 != null)
                                    {
                                        rowAssigned = true;
                                        // The value is copied with AssignEx and its sheet
                                        // reference is set separately; ivalue2 keeps it for
                                        // carry-over to later rows.
                                        irid3.Value.AssignEx(ivalue1);
                                        irid3.SetSheetRef(ivalue1.SheetIndex, (ESheetSide)ivalue1.SheetSide);
                                        ivalue2 = ivalue1;
                                        modDebug.log_debug("AxSearchFieldInTable", "Assign Value '" + ivalue1.Text + "' to row " + irid3.RowIndex.ToString());
                                    }
                                    break;
                                }
                            }
                        }
                        // When bit 1 of PositionSearchMode is set, a row that got no value of its
                        // own receives a copy of the most recently assigned value. Rows before the
                        // first assignment stay empty.
                        if (!rowAssigned && (sf.PositionSearchMode & 1) == 1 && ivalue2 != null)
                        {
                            irid3 = (IField)row.Regions.get_Item(sf.TargetField);
                            ContextGlobals.AssignValues(irid3.Value, ivalue2);
                            irid3.SetSheetRef(ivalue2.SheetIndex, (ESheetSide)ivalue2.SheetSide);
                            modDebug.log_debug("AxSearchFieldInTable", "Carry Value '" + ivalue2.Text + "' over to row " + irid3.RowIndex.ToString());
                        }
                    }
                }
                // Reaching this point means a relation was chosen, even if no row ended up with a
                // value.
                bResult = true;
                
                return bResult;
            }
            catch (Exception e)
            {
                System.String tststr = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Matches the whole text of one segment against MatchParams. On success it stores the
        /// quality and the row id reported by Matching.Value on the field, sets MergedFields to 1
        /// and copies the tested text into fvalue. On failure the field is left unchanged.
        /// </summary>
        private bool MatchSingleField(CMatchParams MatchParams, field @field)
        {
            string szV;
           string str = "";
            try
            {
                szV = @field.value;
                double q;
                int rid;
                if (Matching.Value(MatchParams, szV, out q, out rid, ref str, false))
                {
                    @field.CustomSearchQuality = q;
                    @field.CustomSearchRowId = rid;
                    @field.MergedFields = 1;
                    @field.fvalue = szV;
                    modDebug.log_debug2("AxMatchSingleField", str);
                    return true;
                }
                return false;
            }
            catch (Exception e)
            {
                System.String tststr = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Converts the alternatives that SearchField.Result returns for RegionName, for one page
        /// or for the whole document, into RecoItems. Overlapping neighbours are thinned to one
        /// item, line numbers are adjusted, the items are sorted by position, and exact duplicates
        /// are removed.
        /// </summary>
        public static RecoItems FindSF2Field(SuperDoc SD, int PageNum, string RegionName)
        {
            SuperDoc tsd = SD;

            // A level-1 SuperDoc with a valid PageNum is narrowed to that child page. In every
            // other case, including a negative PageNum, the whole SD is searched.
            if (SD.Level == 1 && PageNum >= 0 && PageNum < SD.Children.Count)
            {
                tsd = SD.Children[PageNum];
            }

            // Results
            var sfResult = BRAROZO.X4D.Context.Internal.SearchField.Result(tsd, RegionName);

            // Get template
            IRegionTemplate regTmpl = Externals.CIDRegionTemplate(RegionName);

            bool isSearched = BRAROZO.X4D.Context.Internal.SearchField.IsSearched(regTmpl);

            // Graph containing regexp
            string regExpGraph = null;

            if (isSearched)
            {
                regExpGraph = Externals.CIDRegExp(RegionName);
            }


            // Prefix
            CFreeText FreeText = new CFreeText(Externals.FreeText.FromSD(SD, ContextGlobals.gClassifierPrefix));
            // The RecoItems list is built on the prefixed free text of the whole SD, even when the
            // results come from one child page.
            RecoItems items = new RecoItems(FreeText);

            // Last item for duplicate check
            var lastItem = default(BRAROZO.X4D.SearchField2.Interface.SimpleMatch);

            // Quality of last item
            var lastItemQuality = 0;

            if (sfResult != null)
            {
                // Each alternative is compared only with the last kept one. When their boxes
                // intersect, the one with the lower LevenshteinValue between Value and RawText is
                // kept; on equal values the new one is kept unless its Value is longer. When the
                // new alternative wins, the item added for lastItem is removed first.
                foreach (var x in sfResult.Alternatives)
                {
                    // Remove duplicate items
                    int newItemQuality = ContextGlobals.LevenshteinValue(x.Value, x.RawText);

                    if (lastItem != null)
                    {
                        if (x.BoundingBox.IntersectsWith(lastItem.BoundingBox))
                        {
                            if (newItemQuality > lastItemQuality)
                            {
                                // remove new item
                                continue;
                            }
                            else if (newItemQuality == lastItemQuality)
                            {
                                if (x.Value.Length > lastItem.Value.Length)
                                {
                                    // remove new item
                                    continue;
                                }
                            }


                            // Removing the earlier item lets the newer overlapping one take its
                            // place at the end of the list.
                            items.RemoveAt(items.Count - 1); // Last
                        }

                    }

                    // lastItem and its quality are updated only for kept alternatives, so a
                    // skipped alternative is never used in the next comparison.
                    lastItemQuality = newItemQuality;
                    lastItem = x;

                    // A negative PageNum means a whole-document search, so each item takes its own
                    // SheetIndex as its page.
                    int pageIdx = PageNum;
                    if (pageIdx < 0)
                        pageIdx = x.SheetIndex;

                    IRecoItem _items0 = new RecoItemClass(x.Value, x.Value, x.RawText
                        , pageIdx
                       , x.CommonLineIndex
                       , x.Index
                       , x.StartsAtSegment
                       , x.EndsAtSegment
                       , x.BoundingBox
                       , x.RowId
                       , x.Deviation
                       , x.StrategyId
                       );

                    items.Add(_items0);
                }
            }

            // Line numbers are adjusted for PageNum before the items are sorted by position, so
            // the duplicate scan below sees neighbours in position order.
            items.AdjustLineNumbers(PageNum);

            items.Sort(RecoItemClass.ComparePosition);

            // remove duplicates from raw text
            for (int i = items.Count - 1; i > 0; i--)
            {
                // The scan walks backward so that RemoveAt on item i does not shift the pairs
                // still to be checked. An item is removed only when it equals its predecessor in
                // Row, Value and BoundingBox.
                IRecoItem item1 = items[i - 1];
                IRecoItem item2 = items[i];

                if (item1.Row == item2.Row)
                {
                    if (item1.Value == item2.Value)
                    {
                        if (item1.BoundingBox.Equals(item2.BoundingBox))
                        {
                            items.RemoveAt(i);
                        }
                    }
                }
            }
            

            return items;
        }

        /// <summary>
        /// Works like the other FindSF2Field overload, except that Result is also passed to
        /// SearchField.Result.
        /// </summary>
        public static RecoItems FindSF2Field(SuperDoc SD, RID Result, int PageNum, string RegionName)
        {
            SuperDoc tsd = SD;

            if (SD.Level == 1 && PageNum >= 0 && PageNum < SD.Children.Count)
            {
                tsd = SD.Children[PageNum];
            }

            // Results
            var sfResult = BRAROZO.X4D.Context.Internal.SearchField.Result(tsd, Result, RegionName);

            // Get template
            IRegionTemplate regTmpl = Externals.CIDRegionTemplate(RegionName);

            bool isSearched = BRAROZO.X4D.Context.Internal.SearchField.IsSearched(regTmpl);

            // Graph containing regexp
            string regExpGraph = null;

            if (isSearched)
            {
                regExpGraph = Externals.CIDRegExp(RegionName);
            }

            // Prefix
            CFreeText FreeText = new CFreeText(Externals.FreeText.FromSD(SD, ContextGlobals.gClassifierPrefix));
            RecoItems items = new RecoItems(FreeText);

            // Last item for duplicate check
            var lastItem = default(BRAROZO.X4D.SearchField2.Interface.SimpleMatch);

            // Quality of last item
            var lastItemQuality = 0;

            if (sfResult != null)
            {
                foreach (var alternative in sfResult.Alternatives)
                {
                    // Remove duplicate items
                    int newItemQuality = ContextGlobals.LevenshteinValue(alternative.Value, alternative.RawText);

                    if (lastItem != null)
                    {
                        if (alternative.BoundingBox.IntersectsWith(lastItem.BoundingBox))
                        {
                            if (newItemQuality > lastItemQuality)
                            {
                                // remove new item
                                continue;
                            }
                            else if (newItemQuality == lastItemQuality)
                            {
                                if (alternative.Value.Length > lastItem.Value.Length)
                                {
                                    // remove new item
                                    continue;
                                }
                            }
                            items.RemoveAt(items.Count - 1); // Last
                        }
                    }

                    lastItemQuality = newItemQuality;
                    lastItem = alternative;

                    int pageIdx = PageNum;
                    if (pageIdx < 0)
                        pageIdx = alternative.SheetIndex;
                    
                    IRecoItem _items0 = new RecoItemClass(alternative.Value, alternative.Value, alternative.RawText
                        , pageIdx
                       , alternative.CommonLineIndex
                       , alternative.Index
                       , alternative.StartsAtSegment
                       , alternative.EndsAtSegment
                       , alternative.BoundingBox
                       , alternative.RowId
                       , alternative.Deviation
                       , alternative.StrategyId
                       );

                    items.Add(_items0);
                }
            }

            items.AdjustLineNumbers(PageNum);

            items.Sort(RecoItemClass.ComparePosition);

            // remove duplicates from raw text
            for (int i = items.Count - 1; i > 0; i--)
            {
                IRecoItem item1 = items[i - 1];
                IRecoItem item2 = items[i];

                if (item1.Row == item2.Row)
                {
                    if (item1.Value == item2.Value)
                    {
                        if (item1.BoundingBox.Equals(item2.BoundingBox))
                        {
                            items.RemoveAt(i);
                        }
                    }
                }
            }


            return items;
        }

        /// <summary>
        /// Runs the simple searches configured for SearchName over the whole document against the
        /// tables loaded from CatDB4Context.BaseDirectory. It returns one key/value pair for each
        /// capture stack that passes the NLIST and line-distance filters.
        /// </summary>
        static public List<IKeyValueItem> ExecuteKeyValueSearch(string SearchName, SuperDoc SuperDoc)
        {
            Dictionary<string, BRAROZO.X4D.SearchField2.Interface.SearchDescriptor> searches = BRAROZO.X4D.Context.Internal.SearchField.Searches;
            BRAROZO.X4D.SearchField2.Interface.SearchDescriptor desc = null;

            // Start reading
                       
            List<IKeyValueItem> ret = new List<IKeyValueItem>();

            // An unknown name and a null descriptor both yield the empty list before any
            // configuration is read.
            if (!searches.ContainsKey(SearchName))
                return ret;

            desc = searches[SearchName];

            if (desc == null)
                return ret;

            // The configuration is XML text held in the CONFIG/SC_KEYVALUE node of the template's
            // SF2 custom graph.
            IRegionTemplate regionTemplate = Externals.CIDRegionTemplate(SearchName);
            DGraph DGraphInstance = regionTemplate.get_CustomNode("SF2");
            var cfg1 = DGraphInstance.Root.GetDescendant("CONFIG/SC_KEYVALUE");
            DNode cfg = (DNode)cfg1;

            // Get SearchField
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            // The text must parse and contain a Root element, whose OuterXml is handed whole to
            // the search configuration.
            doc.LoadXml(cfg.Value.ToString());
            System.Xml.XmlNode ConfigXmlNode = doc.SelectSingleNode("Root");

            // CatDB Configuration for IBAN
            BRAROZO.X4D.CAT.Search.Configuration configurationX4D = new BRAROZO.X4D.CAT.Search.Configuration();
            configurationX4D.SetConfiguration(ConfigXmlNode.OuterXml);
            
            string TableName = null;
            string nlist_iban_col = "Search/SimpleSearch";

            System.Xml.XmlNodeList nlist_iban_list;
            // Only the first Search/SimpleSearch node is inspected. When it has a ColumnSearch
            // child and its Type reads "Column", the ColumnSearch Table text names the table used
            // by the NLIST filter.
            nlist_iban_list = ConfigXmlNode.SelectNodes(nlist_iban_col);
            System.Xml.XmlNode nlist_iban = nlist_iban_list[0];

            System.Xml.XmlNode nlist_iban_type = nlist_iban.SelectSingleNode("Type");
            System.Xml.XmlNode nlist_iban_search = nlist_iban.SelectSingleNode("ColumnSearch");

            System.Xml.XmlNode CaptureNode = nlist_iban.FirstChild;
            
            if (nlist_iban_search != null)
            {
                if (nlist_iban_type.InnerText == "Column")
                {
                    System.Xml.XmlNode nlist_iban_search_table = nlist_iban_search.SelectSingleNode("Table");

                    TableName = nlist_iban_search_table.InnerText;
                }
            }
            
            // 3) Create X4D Structures    
            BRAROZO.X4D.CAT.FreeText.FreeText FreeText = Externals.FreeText.FromSD(SuperDoc);

            // 3.2) Erzeuge im Kontext eine CatDB mit allen Tabellen aus CatDB4Context und lade diese
            BRAROZO.X4D.CAT.Database.DataSet dsetX4D = new BRAROZO.X4D.CAT.Database.DataSet();
            // Every table under CatDB4Context.BaseDirectory is loaded on each call.
            string str = CatDB4Context.BaseDirectory;
            dsetX4D.LoadFromDirectory(str);

            // 4) Nlist / Iban Suche
            BRAROZO.X4D.CAT.Search.SimpleSearchResult result = null;

            try
            {
                // DoSimpleSearches runs the configured simple searches over the document text
                // against the loaded tables, and any exception is rethrown to the caller.
                result = BRAROZO.X4D.CAT.Search.Engine.DoSimpleSearches(configurationX4D, FreeText, dsetX4D);
            }
            catch (Exception dfdfd)
            {
                var dfdf = dfdfd.Message;
                throw;
            }

            // 5) nlist / iban Ergebnisse darstellen

            BRAROZO.X4D.CAT.Database.Table table = null;
            BRAROZO.X4D.CAT.Database.Column textColumn = null;

            if (!string.IsNullOrEmpty(TableName))
                table = dsetX4D[TableName];
            

            // Without a named table or an NLIST column, textColumn stays null and the NLIST filter
            // is skipped.
            if (table != null && table.ColumnExists("NLIST"))
                textColumn = table.Columns["NLIST"];

            foreach (var CaptureStack in result.CaptureStacks)
            {
                // The first capture is treated as the key and the second as the value, so each
                // capture stack must hold at least two captures.
                var firstCapture = CaptureStack.Captures[0];

                var lastCapture = CaptureStack.Captures[1];

                // Make sure key and value are not in the next or previous line

                if (textColumn != null)
                {
                    // A pair is skipped when the key's Index picks a table row whose NLIST text is
                    // not empty.
                    if (firstCapture.Index >= 0)
                    {
                        string data = (string)textColumn[firstCapture.Index];

                        if (!string.IsNullOrEmpty(data))
                        {
                            continue;
                        }
                    }
                }

                if (firstCapture.CommonLineIndex + 1 < lastCapture.CommonLineIndex)
                {
                    Rectangle mergedRect = Rectangle.Union(firstCapture.BoundingBox, lastCapture.BoundingBox);

                    // Segments are fetched from the key's page only, inside the union of the key
                    // box and the value box.
                    var segments = FreeText.Pages[firstCapture.PageIndex].GetSegments(mergedRect);
                    bool foundMatchingRowBrokenLine = false;

                    foreach (var segment in segments)
                    {
                        if (segment.CommonLineIndex == firstCapture.CommonLineIndex)
                        {
                            continue;
                        }
                        else if (segment.CommonLineIndex != lastCapture.CommonLineIndex)
                        {
                            foundMatchingRowBrokenLine = true;
                            break;
                        }
                    }

                    if (foundMatchingRowBrokenLine)
                    {
                        continue;
                    }
                }

                // The key item is built from the first capture and the value item from the last.
                // Each passes its capture's Index both as the index and in the row-id position.
                IRecoItem _items0 = new RecoItemClass(firstCapture.Result, firstCapture.Result, firstCapture.Value
                    , firstCapture.PageIndex
                   , firstCapture.CommonLineIndex
                   , firstCapture.Index
                   , firstCapture.StartsAtSegment
                   , firstCapture.EndsAtSegment
                   , firstCapture.BoundingBox
                   , firstCapture.Index
                   , firstCapture.Deviation
                );

                IRecoItem _items1 = new RecoItemClass(lastCapture.Value, lastCapture.Result, lastCapture.Result
                    , lastCapture.PageIndex
                   , lastCapture.CommonLineIndex
                   , lastCapture.Index
                   , lastCapture.StartsAtSegment
                   , lastCapture.EndsAtSegment
                   , lastCapture.BoundingBox
                   , lastCapture.Index
                   , lastCapture.Deviation
                );

                // Key and value are paired in a KeyValueItem in capture order.
                KeyValueItem keyValueItem = new KeyValueItem();
                keyValueItem.key = _items0;
                keyValueItem.value = _items1;

                ret.Add(keyValueItem);
            }

            // Close Data structures
            FreeText.Dispose();
            // The free text and the loaded tables are released only after all pairs have been
            // built.
            dsetX4D.Dispose();

            return ret;                
        }

        /// <summary>
        /// Removes the first SimpleSearch from the configuration, runs the remaining searches, and
        /// returns the first capture of each capture stack as a RecoItem.
        /// </summary>
        static public RecoItems ExecuteValueSearchWithoutKey(string SearchName, SuperDoc SuperDoc)
        {
            Dictionary<string, BRAROZO.X4D.SearchField2.Interface.SearchDescriptor> searches = BRAROZO.X4D.Context.Internal.SearchField.Searches;
            BRAROZO.X4D.SearchField2.Interface.SearchDescriptor desc = null;

            CFreeText FreeText = new CFreeText(Externals.FreeText.FromSD(SuperDoc, ContextGlobals.gClassifierPrefix));
            // The items list is created before the name checks, so the early returns hand back
            // this empty list built on the prefixed free text.
            RecoItems items = new RecoItems(FreeText);


            // Start reading

            if (!searches.ContainsKey(SearchName))
                return items;

            desc = searches[ SearchName];

            if (desc == null)
                return items;

            IRegionTemplate regionTemplate = Externals.CIDRegionTemplate(SearchName);
            DGraph DGraphInstance = regionTemplate.get_CustomNode("SF2");
            var cfg1 = DGraphInstance.Root.GetDescendant("CONFIG/SC_KEYVALUE");
            DNode cfg = (DNode)cfg1;

            // The configuration XML goes into a temporary DGraph as UTF-8 bytes so that a node can
            // be removed, and is then saved back and decoded to text.
            DGraph tmpDGraphInstance = new DGraph();
            string strTest = cfg.Value.ToString();
            byte[] bytes = System.Text.Encoding.UTF8.GetBytes(strTest);
            tmpDGraphInstance.LoadFromXMLBuffer(ref bytes);

            var drt = tmpDGraphInstance.Root;
            var enendd = drt.GetDescendant("Search");

            var ennend = enendd.GetDescendants("SimpleSearch");

            // Only the first SimpleSearch under Search is removed; any further simple searches
            // stay in the configuration and are run.
            DNode searchNode = (DNode)ennend[0];

            searchNode.RemoveFromGraph();

            var newXML = tmpDGraphInstance.SaveToXMLBuffer();

            string fff = System.Text.Encoding.UTF8.GetString(newXML);

            // CatDB Configuration for IBAN
            BRAROZO.X4D.CAT.Search.Configuration configurationX4D = new BRAROZO.X4D.CAT.Search.Configuration();
            // The search configuration receives the XML with the first simple search already
            // removed.
            configurationX4D.SetConfiguration(fff);



            // 3.2) Erzeuge im Kontext eine CatDB mit allen Tabellen aus CatDB4Context und lade diese
            BRAROZO.X4D.CAT.Database.DataSet dsetX4D = new BRAROZO.X4D.CAT.Database.DataSet();
            string str = CatDB4Context.BaseDirectory;
            dsetX4D.LoadFromDirectory(str);

            BRAROZO.X4D.CAT.Search.SimpleSearchResult result = null;

            // 4) Nlist / Iban Suche
            try
            {
                // The search reads the inner FreeText of the prefixed CFreeText, which also backs
                // the returned items.
                result = BRAROZO.X4D.CAT.Search.Engine.DoSimpleSearches(configurationX4D, FreeText.FreeText, dsetX4D);
            }
            catch (System.Exception ex_nlist_iban)
            {
                throw;
            }

            // Only the first capture of each stack becomes an item, and no NLIST or line-distance
            // filter applies here.
            foreach (var CaptureStack in result.CaptureStacks)
            {
                var firstCapture = CaptureStack.Captures[0];

                IRecoItem _items0 = new RecoItemClass(firstCapture.Result, firstCapture.Result, firstCapture.Value
                    , firstCapture.PageIndex
                   , firstCapture.CommonLineIndex
                   , firstCapture.Index
                   , firstCapture.StartsAtSegment
                   , firstCapture.EndsAtSegment
                   , firstCapture.BoundingBox
                   , firstCapture.Index
                   , firstCapture.Deviation
                );

                items.Add(_items0);
            }

            // Close Data structures
            dsetX4D.Dispose();

            return items;
        }

        

        /// <summary>
        /// Returns the RID that owns Field: its parent when that is an RID or file region, its
        /// grandparent when the parent is a row, and null for any other parent type.
        /// </summary>
        private RID GetDocRidFromField(IField Field)
        {
            RID docRID = null;

            switch (Field.Parent.RegionType)
            {
                case ERegionType.rrtRID:
                case ERegionType.rrtFile:
                    docRID = (RID)Field.Parent;
                    break;
                case ERegionType.rrtRow:
                    docRID = (RID)Field.Parent.Parent;
                    break;
            }
            return docRID;
        }

        /// <summary>
        /// Collects key segments on one page. Each line whose top, as a fraction of the page
        /// height, lies inside the vertical search area is scanned segment by segment with
        /// sf.KeyMatchParams. For example, a line top of 600 on a MaxHeight of 3000 gives 0.2,
        /// which is scanned when the area runs from 0.0 to 0.5.
        /// </summary>
        private VarArray<field> FindKeys(CPage page, CSearchField sf)
        {
            // Defining both a regular expression and a table is only logged, and the search
            // continues.
            if (sf.KeyMatchParams.RegExp.Length > 0 && sf.KeyMatchParams.Table.Length > 0)
            {
                modDebug.log_debug("FindField.FindKeys", "RegExp and table match defined!");
            }
            modDebug.log_debug("FindField.FindKeys", "Searching attractors (or single values) on page " + page.Index + " ...");
            VarArray<field> FoundKeys = new VarArray<field>();
            int idx = 0;
            while (idx <= page.Lines.Count - 1)
            {
                Line line = page.Lines[idx];
                if ((double)line.Top / (double)page.MaxHeight >= sf.VerticalSearchAreaStart && (double)line.Top / (double)page.MaxHeight <= sf.VerticalSearchAreaEnd)
                {
                    int lastField = line.fields.Count - 1;
                    for (int i2 = 0; i2 <= lastField; i2++)
                    {
                        field item = line.fields[i2];
                        string value = item.value;
                        field FoundField = null;
                        
                        // Matching.Field may merge several segments starting at i2 into one key
                        // and reports how many in MergedFields.
                        if (Matching.Field(sf.KeyMatchParams, EnhancedText, line, i2, out FoundField))
                        {
                            // In key-only mode, keys with a quality of 0 or below are dropped;
                            // otherwise every match is kept.
                            if (!sf.bKeySearchOnly || FoundField.CustomSearchQuality > 0.0)
                            {

                                // Skipping the merged segments stops them from being matched
                                // again. For example, a key of 3 segments found at i2 = 2 sets i2
                                // to 4, and the loop continues at 5.
                                i2 = i2 + FoundField.MergedFields - 1;
                                // fvalue keeps the text of the first segment only, which was read
                                // before matching.
                                FoundField.fvalue = value;
                                FoundKeys.Add(FoundField);
                                Logger.FoundKey(FoundField.value + " on page " + page.Index);
                            }
                        }
                    }
                }
                idx++;
            }
            return FoundKeys;
        }

        /// <summary>
        /// Writes the value of the highest-quality key to tfield and returns 1, or returns 0 when
        /// even the best quality is below 0. Ties keep the earliest key because the comparison is
        /// strict.
        /// </summary>
        private int BestKeyOnly(CSearchField sf, VarArray<field> FoundKeys, IField tfield)
        {
            int result = 0;
            // bestQuality starts at -100, so a key with a negative quality can still be picked
            // here; the check against 0 below then rejects it.
            double bestQuality = -100.0;
            field item = null;
            string szV;
           int RowId;
            VarArray<field> vas = FoundKeys;
            int lastIndex = vas.Count - 1;
            for (int i = 0; i <= lastIndex; i++)
            {
                field field = vas[i];
                if (field.CustomSearchQuality > bestQuality)
                {
                    item = field;
                    bestQuality = field.CustomSearchQuality;
                }
            }
            szV = "";
            RowId = -1;
            // When the key names a table and a result column, the value is the result column of
            // the key's table row, with leading zeros removed if bIgnoreLeadingZeros is set.
            // Otherwise the value is the key text itself.
            if (bestQuality >= 0.0)
            {
                if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
                {
                    RowId = item.CustomSearchRowId;
                    if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                    {
                        szV = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId));
                    }
                    else
                    {
                        szV = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId);
                    }
                }
                else
                {
                    RowId = -1;
                    szV = item.value;
                }
                // Formatting applies the format expression first. After that, either the format
                // event runs when gVSTAControlled is set, or ValueFormatFunc runs otherwise. The
                // event's result is used only when the event returns true, and both hooks are
                // skipped for an empty value.
                RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, szV, out szV);
                if (ContextBase.gVSTAControlled)
                {
                    if (szV.Length > 0)
                    {
                        string szNewValue = "";
                        if (sf.FireValueFormatEvent(szV, ref szNewValue))
                        {
                            szV = szNewValue;
                        }
                    }
                }
                else if (sf.ValueFormatFunc != null && szV.Length > 0)
                {
                    szV = sf.ExecValueFormatFunc(szV);
                }

                // The box and sheet reference come from the key segment, so the result points at
                // where the key was read even when its text came from the table.
                tfield.Value.Text = szV;
                tfield.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom);
                tfield.SetSheetRef(item.SheetIndex, item.SheetSide);
                modDebug.log_debug("AxFindField", "Assign " + sf.TargetField + "=" + szV + " (row " + RowId.ToString() + ")");
                result = 1;
            }
            return result;
        }

        /// <summary>
        /// Uses the same derivation and formatting as BestKeyOnly, but for the first key found and
        /// without a quality check. It always returns 1 and needs at least one key, which
        /// SearchKeyOnly ensures.
        /// </summary>
        private int FirstKeyOnly(CSearchField sf, VarArray<field> FoundKeys, IField tfield)
        {
            field item = FoundKeys[0];
           int RowId;

            string szV;
            if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
            {
                RowId = item.CustomSearchRowId;
                if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                {
                    szV = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId));
                }
                else
                {
                    szV = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId);
                }
            }
            else
            {
                RowId = -1;
                szV = item.value;
            }
            // Formatting follows the same order as in BestKeyOnly.
            RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, szV, out szV);
            if (ContextBase.gVSTAControlled)
            {
                if (szV.Length > 0)
                {
                    string szNewValue = "";
                    if (sf.FireValueFormatEvent(szV, ref szNewValue))
                    {
                        szV = szNewValue;
                    }
                }
            }
            else if (sf.ValueFormatFunc != null && szV.Length > 0)
            {
                szV = sf.ExecValueFormatFunc(szV);
            }

            tfield.Value.Text = szV;
            tfield.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom);
            tfield.SetSheetRef(item.SheetIndex, item.SheetSide);
            modDebug.log_debug("AxFindField", "Assign " + sf.TargetField + "=" + szV + " (row " + RowId.ToString() + ")");
            return 1;
        }

        /// <summary>
        /// Picks the key with the smallest CustomSearchRowId, derives its value as BestKeyOnly
        /// does, writes it to tfield and always returns 1.
        /// </summary>
        private int ByRowIdKeyOnly(CSearchField sf, VarArray<field> FoundKeys, IField tfield)
        {
            int RowId = -1;
            field item = null;
            VarArray<field> vas = FoundKeys;
            int lastIndex = vas.Count - 1;
            for (int i = 0; i <= lastIndex; i++)
            {
                field field = vas[i];
                // RowId starts at -1, so the first key is always taken. After that, only a
                // strictly smaller row id replaces it, so ties keep the earlier key.
                if (RowId < 0 || field.CustomSearchRowId < RowId)
                {
                    item = field;
                    RowId = field.CustomSearchRowId;
                }
                // The value block below runs only on the last pass, after every key has been
                // compared.
                if (i < lastIndex) continue;
                string s;
                if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
                {
                    RowId = item.CustomSearchRowId;
                    if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                    {
                        s = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId));
                    }
                    else
                    {
                        s = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId);
                    }
                }
                else
                {
                    RowId = -1;
                    s = item.value;
                }
                // The chosen value passes through the same formatting chain as in BestKeyOnly.
                RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, s, out s);
                if (ContextBase.gVSTAControlled)
                {
                    if (s.Length > 0)
                    {
                        string szNewValue = "";
                        if (sf.FireValueFormatEvent(s, ref szNewValue))
                        {
                            s = szNewValue;
                        }
                    }
                }
                else if (sf.ValueFormatFunc != null && s.Length > 0)
                {
                    s = sf.ExecValueFormatFunc(s);
                }
                tfield.Value.Text = s;
                tfield.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom);
                tfield.SetSheetRef(item.SheetIndex, item.SheetSide);
                modDebug.log_debug("AxFindField", "Assign " + sf.TargetField + "=" + s + " (row " + RowId.ToString() + ")");
            }
            string Value;
            if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
            {
                if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                {
                    Value = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId));
                }
                else
                {
                    Value = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId);
                }
            }
            else
            {
                RowId = -1;
                Value = item.value;
            }
            RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, Value, out Value);
            if (ContextBase.gVSTAControlled)
            {
                if (Value.Length > 0)
                {
                    string szNewValue = "";
                    if (sf.FireValueFormatEvent(Value, ref szNewValue))
                    {
                        Value = szNewValue;
                    }
                }
            }
            else if (sf.ValueFormatFunc != null && Value.Length > 0)
            {
                Value = sf.ExecValueFormatFunc(Value);
            }
            tfield.Value.Text = Value;
            tfield.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom);

            tfield.SetSheetRef(item.SheetIndex, item.SheetSide);
            modDebug.log_debug("AxFindField", "Assign " + sf.TargetField + "=" + Value + " (row " + RowId.ToString() + ")");

            return 1;
        }

        /// <summary>
        /// Assigns a value only when all keys give the same formatted text, although a quality of
        /// exactly 1.0 may override lower ones. On a conflict, every distinct non-empty value
        /// becomes an alternative instead. Returns 1 on assignment, -1 on a conflict in Unique
        /// mode, and 0 on a conflict in UniqueDefault mode or when no key gives any text.
        /// </summary>
        private int UniqueAndDefaultKeyOnly(CSearchField sf, VarArray<field> FoundKeys, IField tfield)
        {
            bool isUnique = true;
            field item = null;
            double outputQuality = 0.0;
            string szOutput = "";
           int RowId = 0;

            VarArray<field> vas = FoundKeys;
            int lastIndex = vas.Count - 1;
            for (int i = 0; i <= lastIndex; i++)
            {
                field item2 = vas[i];
                string szV;

                // Each key's text is derived as in BestKeyOnly, from the table by its own row id
                // or from its own text.
                if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
                {
                    int keyRowId = item2.CustomSearchRowId;
                    if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                    {
                        szV = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, keyRowId));
                    }
                    else
                    {
                        szV = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, keyRowId);
                    }
                }
                else
                {
                    szV = item2.value;
                }
                // A missing value becomes an empty string, so the length checks below can run.
                if (string.IsNullOrEmpty(szV))
                {
                    szV = "";
                }
                RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, szV, out szV);
                if (ContextBase.gVSTAControlled)
                {
                    if (szV.Length > 0)
                    {
                        string szNewValue = "";
                        if (sf.FireValueFormatEvent(szV, ref szNewValue))
                        {
                            szV = szNewValue;
                        }
                    }
                }
                else if (sf.ValueFormatFunc != null && szV.Length > 0)
                {
                    szV = sf.ExecValueFormatFunc(szV);
                }
                if (szV.Length > 0)
                {
                    // The first non-empty value becomes the output. Later values are compared with
                    // it ignoring case when bNoCase is set.
                    if (szOutput.Length == 0)
                    {
                        szOutput = szV;
                        outputQuality = item2.CustomSearchQuality;
                        item = item2;
                    }
                    else if ((sf.KeyMatchParams.bNoCase && szOutput.ToLower() != szV.ToLower()) || (!sf.KeyMatchParams.bNoCase && szOutput != szV))
                    {
                        // For example, "DE01" at quality 0.8 is replaced by a different "DE02" at
                        // 1.0. A later "DE03" at 0.9 is then ignored because the output is at 1.0,
                        // and a further different value at 1.0 is a conflict.
                        if (item2.CustomSearchQuality == 1.0 && outputQuality < 1.0)
                        {
                            szOutput = szV;
                            outputQuality = item2.CustomSearchQuality;
                            item = item2;
                        }
                        else if ((outputQuality < 1.0 && item2.CustomSearchQuality < 1.0) || (outputQuality == 1.0 && item2.CustomSearchQuality == 1.0))
                        {
                            // A conflict means two differing values of the same rank, both below
                            // 1.0 or both exactly 1.0.
                            isUnique = false;
                            modDebug.log_debug("AxFindField", "Search mode 'Unique', but results are not equal, search aborted");
                            // tfield's alternatives are rebuilt from all keys, formatted the same
                            // way, with UniqueWords keeping each exactly equal text to one entry.
                            // The key scan stops after this.
                            CDictionary<object, object> UniqueWords = new CDictionary<object, object>();
                            tfield.Alternatives.Clear();
                            int lastKey = FoundKeys.Count - 1;
                            for (int j = 0; j <= lastKey; j++)
                            {
                                item2 = FoundKeys[j];
                                if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
                                {
                                    int keyRowId = item2.CustomSearchRowId;
                                    if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                                    {
                                        szV = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, keyRowId));
                                    }
                                    else
                                    {
                                        szV = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, keyRowId);
                                    }
                                }
                                else
                                {
                                    szV = item2.value;
                                }
                                RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, szV, out szV);
                                if (ContextBase.gVSTAControlled)
                                {
                                    if (szV.Length > 0)
                                    {
                                        string szNewValue = "";
                                        if (sf.FireValueFormatEvent(szV, ref szNewValue))
                                        {
                                            szV = szNewValue;
                                        }
                                    }
                                }
                                else if (sf.ValueFormatFunc != null && szV.Length > 0)
                                {
                                    szV = sf.ExecValueFormatFunc(szV);
                                }
                                if (szV.Length > 0)
                                {
                                    if(!UniqueWords.ContainsKey(szV)) {
                                        UniqueWords.Add(szV, szV);
                                        IValue pValue = tfield.Alternatives.Create(-1);
                                        pValue.Text = szV;
                                        pValue.BoundingBox.SetCoordinates(item2.Left, item2.Top, item2.Right, item2.Bottom);
                                        pValue.SetSheetRef(item2.SheetIndex, item2.SheetSide);
                                    }
                                }
                            }
                            // Only Unique mode turns a conflict into -1; UniqueDefault leaves
                            // RowId at 0.
                            if (sf.KeySearchMode == CSearchField.EKeySearchMode.Unique)
                            {
                                RowId = -1;
                            }
                            break;
                        }
                    }
                }
            }
            // The output is written only when no conflict occurred and some key gave text, and its
            // box and sheet come from the key that produced it.
            if (isUnique && szOutput.Length > 0)
            {
                tfield.Value.Text = szOutput;
                
                tfield.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom);
                
                tfield.SetSheetRef(item.SheetIndex, item.SheetSide);
                modDebug.log_debug("AxFindField", "Assign " + sf.TargetField + "=" + szOutput + " (row " + item.CustomSearchRowId.ToString() + ")");
                RowId = 1;
            }
            return RowId;
        }

        /// <summary>
        /// Adds one alternative per key found, with the value derived and formatted as in
        /// BestKeyOnly and the key's box and sheet. Existing alternatives are not cleared. Returns
        /// 1 if at least one key was given, else 0.
        /// </summary>
        private int AllKeyOnly(CSearchField sf, VarArray<field> FoundKeys, IField tfield)
        {
            int result = 0;
            if (FoundKeys.Count > 0)
            {
                int lastIndex = FoundKeys.Count - 1;
                for (int j = 0; j <= lastIndex; j++)
                {
                    field item = FoundKeys[j];
                    string szV;
                    int RowId;
                    if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
                    {
                        RowId = item.CustomSearchRowId;
                        if (sf.KeyMatchParams.bIgnoreLeadingZeros)
                        {
                            szV = Training.DeleteLeadingZeros(CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId));
                        }
                        else
                        {
                            szV = CatDB4Context.Select(sf.KeyMatchParams.Table, sf.KeyMatchParams.ResultColumn, RowId);
                        }
                    }
                    else
                    {
                        RowId = -1;
                        szV = item.value;
                    }
                    RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, szV, out szV);
                    if (ContextBase.gVSTAControlled)
                    {
                        if (szV.Length > 0)
                        {
                            string szNewValue = "";
                            if (sf.FireValueFormatEvent(szV, ref szNewValue))
                            {
                                szV = szNewValue;
                            }
                        }
                    }
                    else if (sf.ValueFormatFunc != null && szV.Length > 0)
                    {
                        szV = sf.ExecValueFormatFunc(szV);
                    }
                    IValue pValue = tfield.Alternatives.Create(-1);
                    pValue.Text = szV;
                    pValue.BoundingBox.SetCoordinates(item.Left, item.Top, item.Right, item.Bottom);
                    pValue.SetSheetRef(item.SheetIndex, item.SheetSide);
                    modDebug.log_debug("AxFindField", "Set alternative for " + sf.TargetField + ": " + szV + " (row " + RowId.ToString() + ")");

                    result = 1;
                }
            }
            return result;
        }

        /// <summary>
        /// Dispatches key-only results by sf.KeySearchMode. With no keys, or with a mode that none
        /// of the cases covers (which is logged), it returns 0 and leaves tfield untouched.
        /// </summary>
        private int SearchKeyOnly(CSearchField sf, VarArray<field> FoundKeys, IField tfield)
        {
            if (FoundKeys.Count > 0)
            {
                switch (sf.KeySearchMode)
                {
                    case CSearchField.EKeySearchMode.Best:
                        return BestKeyOnly(sf, FoundKeys, tfield);
                    case CSearchField.EKeySearchMode.First:
                        return FirstKeyOnly(sf, FoundKeys, tfield);
                    case CSearchField.EKeySearchMode.ByRowId:
                        return ByRowIdKeyOnly(sf, FoundKeys, tfield);
                    case CSearchField.EKeySearchMode.Unique:
                    case CSearchField.EKeySearchMode.UniqueDefault:
                        return UniqueAndDefaultKeyOnly(sf, FoundKeys, tfield);
                    case CSearchField.EKeySearchMode.All:
                        return AllKeyOnly(sf, FoundKeys, tfield);
                    default:
                        modDebug.log_debug("AxFindField", "Search method " + sf.KeySearchMode.ToString() + " is not implemented!");
                        break;
                }
            }
            return 0;
        }

        /// <summary>
        /// When training is active, looks up stored training for sf.TargetField. The trained search
        /// box comes back through the four out values, each of which is -1 when absent, and sf is
        /// replaced by a clone that carries the trained value expression and case flag.
        /// </summary>
        private void GetTrainingDataIfAvailable(ref CSearchField sf, SuperDoc SuperDoc, out int searchBBLeft, out int searchBBTop, out int searchBBRight, out int searchBBBottom)
        {

            // All four coordinates default to -1, which FindField reads as no trained box.
            searchBBTop = -1;
            searchBBBottom = -1;
            searchBBLeft = -1;
            searchBBRight = -1;
            string trainingCredId = null;

            if (Training.IsActive)
            {
                // The training id comes from the document and ContextEnvironment.Result.
                trainingCredId = Training.GetTrainingId(SuperDoc, ContextEnvironment.Result);

                // The filter selects CustomSearch rows for this client, training id and field with
                // MODE 0.
                object[] inArgs = new object[] { 
                    new object[] {"CLIENT_ID", "=", Externals.ClientId}, 
                    new object[] { "CRED_ID", "=", trainingCredId}, 
                    new object[] { "FIELD", "=", sf.TargetField }, 
                    new object[] { "MODE", "=", 0 }
                };

                // 0 = Keysearch -> Table CustomSearch
                int[] id_list = ConvertTo.IntArray(Externals.WomDB.GetUserParameterRowList("CustomSearch", inArgs, null, null));

                // GET Keysearch training data
                if (id_list != null)
                {
                    // Only the first matching row is read, and trainingCredId is reused to hold
                    // each setting's text. A blank setting leaves its coordinate at -1; any other
                    // text goes through Convert.ToInt32, which throws on a non-number.
                    trainingCredId = Externals.WomDB.GetUserParameterStr("CustomSearch", id_list[0], "S_TOP");
                    if (trainingCredId.Trim().Length > 0) searchBBTop = Convert.ToInt32(trainingCredId);

                    trainingCredId = Externals.WomDB.GetUserParameterStr("CustomSearch", id_list[0], "S_BOTTOM");
                    if (trainingCredId.Trim().Length > 0) searchBBBottom = Convert.ToInt32(trainingCredId);

                    trainingCredId = Externals.WomDB.GetUserParameterStr("CustomSearch", id_list[0], "S_LEFT");
                    if (trainingCredId.Trim().Length > 0) searchBBLeft = Convert.ToInt32(trainingCredId);
                    trainingCredId = Externals.WomDB.GetUserParameterStr("CustomSearch", id_list[0], "S_RIGHT");
                    if (trainingCredId.Trim().Length > 0) searchBBRight = Convert.ToInt32(trainingCredId);

                    // If trained, copy search field to include custom training data
                    sf = sf.Clone();
                    // Because sf is a ref parameter, the caller's variable now refers to the
                    // clone, so the trained expression applies for the rest of that caller's
                    // search. Without a training row, sf stays as it was passed.
                    sf.ValueMatchParams.RegExp = Externals.WomDB.GetUserParameterStr("CustomSearch", id_list[0], "REGEXP");
                    sf.ValueMatchParams.bNoCase = false;
                    // Case-insensitive value matching is turned on only by a NOCASE setting of
                    // exactly "1".
                    if (Externals.WomDB.GetUserParameterStr("CustomSearch", id_list[0], "NOCASE") == "1")
                    {
                        sf.ValueMatchParams.bNoCase = true;
                    }
                }
            }
            
        }

        /// <summary>
        /// Looks for keys hidden inside longer segments. Each segment that SplitField can cut is
        /// replaced in its line by the two halves, and the left half is added to FoundKeys when it
        /// matches the key parameters on its own.
        /// </summary>
        private void FindAdditionalKeys(VarArray<field> FoundKeys, CPage page, CSearchField sf, int newIdCurrent)
        {
            int lastLine = page.Lines.Count - 1;
            // Every line of the page is scanned, without the vertical search area that FindKeys
            // applies.
            for (int lineIndex = 0; lineIndex <= lastLine; lineIndex++)
            {
                Line Line = page.Lines[lineIndex];
                VarArray<field> FoundFields = new VarArray<field>();
                bool bKey = false;
                int lastField = Line.fields.Count - 1;
                for (int i2 = 0; i2 <= lastField; i2++)
                {
                    field fieldX = Line.fields[i2];
                    string value = fieldX.value;
                    field objNewField1 = null;
                    field objNewField2 = null;
                    // SplitField returns false at once unless the key uses a table and the value
                    // has a regular expression, so for other searches every line stays as it is.
                    if (SplitField(sf.KeyMatchParams, sf.ValueMatchParams, fieldX, ref objNewField1, ref objNewField2))
                    {
                        // The halves get consecutive new ids from newIdCurrent, for example 1250
                        // and 1251 for the first split, so AsDict and the attractor check in
                        // ValueCands4Keys can tell them apart from existing segments. The counter
                        // is local to this call.
                        objNewField1.Id = newIdCurrent;
                        newIdCurrent++;
                        FoundFields.Add(objNewField1);
                        objNewField2.Id = newIdCurrent;
                        newIdCurrent++;
                        FoundFields.Add(objNewField2);
                        value = objNewField1.value;
                        field FoundField = objNewField1;
                        // Only the left half is tried as a key. The right half stays in the line
                        // as an ordinary segment that ValueCands4Keys can match as a value.
                        if (MatchSingleField(sf.KeyMatchParams, FoundField))
                        {
                            FoundField.fvalue = value;
                            FoundKeys.Add(FoundField);
                            Logger.FoundAdditionalKey(FoundField.value);
                        }
                        // bKey marks the line for rebuilding even when the left half is not a key.
                        bKey = true;
                    }
                    else
                    {
                        FoundFields.Add(fieldX);
                    }
                }
                if (bKey)
                {
                    // The rebuilt line holds both untouched segments and halves. posL and lIndex
                    // are renumbered to the new positions because ValueCands4Keys indexes segments
                    // by posL and finds lines by lIndex.
                    Line newLine = Line.Clone();
                    newLine.fields = FoundFields;
                    string strBuf = "";
                    int lastFoundField = FoundFields.Count - 1;
                    for (int i2 = 0; i2 <= lastFoundField; i2++)
                    {
                        field fieldX1 = FoundFields[i2];
                        fieldX1.posL = i2;
                        fieldX1.lIndex = lineIndex;
                        // The line bounds grow to enclose every segment, starting from the bounds
                        // of the cloned line.
                        newLine.Top = Math.Min(newLine.Top, fieldX1.Top);
                        newLine.Bottom = Math.Max(newLine.Bottom, fieldX1.Bottom);
                        newLine.Left = Math.Min(newLine.Left, fieldX1.Left);
                        newLine.Right = Math.Max(newLine.Right, fieldX1.Right);
                        strBuf = strBuf + " (" + i2.ToString() + ") '" + fieldX1.value + "', ";
                    }
                    // dbuf receives a listing of the new segments in the form (index) 'text',.
                    newLine.dbuf = strBuf;
                    page.Lines[lineIndex] = newLine;
                }
            }
        }

        /// <summary>
        /// Indexes the keys by Id for fast attractor lookups. A repeated Id is logged, and the
        /// first key with that Id is kept.
        /// </summary>
        private Dictionary<int, field> AsDict(VarArray<field> FoundKeys)
        {
            Dictionary<int, field> result = new Dictionary<int, field>() ;

            for (int i = 0; i <= FoundKeys.Count - 1; i++)
            {
                field fieldX = FoundKeys[i];
                if ((result!=null) && result.ContainsKey(fieldX.Id))
                {
                    modDebug.log_debug("AxFindField"," oops duplicate key " + fieldX.value);
                }
                else
                {
                    result.Add(fieldX.Id, fieldX);
                }
            }
            return (result);
        }

        /// <summary>
        /// For each key, finds at most one value to its right on the same line and at most one in
        /// the lines below. Each value goes to the Matching.Field overload that collects candidates
        /// into result, together with a segment weight and a pixel distance.
        /// </summary>
        private Dictionary<int, field> ValueCands4Keys(VarArray<field> FoundKeys, Dictionary<int, field>
            KeysAsDict, CSearchField sf, CPage page)
        {
            Dictionary<int, field> result = new Dictionary<int, field>();

            for (int i = 0; i <= FoundKeys.Count - 1; i++)
            {
                field fieldX = FoundKeys[i];
                Logger.Log("Search value for key " + fieldX.value);
                // The key's line is looked up through its lIndex.
                Line l = page.Lines[fieldX.lIndex];

                modDebug.log_debug("ValueCands4Keys", "Searching values next to attractor '" + fieldX.value + "'");
                for (int j = 0; j <= l.fields.Count - 1; j++)
                {
                    field fieldY = l.fields[j];
                    // Only segments that start right of the key's right edge are considered. The
                    // scan stops at the first one that is itself a key, so no value is taken from
                    // beyond another key.
                    if (fieldY.Left > fieldX.Right)
                    {

                        if (KeysAsDict.ContainsKey(fieldY.Id))
                        {
                            // stop h-lookup, field is an attractor

                            modDebug.log_debug2("AxFindField", "stop h-lookup, field is an attractor " + fieldY.value);
                            break;
                        }

                        field FoundField;

                        // Segments that do not match are skipped and the scan goes on; the first
                        // match ends the search to the right.
                        if (Matching.Field(sf.ValueMatchParams, EnhancedText, l, j, out FoundField))
                        {
                            Logger.Log("Matching value " + FoundField.value);
                            int i2 = j + FoundField.MergedFields - 1;
                            // Inside checked, an overflow in the integer index arithmetic throws
                            // OverflowException instead of wrapping.
                            checked
                            {
                                // SegDist counts segment steps from the key's last segment to the
                                // value. A key at posL 2 with MergedFields 1 and a value at posL 3
                                // give 1; a value at posL 5 gives 3.
                                double SegDist = fieldY.posL - fieldX.posL - fieldX.MergedFields + 1;
                                // Separator segments between key and value are not counted: "."
                                // followed by ":" turns a distance of 3 into 1, and a single ":"
                                // or ".:" turns 2 into 1.
                                if (SegDist == 3.0)
                                {
                                    if (l.fields[fieldX.posL + fieldX.MergedFields].value.Trim() == "." && l.fields[fieldX.posL + fieldX.MergedFields + 1].value.Trim() == ":")
                                    {
                                        SegDist = 1.0;
                                        modDebug.log_debug2("AxFindField", "Remove segments '.' and ':' from distance wheigthing");
                                    }
                                }
                                else if (SegDist == 2.0)
                                {
                                    if (l.fields[fieldX.posL + fieldX.MergedFields].value.Trim() == ":" || l.fields[fieldX.posL + fieldX.MergedFields].value.Trim() == ".:")
                                    {
                                        SegDist = 1.0;
                                        modDebug.log_debug2("AxFindField", "Remove segment ':' from distance wheigthing");
                                    }
                                }
                            
                                // A negative distance is replaced by the number of segments from
                                // the key to the end of the line, and a distance of 0 is replaced
                                // by 3.
                                if (SegDist < 0.0)
                                {
                                    SegDist = l.fields.Count - fieldX.posL;
                                    modDebug.log_debug2("AxFindField", "Ooops, segment distance is < 0, set to " + SegDist);
                                }
                                else if (SegDist == 0.0)
                                {
                                    SegDist = 3.0;
                                    modDebug.log_debug2("AxFindField", "Ooops, segment distance is 0, set to 3");
                                }

                                // The distance then becomes a weight: 1 stays 1, 2 gives 2/3, and
                                // anything above 2 gives 1/SegDist, so 4 gives 0.25.
                                if (SegDist == 2.0)
                                {
                                    SegDist = 2.0 / 3.0;
                                }
                                else if (SegDist > 2.0)
                                {
                                    SegDist = 1.0 / SegDist;
                                }

                                // The horizontal gap is measured as a fraction of the page width,
                                // so 120 pixels on a MaxWidth of 2400 give 0.05.
                                double PixDist = (double)Math.Abs(fieldY.Left - fieldX.Right) / (double)page.MaxWidth;


                                // The last argument is true for a value on the key's line and
                                // false for a value found below it.
                                Matching.Field(result, FoundField, fieldX, SegDist, PixDist, true);
                                j = i2;
                                break;
                            }
                        }
                        
                    }
                }

                // find value in line below
                for (int k = checked(fieldX.lIndex + 1);
                          k <= Math.Min(checked(page.Lines.Count - 1), checked(fieldX.lIndex + sf.VerticalSearchDist));
                          k++)
                {
                    bool loop_break = false;

                    l = page.Lines[k];

                    for (int i2 = 0, lastField = checked(l.fields.Count - 1); i2 <= lastField; i2++)
                    {
                        field fieldY = l.fields[i2];
                        

                        // Only segments that overlap the key horizontally count, and finding a key
                        // among them stops the whole downward search.
                        if (fieldY.Left < fieldX.Right && fieldY.Right > fieldX.Left)
                        {
                            if (KeysAsDict.ContainsKey(fieldY.Id))
                            {
                                modDebug.log_debug2("AxFindField", "stop IBANCandidate-lookup, field is an attractor " + fieldY.value);
                                loop_break = true;
                                break;
                            }

                            field FoundField;
                            if (Matching.Field(sf.ValueMatchParams, EnhancedText, l, i2, out FoundField))
                            {
                                Logger.Log("Matching value " + FoundField.value);
                                int posEnd = i2 + FoundField.MergedFields - 1;
                                checked
                                {
                                    // Here SegDist is the line distance, weighted as on the key's
                                    // line, so a value two lines down weighs 2/3 and one three
                                    // lines down weighs 1/3.
                                    double SegDist = k - fieldX.lIndex;
                                    if (SegDist == 2.0)
                                    {
                                        SegDist = 2.0 / 3.0;
                                    }
                                    else if (SegDist > 2.0)
                                    {
                                        SegDist = 1.0 / SegDist;
                                    }

                                    // The pixel distance adds the vertical gap to the left-edge
                                    // offset, both divided by the page width. For example, 60 and
                                    // 24 pixels on 2400 give 0.035.
                                    double PixDist = (double)Math.Abs(fieldY.Top - fieldX.Bottom) / (double)page.MaxWidth;
                                    PixDist += (double)Math.Abs(fieldY.Left - fieldX.Left) / (double)page.MaxWidth;
                                    Matching.Field(result, FoundField, fieldX, SegDist, PixDist, false);

                                    // The first match ends the search below this key.
                                    loop_break = true;
                                    break;
                                }
                            }
                        }
                        if (loop_break)
                        {
                            break;
                        }
                    }

                    if (loop_break)
                    {
                        break;
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Searches one page for sf and writes the result to tfield. Returns -1 for a page without
        /// lines or a key with neither a regular expression nor a table, and the key-only result
        /// when bKeySearchOnly is set. Otherwise it returns 1 when a best value was assigned and 0
        /// when none was.
        /// </summary>
        internal int FindField(SuperDoc SuperDoc, CPage page, CSearchField sf, IField tfield)
        {
            try
            {

                int result = 0;
                if (page.Lines.Count == 0)
                    return -1;
                if (sf.KeyMatchParams.RegExp.Length == 0 && sf.KeyMatchParams.Table.Length == 0)
                {
                    modDebug.log_debug("AxFindField", "Neither RegExp nor table match defined!");
                    return -1;
                }
                RID docRid = GetDocRidFromField(tfield);

                // Keys are found before the key-only check, so both paths work from the same
                // FoundKeys.
                VarArray<field> FoundKeys = FindKeys(page, sf);

                if (sf.bKeySearchOnly)
                    return SearchKeyOnly(sf, FoundKeys, tfield);
                checked
                {
                    // The two-step search supports only Best and All; any other mode is logged and
                    // sf is switched to Best.
                    if (sf.KeySearchMode != CSearchField.EKeySearchMode.Best && sf.KeySearchMode != CSearchField.EKeySearchMode.All)
                    {
                        modDebug.log_debug("AxFindField", "Search method " + sf.KeySearchMode.ToString() + " is not supported for 2-step search, using mode 0!");
                        sf.KeySearchMode = CSearchField.EKeySearchMode.Best;
                    }

                    int trainBBLeft, trainBBTop, trainBBRight, trainBBBottom;
                    // Training may replace sf with a clone that carries a trained value
                    // expression, which ValueCands4Keys then uses.
                    GetTrainingDataIfAvailable(ref sf, SuperDoc, out trainBBLeft, out trainBBTop, out trainBBRight, out trainBBBottom);

                    // Make a copy of this page
                    CPage tpage = page.Clone();
                    // From here on the clone stands in for page, so the lines that
                    // FindAdditionalKeys replaces belong to the clone.
                    page = tpage;

                    Line fLine = page.Lines[page.Lines.Count - 1];
                    field fField = fLine.fields[fLine.fields.Count - 1];
                    // New ids start 1000 above the Id of the page's last segment; for example, a
                    // last Id of 250 gives 1250.
                    int newIdStart = fField.Id + 1000;
                    int newIdCurrent = newIdStart;

                    // 1. Look for additional keys on the  right site
                    FindAdditionalKeys(FoundKeys, page, sf, newIdCurrent);

                    // To speed up backward search of valuesfor a key
                    Dictionary<int, field> KeysAsDict = AsDict(FoundKeys);

                    // 2. Look am (unique) candidatesFoudnKeys)
                    Dictionary<int, field> FoundValueCands4Keys = ValueCands4Keys(FoundKeys, KeysAsDict, sf, page);

                    // 3. Select the best one (v1)
                    if (FoundValueCands4Keys.Count > 0)
                    {
                        // From the candidates' KeyRowIdP values, the smallest positive one and the
                        // largest are found. If every value is below 0, the maximum becomes 100;
                        // if none is positive, the minimum becomes 1.
                        int[] cands = new int[FoundValueCands4Keys.Count];
                        FoundValueCands4Keys.Keys.CopyTo(cands, 0);

                        double rid;
                        double minCustomSearchQuality = 1000000.0;
                        double maxCustomSearchQuality = -1.0;
                        for (int i = cands.GetLowerBound(0); i <= cands.GetUpperBound(0); i++)
                        {
                            field cand = FoundValueCands4Keys[cands[i]];
                            rid = cand.KeyRowIdP;
                            if (rid < minCustomSearchQuality & rid > 0)
                                minCustomSearchQuality = rid;
                            if (rid > maxCustomSearchQuality)
                                maxCustomSearchQuality = rid;
                        }
                        double p;
                        if (maxCustomSearchQuality < 0.0)
                            maxCustomSearchQuality = 100.0;
                        if (minCustomSearchQuality == 1000000.0)
                            minCustomSearchQuality = 1.0;
                        double qMax = -1.0;
                        field fMax = null;
                        for (int i = cands.GetLowerBound(0); i <= cands.GetUpperBound(0); i++)
                        {
                            field cand = FoundValueCands4Keys[cands[i]];
                            double keyScore = cand.KeyScoreP;
                            double q;
                            // A negative KeyScoreP gives a flat p of 0.5 and a negated distance.
                            // Otherwise p falls as KeyRowIdP rises above the minimum: KeyRowIdP 5
                            // with minimum 1 and maximum 9 gives 1/(1 + 4/9), about 0.692.
                            if (keyScore < 0.0)
                            {
                                p = 0.5;
                                q = -Math.Abs(cand.KeyDistP);
                            }
                            else
                            {
                                p = 1.0 / (1.0 + (cand.KeyRowIdP - minCustomSearchQuality) / maxCustomSearchQuality);
                                q = cand.KeyDistP;
                            }

                            // For example, p of 0.692 with KeyScoreP 0.8 and KeyDistP 0.5 scores
                            // 0.415 + 0.24 + 0.2, about 0.855, and about 0.955 with the
                            // KeyIsRightP bonus of 0.1.
                            double q1 = 0.6000000 * p + 0.3000000 * keyScore + 0.4000000 * q;

                            if (cand.KeyIsRightP)
                                q1 += 0.1;

                            // Geometric proximity to training data result if available

                            if (trainBBLeft > -1 && trainBBTop > -1 && trainBBRight > -1 && trainBBBottom > -1)
                            {
                                // With a complete trained box, the score gains 1 minus five times
                                // the centre-to-centre distance divided by the page width. Centres
                                // 48 pixels apart on 2400 add 0.9, and centres more than a fifth
                                // of the width apart lower the score.
                                var geomDist1 = (int)(cand.Left + ((cand.Right - cand.Left) / 2.0));
                                var geomDist2 = (int)(cand.Top + ((cand.Bottom - cand.Top) / 2.0));
                                var geomDist3 = (int)(trainBBLeft + ((trainBBRight - trainBBLeft) / 2.0));
                                var geomDist4 = (int)(trainBBTop + ((trainBBBottom - trainBBTop) / 2.0));

                                var p1 = 1.0 - 5.0 * Math.Sqrt
                                    (
                                        Math.Pow(Math.Abs(geomDist1 - geomDist3), 2)
                                        + Math.Pow(Math.Abs(geomDist2 - geomDist4), 2)
                                        ) /
                                    page.MaxWidth;

                                q1 += p1;

                                if (cand.KeyIsRightP)
                                {
                                    modDebug.log_debug2("AxFindField", "Candidate ranking for "
                                                + cand.value + ": q=0.1+" + Math.Round(q1, 4, MidpointRounding.AwayFromZero)
                                                + " (0.6*" + Math.Round(p, 4, MidpointRounding.AwayFromZero) + "[qr]+0.3*"
                                                + Math.Round(cand.KeyScoreP, 4, MidpointRounding.AwayFromZero) + "[qg]+0.4*"
                                                + Math.Round(q, 4, MidpointRounding.AwayFromZero) + "[qd]+" + Math.Round(p1, 4, MidpointRounding.AwayFromZero) + "[qgeom])");
                                }
                                else
                                {
                                    modDebug.log_debug2("AxFindField", "Candidate ranking for "
                                                + cand.value + ": q=" + Math.Round(q1, 4, MidpointRounding.AwayFromZero)
                                                + " (0.6*" + Math.Round(p, 4, MidpointRounding.AwayFromZero) + "[qr]+0.3*"
                                                + Math.Round(cand.KeyScoreP, 4, MidpointRounding.AwayFromZero) + "[qg]+0.4*"
                                                + Math.Round(q, 4, MidpointRounding.AwayFromZero) + "[qd]+" +
                                                Math.Round(p1, 4, MidpointRounding.AwayFromZero) + "[qgeom])");
                                }
                            }
                            else
                            {
                                if (cand.KeyIsRightP)
                                {
                                    modDebug.log_debug2("AxFindField", "Candidate ranking for "
                                                    + cand.value + ": q=0.1+" + Math.Round(q1, 4, MidpointRounding.AwayFromZero)
                                                    + " (0.6*" + Math.Round(p, 4, MidpointRounding.AwayFromZero) + "[qr]+0.3*"
                                                    + Math.Round(cand.KeyScoreP, 4, MidpointRounding.AwayFromZero) + "[qg]+0.4*"
                                                    + Math.Round(q, 4, MidpointRounding.AwayFromZero) + "[qd])");
                                }
                                else
                                {
                                    modDebug.log_debug2("AxFindField", "Candidate ranking for "
                                                    + cand.value + ": q=" + Math.Round(q1, 4, MidpointRounding.AwayFromZero)
                                                    + " (0.6*" + Math.Round(p, 4, MidpointRounding.AwayFromZero) + "[qr]+0.3*"
                                                    + Math.Round(cand.KeyScoreP, 4, MidpointRounding.AwayFromZero) + "[qg]+0.4*"
                                                    + Math.Round(q, 4, MidpointRounding.AwayFromZero) + "[qd])");
                                }
                            }

                            // In All mode every candidate scoring above 0.6 becomes an
                            // alternative. Otherwise only the highest score is kept, and the first
                            // candidate wins a tie.
                            if (sf.KeySearchMode == CSearchField.EKeySearchMode.All)
                            {
                                if (q1 > 0.6)
                                {
                                    int RowId;
                                    string value;
                                    // The value is looked up when the key parameters name a table
                                    // and a result column; it is read from the value parameters'
                                    // table and column at the candidate's CustomSearchRowId.
                                    if (sf.KeyMatchParams.Table.Length > 0 && sf.KeyMatchParams.ResultColumn.Length > 0)
                                    {
                                        RowId = cand.CustomSearchRowId;
                                        value = CatDB4Context.Select(sf.ValueMatchParams.Table, sf.ValueMatchParams.ResultColumn, RowId);
                                    }
                                    else
                                    {
                                        RowId = -1;
                                        value = cand.value;
                                    }
                                    RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, value, out value);
                                    if (ContextBase.gVSTAControlled)
                                    {
                                        if (value.Length > 0)
                                        {
                                            string szNewValue = "";
                                            if (sf.FireValueFormatEvent(value, ref szNewValue))
                                            {
                                                value = szNewValue;
                                            }
                                        }
                                    }
                                    else if (sf.ValueFormatFunc != null && value.Length > 0)
                                    {
                                        value = sf.ExecValueFormatFunc(value);
                                    }
                                    IValue pValue = tfield.Alternatives.Create(-1);
                                    pValue.Text = value;
                                    pValue.BoundingBox.SetCoordinates(cand.Left, cand.Top, cand.Right, cand.Bottom);
                                    pValue.SetSheetRef(cand.SheetIndex, cand.SheetSide);
                                    modDebug.log_debug("AxFindField", "Set alternative for " + sf.TargetField + ": " + value + " (row " + RowId.ToString() + ")");

                                }
                            }
                            else
                            {
                                if (qMax < q1)
                                {
                                    fMax = cand;
                                    qMax = q1;
                                }
                            }
                        }
                        // The best candidate is written only if it scores above 0.6. Its text is
                        // trimmed by the value parameters before the usual formatting chain.
                        if (qMax > 0.6 && sf.KeySearchMode != CSearchField.EKeySearchMode.All)
                        {
                            // Value aufbereiten und zuweisen
                            string value = fMax.value;
                            Trim.Value(sf.ValueMatchParams, ref value);

                            RegBase.ProcessValueByFormatExp(sf.ValueFormatExp, sf.bValueFormatNoCase, value, out value);
                            if (ContextBase.gVSTAControlled)
                            {
                                if (value.Length > 0)
                                {
                                    string szNewValue = "";
                                    if (sf.FireValueFormatEvent(value, ref szNewValue))
                                    {
                                        value = szNewValue;
                                    }
                                }
                            }
                            else if (sf.ValueFormatFunc != null && value.Length > 0)
                            {
                                value = sf.ExecValueFormatFunc(value);
                            }

                            // The box and sheet come from the winning value segment, not from its
                            // key.
                            tfield.Value.Text = value;
                            tfield.BoundingBox.SetCoordinates(fMax.Left, fMax.Top, fMax.Right, fMax.Bottom);
                            tfield.SetSheetRef(fMax.SheetIndex, fMax.SheetSide);
                            modDebug.log_debug("AxFindField", "Assign " + sf.TargetField + "=" + value);
                            result = 1;
                        }
                    }
                }
                return result;
            }
            catch (Exception e)
            {
                System.String tststr = e.StackTrace;
                throw;
            }

        }

        public bool SearchField(SuperDoc SuperDoc, RID Result, CSearchField sf, IField @field, bool CountWeight)
        {
            try
            {
                Logger.StartSearchField(sf, SuperDoc);
                modDebug.log_debug("AxSearchField", sf.TargetField + ", " + sf.KeyMatchParams.PreFormatExp + ", " + sf.KeyMatchParams.RegExp + ", " + sf.ValueMatchParams.RegExp);

                IField tfield;
                if (@field == null)
                    tfield = (IField)Result.Regions.get_Item(sf.TargetField);
                else
                    tfield = @field;

                // When weights are in use and CountWeight is set, the search is refused if it
                // would push the document past the maximum. For example, 95 already used plus 10
                // for a custom search exceeds a maximum of 100, so the field is cleared and marked
                // "#L#".
                if (SuperDoc != null)
                    if (FieldWeights.AreUsed && CountWeight)
                    {
                        if (SuperDoc.GetFieldWeights() + FieldWeights.CustomSearch > FieldWeights.Max)
                        {
                            modDebug.log_debug("AxSearchField", "Can't execute custom search for " + sf.TargetField + ". Remaining field weight is " + (FieldWeights.Max - SuperDoc.GetFieldWeights()) + ", needed: " + FieldWeights.CustomSearch);
                            tfield.Clear();
                            tfield.Value.Text = "#L#";
                            return false;
                        }
                    }

                checked
                {
                    int result = 0;
                    switch (sf.DocSearchMode)
                    {
                        // InitSegmentMergeWidth is called for a page before each FindField on it.
                        // The default value is used only for a result of 0, not for -1.
                        case CSearchField.EDocSearchMode.First:
                            {
                                CPage page = EnhancedText.GetPage(0);
                                EnhancedText.InitSegmentMergeWidth(0);
                                result = FindField(SuperDoc, page, sf, tfield);
                                if (result == 0)
                                {
                                    if (sf.DefaultValue.Length > 0)
                                    {
                                        modDebug.log_debug("AxSearchField", "Assign default Value " + tfield.Name + "=" + sf.DefaultValue);
                                        tfield.Value.Text = sf.DefaultValue;
                                    }
                                }
                                break;
                            }
                        case CSearchField.EDocSearchMode.Last:
                            {
                                // Last uses the final page of EnhancedText and follows the same
                                // default rule as First.
                                CPage page = EnhancedText.GetPage(EnhancedText.PageCount - 1);
                                EnhancedText.InitSegmentMergeWidth(EnhancedText.PageCount - 1);
                                result = FindField(SuperDoc, page, sf, tfield);
                                if (result == 0)
                                {
                                    if (sf.DefaultValue.Length > 0)
                                    {
                                        modDebug.log_debug("AxSearchField", "Assign default Value " + tfield.Name + "=" + sf.DefaultValue);
                                        tfield.Value.Text = sf.DefaultValue;
                                    }
                                }
                                break;
                            }
                        case CSearchField.EDocSearchMode.All:
                            {
                                // Pages are searched from last to first, stopping at the first
                                // page that assigns a value unless the key mode is All. The
                                // default check uses the result of the last page searched.
                                int lastPage = EnhancedText.PageCount - 1;
                                for (int i = lastPage; i >= 0; i--)
                                {
                                    CPage page = EnhancedText.GetPage(i);
                                    EnhancedText.InitSegmentMergeWidth(i);
                                    result = FindField(SuperDoc, page, sf, tfield);
                                    if (result == 1 && sf.KeySearchMode != CSearchField.EKeySearchMode.All)
                                    {
                                        break;
                                    }
                                }
                                if (result == 0 && sf.DefaultValue.Length > 0)
                                {
                                    modDebug.log_debug("AxSearchField", "Assign default Value " + tfield.Name + "=" + sf.DefaultValue);
                                    tfield.Value.Text = sf.DefaultValue;
                                }
                                break;
                            }
                        case CSearchField.EDocSearchMode.AllFirstToLast:
                            {
                                // Outside API mode, a field trained for this document's training
                                // id is reloaded from the training data, as a table field or a
                                // single field, instead of being searched. Otherwise pages run
                                // from first to last with the same stop rule.
                                bool bFieldTrained = false;
                                string trainingCredId = Training.GetTrainingId(SuperDoc, Result);


                                if (!Externals.APIMode)
                                    bFieldTrained = Training.IsFieldTrained(tfield.Name, trainingCredId, false);
                                if (bFieldTrained)
                                {
                                    // Trained field value
                                    if (Training.IsTableFieldTrained(tfield.Name, trainingCredId))
                                        result = Training.ReloadTrainedTableField(Training.DocSuperDoc, EnhancedText.FreeText, tfield.Name, Result);
                                    else
                                        result = Training.ReloadTrainedSingleField(Training.DocSuperDoc, EnhancedText.FreeText, tfield.Name, Result);
                                }
                                else
                                {
                                    int lastPage = EnhancedText.PageCount - 1;
                                    for (int i = 0; i <= lastPage; i++)
                                    {
                                        CPage page = EnhancedText.GetPage(i);
                                        EnhancedText.InitSegmentMergeWidth(i);
                                        result = FindField(SuperDoc, page, sf, tfield);
                                        if (result == 1 && sf.KeySearchMode != CSearchField.EKeySearchMode.All)
                                        {
                                            break;
                                        }
                                    }

                                }

                                if (result == 0 && sf.DefaultValue.Length > 0)
                                {
                                    modDebug.log_debug("AxSearchField", "Assign default Value " + tfield.Name + "=" + sf.DefaultValue);
                                    tfield.Value.Text = sf.DefaultValue;
                                }
                                break;
                            }
                        default:
                            // Any other mode throws an ApplicationException that names the mode
                            // and the target field.
                            throw new ApplicationException("Illegal DocSearchMode = " + sf.DocSearchMode + " in SearchField " + sf.TargetField);
                    }
                    // Only a result of exactly 1 counts as found, so both -1 and 0 return false.
                    bool found = result == 1;
                    // Once the search has run, the weight is added whenever weights are in use,
                    // whether or not CountWeight was set.
                    if (SuperDoc != null)
                        if (FieldWeights.AreUsed)
                        {
                            SuperDoc.AddFieldWeight(FieldWeights.CustomSearch);
                            modDebug.log_debug("AxSearchField", "Field weight increased to: " + SuperDoc.GetFieldWeights());
                        }
                    return found;
                }
            }
            catch (Exception e)
            {
                System.String tststr = e.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// An offset rectangle between a value and a row's amount field, or between the amount
        /// fields of two adjacent rows. It also records the row it refers to, whether it is valid,
        /// whether that row lies on another sheet, and how often it was confirmed.
        /// </summary>
        private struct TGeomRelation
        {
            /// <summary>
            /// False by default. It is set when a row was found and cleared again when a relation
            /// is eliminated or lies outside the rows.
            /// </summary>
            public bool Valid;
            /// <summary>
            /// Left, Top, Right and Bottom are offsets in page coordinates: Left and Right are
            /// measured against the reference box's right edge, and Top and Bottom against its
            /// bottom edge.
            /// </summary>
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
            /// <summary>
            /// The table row the relation was measured against, which shows whether an
            /// alternative's above and below relations agree.
            /// </summary>
            public int RowIndex;
            /// <summary>
            /// Set when the row lies on a different sheet than the value; such relations carry no
            /// offsets.
            /// </summary>
            public bool IsOnNextPage;
            /// <summary>
            /// The number of confirmations found during scoring; for row patterns, the number of
            /// adjacent row pairs the pattern predicts.
            /// </summary>
            public int MatchCount;
        }
    }
}
