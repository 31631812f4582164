/*
 * Groups recognized items of table fields into columns by horizontal alignment, then builds and
 * narrows line patterns that tie each field to a key field. GetFilteredColumn sorts one field's
 * candidates into column sets, writes them into that field's slot of CandidateColumns and returns
 * the kept items. BuildPermutations walks candidate combinations through a CPermutationIndex and
 * encodes each as a pattern string with one ';'-separated segment per non-key field in field
 * order, "column:lineOffset" or empty, counting how often each occurs. The Reduce2 methods and
 * ReduceKeyOverlappingCandidates each take such a pattern dictionary and keep the best entries by
 * one criterion, and KeepBestKeys prunes key candidates by OCR segment. BuildPermutations and
 * ReduceKeyOverlappingCandidates read the column lists GetFilteredColumn writes, so filtering must
 * come first, and the key field's columns must be filtered before other fields use them as a size
 * reference.
 */
using System;
using System.Linq;
using System.Drawing;
using System.Collections.Generic;


namespace DContextEngine.Finders
{
    public partial class TableFinder : ITableFinder
    {
        #region ColumnHandling
        /// <summary>
        /// Clusters the candidates of field ToFilterIdx by right edge, left edge and center, merges
        /// the three groupings into one set of columns, drops columns that are too small and
        /// returns the remaining items sorted by position, while CandidateColumns[ToFilterIdx]
        /// receives the same columns as lists.
        /// </summary>
        protected List<IRecoItem> GetFilteredColumn(int KeyIndex, int ToFilterIdx, List<List<IRecoItem>> Candidates, List<List<List<IRecoItem>>> CandidateColumns)
        {
            // Pads CandidateColumns so every field index of Candidates has a column slot, which
            // the indexing below and the KeyIndex lookup rely on.
            while (Candidates.Count > CandidateColumns.Count)
                CandidateColumns.Add(new List<List<IRecoItem>>());

            try
            {
                // This list belongs to the caller's CandidateColumns, so clearing it and filling
                // it later is how the result columns reach other methods.
                var Columns = CandidateColumns[ToFilterIdx];
                Columns.Clear();

                var FilteredColumn = new List<IRecoItem>();
                var PossibleValues = Candidates[ToFilterIdx];
                // With zero or one candidate no grouping is possible: one candidate becomes a
                // single one-item column, none leaves the columns empty, and the caller's own list
                // object is returned.
                if (PossibleValues.Count < 2)
                {
                    if (PossibleValues.Count > 0)
                    {
                        Columns.Add(new List<IRecoItem>());
                        Columns[0].Add(PossibleValues[0]);
                    }
                    return PossibleValues;
                }
                // Sorting in place reorders Candidates[ToFilterIdx] itself, so positions into that
                // list held elsewhere point to other items afterwards.
                PossibleValues.Sort(new CompFieldsRight());
                List<HashSet<IRecoItem>> SortedRightDesc = new List<HashSet<IRecoItem>>();
                SortedRightDesc.Add(new HashSet<IRecoItem>() { PossibleValues[0] });
                int lasttypeIdx = 0;
                // A new group starts whenever an item's Right differs by more than 20 from the
                // previous item in sort order; since only neighbours are compared, Rights of 0,
                // 15, 30 and 45 all end up in one group.
                for (int i = 1; i < PossibleValues.Count; i++)
                {
                    var lastMatch = PossibleValues[i - 1];
                    if (Math.Abs(lastMatch.Right - PossibleValues[i].Right) > 20)
                        lasttypeIdx++;
                    if (lasttypeIdx == SortedRightDesc.Count)
                        SortedRightDesc.Add(new HashSet<IRecoItem>());
                    SortedRightDesc[lasttypeIdx].Add(PossibleValues[i]);
                }

                List<HashSet<IRecoItem>> SortedLeftDesc = new List<HashSet<IRecoItem>>();
                SortedLeftDesc.Add(new HashSet<IRecoItem>());
                // Works on a copy, so PossibleValues keeps its right-edge order while this list is
                // sorted by left edge.
                var lefttypes = new List<IRecoItem>();
                lefttypes.AddRange(PossibleValues);
                lefttypes.Sort(new CompFieldsLeft());
                SortedLeftDesc[0].Add(lefttypes[0]);
                lasttypeIdx = 0;
                for (int i = 1; i < lefttypes.Count; i++)
                {
                    var lastMatch = lefttypes[i - 1];
                    if (Math.Abs(lastMatch.Left - lefttypes[i].Left) > 20)
                        lasttypeIdx++;
                    if (lasttypeIdx == SortedLeftDesc.Count)
                        SortedLeftDesc.Add(new HashSet<IRecoItem>());
                    SortedLeftDesc[lasttypeIdx].Add(lefttypes[i]);
                }

                List<HashSet<IRecoItem>> SortedCenterDesc = new List<HashSet<IRecoItem>>();
                SortedCenterDesc.Add(new HashSet<IRecoItem>());
                var centertypes = new List<IRecoItem>();
                centertypes.AddRange(PossibleValues);
                centertypes.Sort(new CompFieldsCentered());
                SortedCenterDesc[0].Add(centertypes[0]);
                lasttypeIdx = 0;
                for (int i = 1; i < centertypes.Count; i++)
                {
                    var lastMatch = centertypes[i - 1];
                    var curMatch = centertypes[i];
                    // The center is Left plus half the width with integer division, so a box at
                    // Left 100 with width 31 counts as centered at 115.
                    if (Math.Abs((lastMatch.Left + lastMatch.BoundingBox.Width / 2) - (curMatch.Left + curMatch.BoundingBox.Width / 2)) > 20)
                        lasttypeIdx++;
                    if (lasttypeIdx == SortedCenterDesc.Count)
                        SortedCenterDesc.Add(new HashSet<IRecoItem>());
                    SortedCenterDesc[lasttypeIdx].Add(centertypes[i]);
                }


                int idxLeft = 0;
                int idxRight = 0;
                int idxCentered = 0;

                // The threshold is one eighth of the largest group across all three groupings, at
                // least 1; with a largest group of 20 items a group needs more than 2 items to
                // count as large.
                int minCount = 0;
                foreach (var hset in SortedLeftDesc)
                    minCount = Math.Max(minCount, hset.Count);
                foreach (var hset in SortedRightDesc)
                    minCount = Math.Max(minCount, hset.Count);
                foreach (var hset in SortedCenterDesc)
                    minCount = Math.Max(minCount, hset.Count);

                minCount /= 8;
                minCount = Math.Max(minCount, 1);


                var joinedLeft = new List<HashSet<IRecoItem>>();
                var joinedRight = new List<HashSet<IRecoItem>>();
                var joinedCentered = new List<HashSet<IRecoItem>>();
                
                // Backward removal keeps the remaining indices valid; large groups move into the
                // joined list in reverse order and the small leftovers are handed to JoinColumns
                // together with them.
                for (int i = SortedLeftDesc.Count - 1; i >= 0; i--)
                {
                    if (SortedLeftDesc[i].Count > minCount)
                    {
                        joinedLeft.Add(SortedLeftDesc[i]);
                        SortedLeftDesc.RemoveAt(i);
                    }
                }
                JoinColumns(joinedLeft, SortedLeftDesc);
                // From here each grouping holds only the joined list, and the small groups left in
                // the old list are no longer used.
                SortedLeftDesc = joinedLeft;

                for (int i = SortedRightDesc.Count - 1; i >= 0; i--)
                {
                    if (SortedRightDesc[i].Count > minCount)
                    {
                        joinedRight.Add(SortedRightDesc[i]);
                        SortedRightDesc.RemoveAt(i);
                    }
                }
                JoinColumns(joinedRight, SortedRightDesc);
                SortedRightDesc = joinedRight;

                for (int i = SortedCenterDesc.Count - 1; i >= 0; i--)
                {
                    if (SortedCenterDesc[i].Count > minCount)
                    {
                        joinedCentered.Add(SortedCenterDesc[i]);
                        SortedCenterDesc.RemoveAt(i);
                    }
                }
                JoinColumns(joinedCentered, SortedCenterDesc);
                SortedCenterDesc = joinedCentered;

                idxLeft = 0;
                idxRight = 0;
                idxCentered = 0;

                // The threshold is computed again because joining can change group sizes.
                minCount = 0;
                foreach (var hset in SortedLeftDesc)
                    minCount = Math.Max(minCount, hset.Count);
                foreach (var hset in SortedRightDesc)
                    minCount = Math.Max(minCount, hset.Count);
                foreach (var hset in SortedCenterDesc)
                    minCount = Math.Max(minCount, hset.Count);

                minCount /= 8;
                minCount = Math.Max(minCount, 1);
                

                // Counts the large groups of each alignment; fewer large groups means the items
                // line up more tightly along that edge.
                foreach (var hset in SortedLeftDesc)
                    if (hset.Count > minCount)
                        idxLeft++;
                foreach (var hset in SortedRightDesc)
                    if (hset.Count > minCount)
                        idxRight++;
                foreach (var hset in SortedCenterDesc)
                    if (hset.Count > minCount)
                        idxCentered++;

                int nMatches = Candidates[ToFilterIdx].Count;

                // When left and center alignment both give as many large groups as there are
                // candidates but the right alignment gives fewer, the right grouping alone is
                // passed to the three-argument overload; the two checks that follow do the same
                // for left and center.
                if (idxLeft == nMatches)
                    if (idxCentered == nMatches)
                        if (idxRight < nMatches)
                            return GetFilteredColumn(PossibleValues, SortedRightDesc, CandidateColumns[ToFilterIdx]);
                if (idxRight == nMatches)
                    if (idxCentered == nMatches)
                        if (idxLeft < nMatches)
                            return GetFilteredColumn(lefttypes, SortedLeftDesc, CandidateColumns[ToFilterIdx]);
                if (idxRight == nMatches)
                    if (idxLeft == nMatches)
                        if (idxCentered < nMatches)
                            return GetFilteredColumn(centertypes, SortedCenterDesc, CandidateColumns[ToFilterIdx]);

                List<HashSet<IRecoItem>> Hsets = null;
                List<HashSet<IRecoItem>> Cands = null;
                List<HashSet<IRecoItem>> CompCands = null;
                // Hsets takes the alignment with the fewest large groups, Cands the next one and
                // CompCands the last; on ties left wins over right and right over center, and one
                // branch always applies because the smallest count matches one of them.
                if (idxLeft <= Math.Min(idxRight, idxCentered))
                {
                    Hsets = SortedLeftDesc;
                    Cands = SortedCenterDesc;
                    CompCands = SortedRightDesc;
                    if (idxRight < idxCentered)
                    {
                        Cands = SortedRightDesc;
                        CompCands = SortedCenterDesc;
                    }
                }
                else if (idxRight <= Math.Min(idxLeft, idxCentered))
                {
                    Hsets = SortedRightDesc;
                    Cands = SortedLeftDesc;
                    CompCands = SortedCenterDesc;
                    if (idxCentered < idxLeft)
                    {
                        Cands = SortedCenterDesc;
                        CompCands = SortedLeftDesc;
                    }
                }
                else if (idxCentered <= Math.Min(idxLeft, idxRight))
                {
                    Hsets = SortedCenterDesc;
                    Cands = SortedLeftDesc;
                    CompCands = SortedRightDesc;
                    if (idxRight < idxLeft)
                    {
                        Cands = SortedRightDesc;
                        CompCands = SortedLeftDesc;
                    }
                }

                List<HashSet<IRecoItem>> NewSortedLeftDesc = null;
                // The first cycle merges Hsets with Cands; the second merges that result with
                // CompCands, so all three alignments contribute to NewSortedLeftDesc.
                for (int RunCycle = 0; RunCycle < 2; RunCycle++)
                {
                    NewSortedLeftDesc = new List<HashSet<IRecoItem>>();
                    bool Joined = false;
                    // Sets that are identical in both groupings are taken over once and removed
                    // from both sides.
                    for (int i = Hsets.Count - 1; i >= 0; i--)
                    {
                        for (int o = Cands.Count - 1; o >= 0; o--)
                        {
                            if (Hsets[i].SetEquals(Cands[o]))
                            {
                                NewSortedLeftDesc.Add(Hsets[i]);
                                Cands.RemoveAt(o);
                                Joined = true;
                                break;
                            }
                        }
                        if (Joined)
                            Hsets.RemoveAt(i);
                        Joined = false;
                    }

                    // A set that shares no item with any remaining set of the other grouping
                    // cannot conflict and is taken over as it is.
                    for (int i = Hsets.Count - 1; i >= 0; i--)
                    {
                        bool overlaps = false;
                        for (int o = Cands.Count - 1; o >= 0; o--)
                            overlaps |= Hsets[i].Overlaps(Cands[o]);
                        if (!overlaps)
                        {
                            NewSortedLeftDesc.Add(Hsets[i]);
                            Hsets.RemoveAt(i);
                        }
                        Joined = false;
                    }


                    // Same as above from the Cands side, checked against the Hsets that are still
                    // left.
                    for (int o = Cands.Count - 1; o >= 0; o--)
                    {
                        bool overlaps = false;
                        for (int i = Hsets.Count - 1; i >= 0; i--)
                            overlaps |= Cands[o].Overlaps(Hsets[i]);
                        if (!overlaps)
                        {
                            NewSortedLeftDesc.Add(Cands[o]);
                            Cands.RemoveAt(o);
                        }
                    }

                    // If the sizes of the Cands sets contained in one Hset add up to that Hset's
                    // size, they are merged into it and it is taken over once; a set of 6 items
                    // holding candidate sets of 4 and 2 qualifies.
                    for (int i = Hsets.Count - 1; i >= 0; i--)
                    {
                        var overlapcount = 0;
                        Joined = false;
                        for (int o = Cands.Count - 1; o >= 0; o--)
                            if (Hsets[i].IsSupersetOf(Cands[o]))
                                overlapcount += Cands[o].Count;
                        if (Hsets[i].Count == overlapcount)
                        {
                            for (int o = Cands.Count - 1; o >= 0; o--)
                                if (Hsets[i].IsSupersetOf(Cands[o]))
                                {
                                    foreach (var first in Cands[o])
                                        Hsets[i].Add(first);
                                    Cands.RemoveAt(o);
                                    if (!Joined)
                                        NewSortedLeftDesc.Add(Hsets[i]);
                                    Joined = true;
                                }
                        }
                        if (Joined)
                            Hsets.RemoveAt(i);
                        Joined = false;
                    }

                    // Mirror step: a Cands set fully built from Hsets subsets absorbs them and is
                    // taken over.
                    for (int o = Cands.Count - 1; o >= 0; o--)
                    {
                        var overlapcount = 0;
                        Joined = false;
                        for (int i = Hsets.Count - 1; i >= 0; i--)
                            if (Hsets[i].IsSubsetOf(Cands[o]))
                                overlapcount += Hsets[i].Count;
                        if (Cands[o].Count == overlapcount)
                        {
                            for (int i = Hsets.Count - 1; i >= 0; i--)
                                if (Hsets[i].IsSubsetOf(Cands[o]))
                                {
                                    foreach (var first in Hsets[i])
                                        Cands[o].Add(first);
                                    Hsets.RemoveAt(i);
                                    if (!Joined)
                                        NewSortedLeftDesc.Add(Cands[o]);
                                    Joined = true;
                                }
                        }
                        if (Joined)
                            Cands.RemoveAt(o);
                        Joined = false;
                    }


                    // Conflicting leftovers are resolved by taking the side with fewer sets, Cands
                    // when Hsets has more and Hsets otherwise; both lists end up empty.
                    if (Hsets.Count > Cands.Count)
                    {
                        for (int i = 0; i < Cands.Count; i++)
                            NewSortedLeftDesc.Add(Cands[i]);
                        Cands.Clear();
                        Hsets.Clear();
                    }
                    else
                    {
                        for (int i = 0; i < Hsets.Count; i++)
                            NewSortedLeftDesc.Add(Hsets[i]);
                        Cands.Clear();
                        Hsets.Clear();
                    }

                    for (int i = 0; i < Hsets.Count; i++)
                        NewSortedLeftDesc.Add(Hsets[i]);
                    for (int i = 0; i < Cands.Count; i++)
                        NewSortedLeftDesc.Add(Cands[i]);


                    if (RunCycle > 0)// run one cycle more to make best combination out of the already joined columns
                        break;

                    // The merged result becomes the base for the second cycle and the third
                    // alignment becomes the candidate side.
                    Hsets = NewSortedLeftDesc;
                    Cands = CompCands;
                }

                #region DeleteEmpty
                // These clears only empty the list containers; the HashSet objects already moved
                // into NewSortedLeftDesc keep their items.
                Hsets.Clear();
                Cands.Clear();
                CompCands.Clear();
                #endregion

                var FilteredList = new List<IRecoItem>();

                minCount = 0;

                // Non-key fields are trimmed against 70% of the larger of their own biggest column
                // and the key's biggest column, capped at 90% of their own biggest and at least 1;
                // own 10 and key 20 give 14, capped to 9, so the key field itself keeps every
                // column.
                if (KeyIndex != ToFilterIdx)
                {
                    for (int i = 0; i < NewSortedLeftDesc.Count; i++)
                        minCount = Math.Max(minCount, NewSortedLeftDesc[i].Count);
                    // Reads the key field's columns, so the key must already have been filtered or
                    // only the field's own sizes decide.
                    var keycols = CandidateColumns[KeyIndex];
                    var maxCount = minCount;
                    foreach (var keyCol in keycols)
                        minCount = Math.Max(minCount, keyCol.Count);
                    minCount = minCount * 7 / 10;
                    maxCount = maxCount * 9 / 10;
                    if (minCount > maxCount)
                        minCount = maxCount;
                    if (minCount == 0) minCount = 1;
                }

                Columns.Clear();
                FilteredList.Clear();
                // Columns smaller than the threshold are dropped; the rest fill both the returned
                // flat list and the caller's column slot.
                for (int i = NewSortedLeftDesc.Count - 1; i >= 0; i--)
                {
                    var hashset = NewSortedLeftDesc[i];
                    if (hashset.Count < minCount)
                    {
                        NewSortedLeftDesc.RemoveAt(i);
                        continue;
                    }
                    FilteredList.AddRange(hashset);
                    Columns.Add(hashset.ToList<IRecoItem>());
                }
                // Sorting by position makes the item order independent of the set order from the
                // merging steps.
                FilteredList.Sort(RecoItemClass.ComparePosition);
                foreach (var col in Columns)
                    col.Sort(RecoItemClass.ComparePosition);

                return FilteredList;
            }
            catch (Exception e)
            {
                // The exception is rethrown with throw, keeping its original stack trace; the
                // message only lands in an unread local.
                var s = e.Message;
                throw;
            }
        }
        #endregion

        #region KeyColumn
        /// <summary>
        /// When at least one key candidate sits alone in its OCR segment, every key candidate that
        /// shares a segment with neighbour values is removed; if none sits alone, the list stays
        /// unchanged.
        /// </summary>
        private void KeepBestKeys(string KeyColumn, List<IRecoItem> KeyCands)
        {
            List<int> badIdxs = new List<int>();
            for (int i = 0; i < KeyCands.Count; i++)
            {
                var curField = KeyCands[i];
                if (!curField.IsSegmentStart)
                    continue;
                if (!curField.IsSegmentEnd)
                    continue;
                // The set of non-alone candidates does not depend on i, so the first qualifying i
                // records all of them in ascending order and later iterations add nothing new.
                for (int o = 0; o < KeyCands.Count; o++)
                {
                    if (i == o)
                        continue;
                    var otherField = KeyCands[o];
                    if (otherField.IsSegmentStart & otherField.IsSegmentEnd)
                        continue;
                    if (!badIdxs.Contains(o))
                    {
                        badIdxs.Add(o);
                        Logger.Log("Removing value " + otherField.Value + " as keycolumn " + KeyColumn + " because it shares its ocr segment with neighbor values, but others don't");
                    }
                }
            }
            // Removing in reverse of that ascending order keeps the indices still to be removed
            // valid.
            for (int i = badIdxs.Count - 1; i >= 0; i--)
                KeyCands.RemoveAt(badIdxs[i]);
        }
        #endregion



        #region FindTable
        /// <summary>
        /// Enumerates combinations of one candidate per field, encodes each as a pattern of column
        /// index and line offset relative to the key candidate, counts the patterns and then keeps
        /// those whose required-field part is among the most frequent; TimeOutBreak reports whether
        /// the time limit cut the enumeration short.
        /// </summary>
        private Dictionary<string, int> BuildPermutations(int KeyIndex, List<List<IRecoItem>> Candidates, List<List<List<IRecoItem>>> CandidateColumns, long TimeOutSeconds, out bool TimeOutBreak)
        {
            // Null column slots become empty lists so the column lookups below never hit null.
            for (int i = 0; i < CandidateColumns.Count; i++)
                if (CandidateColumns[i] == null)
                    CandidateColumns[i] = new List<List<IRecoItem>>();
            #region 1st,2nd strategy

            CPermutationIndex pIndex = new CPermutationIndex();
            pIndex.Init(Candidates, cpTable.SearchFields);
            // Without any key column nothing is enumerated and the empty dictionaries pass through
            // the checks below.
            bool hasrows = CandidateColumns[KeyIndex].Count > 0;

            var CandidateLines = new Dictionary<string, int>();
            var CandidateLinesReq = new Dictionary<string, int>();
            var CandidateKeys = new HashSet<int>();

            #region PermCounting
            // Stays true on every early return so the caller can tell an interrupted run from a
            // complete one.
            TimeOutBreak = true;

            var tstart = DateTime.Now;
            while (hasrows)
            {
                try
                {
                    var tdiff = DateTime.Now.Subtract(tstart).TotalSeconds;
                    if (tdiff > TimeOutSeconds)
                        return CandidateLines;// fall back to best pattern counts when timeout is reached

                    string curPattern = "";
                    string curPatternReq = "";

                    // A negative position means the field has no candidate in this combination;
                    // without a key candidate there is nothing to measure against, so the
                    // combination is skipped.
                    var KeyPos = pIndex[KeyIndex];
                    if (KeyPos < 0)
                    {
                        hasrows = pIndex.Decrease();
                        continue;
                    }
                    var keyCand = Candidates[KeyIndex][KeyPos];

                    // The offset bounds start at 0 and 100000, so minLine collects the largest
                    // offset but never drops below 0 while maxLine collects the smallest offset.
                    int keyCandPage = keyCand.Page;
                    int minLine = 0;
                    int maxLine = 100000;
                    bool outOfPageBreak = false;
                    for (int i = 0; i < CandidateColumns.Count; i++)
                    {
                        if (i == KeyIndex)
                            continue;

                        var fieldValuePos = pIndex[i];
                        // A missing required field rejects the combination, while a missing
                        // optional field leaves an empty segment so the segment positions stay
                        // aligned with the fields.
                        if (fieldValuePos < 0)
                        {
                            if (cpTable.SearchFields[(int)i].Required)
                            {
                                outOfPageBreak = true;
                                break;
                            }

                            curPattern += ";";
                            curPatternReq += ";";

                            continue;
                        }
                        var fieldValueCand = Candidates[i][fieldValuePos];
                        // Fields on another page than the key candidate reject the combination as
                        // well.
                        if (fieldValueCand.Page != keyCandPage)
                        {
                            outOfPageBreak = true;
                            break;
                        }

                        // Offsets are relative to the key candidate's line: 1 means one line
                        // below, -1 one line above.
                        var curLine = fieldValueCand.Line - keyCand.Line;
                        minLine = Math.Max(minLine, curLine);
                        maxLine = Math.Min(maxLine, curLine);

                        // colIdx is the index of the column holding the candidate, or the column
                        // count when no column contains it.
                        var colIdx = 0;
                        for (colIdx = 0; colIdx < CandidateColumns[i].Count; colIdx++)
                            if (CandidateColumns[i][colIdx].Contains(fieldValueCand))
                                break;

                        // Each field adds ";col:offset", so a field in column 2 on the key's line
                        // followed by an absent optional field builds ";2:0;" and becomes "2:0;"
                        // after the leading separator is cut.
                        curPattern += ";" + colIdx;
                        curPattern += ":" + curLine;

                        // The required-only pattern keeps the same segment positions but leaves
                        // optional fields empty, so it groups full patterns that agree on their
                        // required fields.
                        if (!cpTable.SearchFields[(int)i].Required)
                            curPatternReq += ";";
                        else
                        {
                            curPatternReq += ";" + colIdx;
                            curPatternReq += ":" + curLine;
                        }


                    }

                    if (!outOfPageBreak)
                    {
                        #region Write Counter
                        if (curPattern.Length > 0)
                            curPattern = curPattern.Substring(1);
                        if (curPatternReq.Length > 0)
                            curPatternReq = curPatternReq.Substring(1);

                        minLine -= maxLine;// the amount of linespans TOP-to-BOTTOM, so child columns may appear on N-1, N or N+1 lines

                        // With offsets -1 and 2 the span is 2 - (-1) = 3; only combinations whose
                        // span is at most pTableTo are counted.
                        if (minLine <= pTableTo)
                        {
                            if (!CandidateLines.Keys.Contains(curPattern))
                            {
                                CandidateLines.Add(curPattern, 0);
                            }
                            if (!CandidateLinesReq.Keys.Contains(curPatternReq))
                                CandidateLinesReq.Add(curPatternReq, 0);
                            CandidateLines[curPattern] += 1;
                            CandidateLinesReq[curPatternReq] += 1;
                        }

                        hasrows = pIndex.Decrease();
                        continue;
                        #endregion
                    }

                    hasrows = pIndex.Decrease();
                }
                catch (Exception e)
                {
                    var s = e.Message;
                    throw;
                }

            }
            TimeOutBreak = false;
            #endregion

            Logger.Log("Found " + CandidateLines.Count + " patterns of all lines with " + CandidateLinesReq.Count + " different pattern groups for required fields");
            // Without any counted pattern the empty dictionary is returned directly and the
            // required-field filtering is skipped.
            if (CandidateLinesReq.Count == 0)
                return CandidateLinesReq;
            ///////////////////////////////////////////// required fields check //////////////////////////////////////////////////////////////////////
            var maxPatts = 0;
            // Required-field groups reaching at least 90% of the top count survive; with a top
            // count of 10, groups counted 9 or 10 times stay.
            foreach (var nPatts in CandidateLinesReq.Values)
                maxPatts = Math.Max(maxPatts, nPatts);
            var CandidateLinesBest = new Dictionary<string, int>();
            foreach (var key in CandidateLinesReq.Keys)
            {
                if (CandidateLinesReq[key] >= 0.9 * maxPatts)
                    CandidateLinesBest.Add(key, CandidateLinesReq[key]);
            }
            CandidateLinesReq = CandidateLinesBest;
            Logger.Log("The best " + CandidateLinesReq.Count + " pattern groups cover " + maxPatts + " patterns of required fields each");

            #region reduce all patterns that dont fit to the reqPatterns
            string[] cands = null;
            var cands2 = new Dictionary<string, int>();

            // Rebuilds each full pattern's required-only projection; segment i belongs to field i
            // before the key and to field i + 1 after it, because the key has no segment.
            foreach (var key in CandidateLines.Keys)
            {
                cands = key.Split(';');
                var curReqPat = "";
                for (int i = 0; i < cands.Count(); i++)
                {
                    curReqPat += ";";
                    if (cpTable.SearchFields[i < KeyIndex ? i : i + 1].Required)
                        curReqPat += cands[i];
                }

                if (curReqPat.Length > 0)
                    curReqPat = curReqPat.Substring(1);

                // A full pattern stays only when its projection is one of the surviving groups,
                // and it keeps its own occurrence count.
                if (CandidateLinesReq.Keys.Contains(curReqPat))
                    cands2.Add(key, CandidateLines[key]);
            }
            Logger.Log("The candidates now contain " + cands2.Count + " patterns");
            CandidateLines = cands2;
            #endregion
            return CandidateLines;
            #endregion
        }

        /// <summary>
        /// Replaces each pattern's value with the spread between its highest and lowest line offset
        /// and keeps the patterns with the smallest spread; a single pattern is returned unchanged
        /// with its count.
        /// </summary>
        private Dictionary<string, int> Reduce2MinimalLineSpan(Dictionary<string, int> CandidateLines)
        {
            if (CandidateLines.Count > 1)
            {
                var minLineSpan = 10000;
                var minidx = -1;
                for (int i = 0; i < CandidateLines.Count; i++)
                {
                    var minLine = 10000;
                    var maxLine = 0;
                    var key = CandidateLines.Keys.ElementAt(i);
                    var cands = key.Split(';');
                    // Empty segments belong to absent optional fields and are skipped; the maximum
                    // starts at 0, so "0:1;1:2" gives a spread of 2 - 1 = 1 and "0:-1;1:2" gives
                    // 3.
                    for (int c = 0; c < cands.Count(); c++)
                    {
                        if (string.IsNullOrEmpty(cands[c]))
                            continue;
                        var cand2 = cands[c];
                        var cand3 = cand2.Split(':');
                        var curline = int.Parse(cand3[1]);
                        minLine = Math.Min(minLine, curline);
                        maxLine = Math.Max(maxLine, curline);
                    }
                    var curlinespan = maxLine - minLine;
                    CandidateLines[key] = curlinespan;

                    if (curlinespan >= minLineSpan)
                        continue;

                    minLineSpan = curlinespan;
                    minidx = i;
                }
                var newC = new Dictionary<string, int>();
                // Every pattern with the minimal spread survives, and its value becomes that
                // spread instead of the former count.
                foreach (var key in CandidateLines.Keys)
                    if (CandidateLines[key] == minLineSpan)
                        newC.Add(key, minLineSpan);

                if (newC.Count > 0)
                {
                    CandidateLines = newC;
                    Logger.Log("The patterns are reduced to " + CandidateLines.Count + " patterns with a minimal linespan of " + minLineSpan);
                }
            }
            return CandidateLines;
        }

        /// <summary>
        /// Replaces each pattern's value with its smallest line offset and keeps the patterns with
        /// the lowest one; "0:-2;1:0" with -2 beats "0:0;1:1" with 0.
        /// </summary>
        private Dictionary<string, int> Reduce2MostTopLines(Dictionary<string, int> CandidateLines)
        {
            if (CandidateLines.Count > 1)
            {
                int minTopLn = 10000;
                for (int i = 0; i < CandidateLines.Count; i++)
                {
                    var minLine = 10000;
                    var key = CandidateLines.Keys.ElementAt(i);
                    var cands = key.Split(';');
                    for (int c = 0; c < cands.Count(); c++)
                    {
                        if (string.IsNullOrEmpty(cands[c]))
                            continue;
                        var cand2 = cands[c];
                        var cand3 = cand2.Split(':');
                        minLine = Math.Min(minLine, int.Parse(cand3[1]));
                    }
                    // A pattern whose segments are all empty keeps the start value 10000 and so
                    // loses to any pattern with an offset.
                    CandidateLines[key] = minLine;
                    minTopLn = Math.Min(minTopLn, minLine);
                }
                var newC = new Dictionary<string, int>();
                foreach (var key in CandidateLines.Keys)
                    if (CandidateLines[key] == minTopLn)
                        newC.Add(key, minTopLn);

                if (newC.Count > 0)
                {
                    CandidateLines = newC;
                    Logger.Log("Reduce to " + CandidateLines.Count + " patterns where the key candidate is at the most bottom line");
                }
            }
            return CandidateLines;
        }

        /// <summary>
        /// Sums the absolute line offsets of each pattern and keeps the patterns whose sum equals
        /// the smallest. For example, "0:-1;1:2" sums to 3.
        /// </summary>
        private Dictionary<string, int> Reduce2MinimalDistance(Dictionary<string, int> CandidateLines)
        {
            // Only runs with two or more patterns; the surviving values are the offset sums, no
            // longer the former counts.
            if (CandidateLines.Count > 1)
            {
                var minTotalSpan = 10000;
                var maxTotalSpan = 0;

                for (int i = 0; i < CandidateLines.Count; i++)
                {
                    var key = CandidateLines.Keys.ElementAt(i);
                    var cands = key.Split(';');
                    var totalSpan = 0;
                    for (int c = 0; c < cands.Count(); c++)
                    {
                        if (string.IsNullOrEmpty(cands[c]))
                            continue;
                        var cand2 = cands[c];
                        var cand3 = cand2.Split(':');
                        var nLinesAway = Math.Abs(int.Parse(cand3[1]));
                        totalSpan += nLinesAway;
                    }
                    if (totalSpan < minTotalSpan)
                    {
                        minTotalSpan = totalSpan;
                    }
                    if (totalSpan > maxTotalSpan)
                    {
                        maxTotalSpan = totalSpan;
                    }
                    // Overwriting an existing key's value does not change the set of keys, so
                    // indexing with ElementAt over the same count keeps working.
                    CandidateLines[key] = totalSpan;
                }
                var minSpanCands = new Dictionary<string, int>();
                var maxSpanCands = new Dictionary<string, int>();
                foreach (var key in CandidateLines.Keys)
                {
                    if (CandidateLines[key] == minTotalSpan)
                        minSpanCands.Add(key, minTotalSpan);
                    if (CandidateLines[key] == maxTotalSpan)
                        maxSpanCands.Add(key, maxTotalSpan);
                }
                CandidateLines = minSpanCands;
            }
            return CandidateLines;
        }

        /// <summary>
        /// Scores each pattern by how many key candidates have, for every required field, some
        /// candidate of that field on the key's line plus the pattern's offset, and keeps the
        /// patterns with the top score.
        /// </summary>
        private Dictionary<string, int> Reduce2LongestTable(int KeyIndex, List<List<IRecoItem>> Candidates, Dictionary<string, int> CandidateLines, List<List<List<IRecoItem>>> CandidateColumns)
        {
            if (CandidateLines.Count == 0)
                return CandidateLines;
            if (CandidateLines.Count == 1)
                return CandidateLines;

            for (int i = 0; i < CandidateLines.Count; i++)
            {
                var key = CandidateLines.Keys.ElementAt(i);
                CandidateLines[key] = 0;
                var cands = key.Split(';');

                for (int rstart = 0; rstart < Candidates[KeyIndex].Count; rstart++)
                {
                    var keystart = Candidates[KeyIndex][rstart];
                    if (keystart == null)
                        continue;
                    var keystartln = keystart.Line;

                    bool cont = true;
                    for (int fi = 0; fi < Candidates.Count; fi++)
                    {
                        if (fi == KeyIndex)
                            continue;
                        if (cpTable.SearchFields[(int)fi].Required)
                        {
                            // The segment index skips the key field; an empty segment for a
                            // required field means this key row cannot satisfy the pattern.
                            var cand2 = cands[fi < KeyIndex ? fi : fi - 1];
                            if (cand2.Length == 0)
                            {
                                cont = false;
                                break;
                            }

                            var cand3 = cand2.Split(':');

                            var diffln = int.Parse(cand3[1]);

                            // Only the line is checked here, not the column from the pattern, so
                            // any candidate of the field on that line counts.
                            bool found = false;
                            for (int j = 0; j < Candidates[fi].Count; j++)
                            {
                                found = true;
                                if (Candidates[fi][j].Line == keystartln + diffln)
                                {
                                    break;
                                }
                                found = false;
                            }

                            if (!found) cont = false;
                        }

                    }
                    CandidateLines[key] += cont ? 1 : 0;
                }
            }

            // All patterns tied at the top score are kept, with the score as their value.
            var max = 0;
            foreach (var combinationWeight in CandidateLines.Values)
                max = Math.Max(max, combinationWeight);

            var newCandidateLines = new Dictionary<string, int>();
            foreach (var key in CandidateLines.Keys)
                if (CandidateLines[key] == max)
                    newCandidateLines.Add(key, max);

            CandidateLines = newCandidateLines;
            return CandidateLines;
        }

        /// <summary>
        /// Removes every pattern under which, for some key candidate, an item of the pattern's
        /// column on the expected line has a bounding box intersecting the key candidate's box; the
        /// surviving patterns are left with value 0.
        /// </summary>
        private Dictionary<string, int> ReduceKeyOverlappingCandidates(int KeyIndex, List<List<IRecoItem>> Candidates, Dictionary<string, int> CandidateLines, List<List<List<IRecoItem>>> CandidateColumns)
        {
            if (CandidateLines.Count == 0)
                return CandidateLines;
            if (CandidateLines.Count == 1)
                return CandidateLines;


            // Walks backward because patterns are removed from the dictionary inside the loop.
            for (int i = CandidateLines.Count - 1; i >= 0; i--)
            {
                var key = CandidateLines.Keys.ElementAt(i);
                CandidateLines[key] = 0;
                var cands = key.Split(';');

                bool overlapping = false;
                for (int rstart = 0; rstart < Candidates[KeyIndex].Count; rstart++)
                {
                    var keystart = Candidates[KeyIndex][rstart];
                    var rects = new List<Rectangle>();
                    if (keystart == null)
                        continue;
                    rects.Add(keystart.BoundingBox);
                    var keystartln = keystart.Line;
                    var absoCandIdx = -1;

                    for (int fieldIdx = 0; fieldIdx < Candidates.Count(); fieldIdx++)
                    {
                        if (fieldIdx == KeyIndex)
                            continue;
                        absoCandIdx++;

                        // absoCandIdx counts only non-key fields, so it indexes the pattern
                        // segments; empty segments of absent optional fields are skipped.
                        if (cands[absoCandIdx].Length == 0)
                            continue;

                        var cand2 = cands[absoCandIdx];
                        var cand3 = cand2.Split(':');

                        var diffln = int.Parse(cand3[1]);
                        var colIdx = int.Parse(cand3[0]);
                        // Only items of the column named in the segment are compared, and only
                        // those on the key line plus the offset.
                        for (int j = 0; j < CandidateColumns[fieldIdx][colIdx].Count; j++)
                        {
                            var keyend = CandidateColumns[fieldIdx][colIdx][j];
                            if (keyend.Line != keystartln + diffln)
                                continue;
                            foreach (var rect in rects)
                                if (keyend.BoundingBox.IntersectsWith(rect))
                                {
                                    overlapping = true;
                                    break;
                                }
                            if (overlapping)
                                break;
                        }
                        if (overlapping)
                            break;
                    }
                    if (overlapping)
                        break;
                }

                // One overlap under any key candidate is enough to drop the whole pattern.
                if (overlapping)
                    CandidateLines.Remove(key);
                continue;
            }
            return CandidateLines;
        }
        #endregion

    }
}
