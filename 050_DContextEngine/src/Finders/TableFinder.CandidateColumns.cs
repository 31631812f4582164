/*
 * Re-checks a table that was already extracted and, when it fails a check, rebuilds it from
 * geometry alone. Column candidates are found for each search field by a character-based region
 * search and then thinned in three ways. Items outside the strip under their page's header are
 * dropped, overlapping items on the same line keep the dominant box, and items at or above the
 * lowest header bottom are removed. AdjustTableWithCandidateColumns compares these candidates with
 * the working table's rows through several tests. If any test fails, it hands the candidates and
 * header positions to the geometric rebuild. GetFilteredColumn and JoinColumns reduce and merge
 * sets of column items by set size and horizontal overlap.
 */
using Zendelor.DRID.Interop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Zendelor.DCore.Interop;
using BRAROZO;

namespace DContextEngine.Finders
{
    public partial class TableFinder : ITableFinder
    {
        #region ITableFinder members

        // 'Matchcode' is not needed, because we search the positions of the characters. 
        // So it is possible to use an efficient character-based search.
        // Also items that are matched by match code search also occur char-based search
        private List<List<IRecoItem>> GetCandidates(List<Dictionary<string, System.Drawing.Rectangle>> HeaderPositions)
        {
            // Each pass of the loop adds one list per search field, in the order of
            // cpTable.SearchFields, so Candidates[i] belongs to SearchFields[i]; later methods
            // index both lists with the same i.
            List<List<IRecoItem>> Candidates = new List<List<IRecoItem>>(); // Columns!
            SingleRegionFinder Finder = new SingleRegionFinder(Target, RecoText, false);
            for (int i = 0; i < cpTable.SearchFields.Count; i++)
            {
                RegionDefinition r = cpTable.SearchFields[i];
                // Casting a null result yields null, which the next check turns into an empty list
                // so every later step can read Count.
                Candidates.Add((List<IRecoItem>)Finder.FindRegion(r.Name, _SuperDoc, RecoText));
                if (Candidates[i] == null)
                    Candidates[i] = new List<IRecoItem>();
                Logger.Log("Search for " + r.Name + ": " + Candidates[i].Count + " values found");
                // Walks backwards so RemoveAt does not shift items that are still to be visited.
                for (int j = Candidates[i].Count - 1;j >= 0; j--)
                {
                    IRecoItem Item = Candidates[i][j];
                    int p = Item.Page;
                    Logger.Log("Page " + Item.Page.ToString() + " Line " + Item.Line.ToString() + " Value " + Item.Value);
                    // Items on a page without header data, or without a header for this field, are
                    // kept unchanged; only this field's own header acts as a filter.
                    if (p >= HeaderPositions.Count) continue;
                    if (p < 0) continue;
                    if (!HeaderPositions[p].ContainsKey(r.Name)) continue;
                    Rectangle h = HeaderPositions[p][r.Name];
                    // Strip starting at the header's bottom edge, as wide as the header and 100000
                    // units tall. Example: a header at Left 200, Width 80, Bottom 150 gives the
                    // strip x 200–280 from y 150 downwards.
                    Rectangle p2 = new Rectangle(h.Left, h.Bottom, h.Width, 100000);
                    Rectangle r0 = Rectangle.Intersect(Item.BoundingBox, p2);
                    // Any overlap with the strip keeps the item; only items lying entirely beside
                    // or above it are removed.
                    if (!r0.IsEmpty) continue;
                    Logger.Log("Removed");
                    Candidates[i].RemoveAt(j);
                }
                // Second pass compares each item with its successor, starting at Count-2 so j+1 is
                // valid; two hits on the same page and line whose boxes overlap are treated as
                // duplicates.
                for (int j = Candidates[i].Count - 2;j >= 0; j--)
                {
                    IRecoItem c = Candidates[i][j];
                    IRecoItem c2 = Candidates[i][j + 1];
                    if (c.Page != c2.Page)
                        continue;
                    if (c.Line != c2.Line)
                        continue;
                    int IndexToRemove = -1;
                    if (c.BoundingBox.IntersectsWith(c2.BoundingBox ))
                    {
                        Rectangle r1 = Rectangle.Union(c.BoundingBox, c2.BoundingBox);
                        // Area of the union box, clamped to at least 1 so the divisions below
                        // cannot divide by zero.
                        double size = r1.Width * r1.Height;
                        if (size < 1)
                            size = 1;
                        double r1a = c.BoundingBox.Width * c.BoundingBox.Height;
                        double r2a = c2.BoundingBox.Width * c2.BoundingBox.Height;
                        r1a /= size;
                        r2a /= size;
                        // Each box's area is taken as a share of the union, and the box whose
                        // share is more than 0.2 larger wins. Example: union 100x10 = 1000, c is
                        // 800 (0.8) and c2 is 300 (0.3), so c2 at j+1 is removed. Shares within
                        // 0.2 of each other keep both items.
                        if (r1a > r2a + 0.2) IndexToRemove = j + 1;
                        else if (r2a > r1a + 0.2) IndexToRemove = j;
                    }
                    // Removing j or j+1 while counting down leaves the surviving item as the
                    // neighbour of j-1 in the next comparison.
                    if (IndexToRemove >= 0) Candidates[i].RemoveAt(IndexToRemove);
                }
            }
            return Candidates;
        }

        // Determines the table header positions of every page and returns the lowest header bottom per page.
        private List<int> FindHeaderBottoms(SuperDoc DocSD, List<Dictionary<string, System.Drawing.Rectangle>> HeaderPositions)
        {
            // Holds one entry per page of RecoText: the largest header Bottom, or -1 when no
            // header was found, so callers can index it by page number.
            List<int> result = new List<int>();
            for (int p = 0; p < RecoText.Pages.Count; p++)
            {
                // Appends to the caller's list, so HeaderPositions grows by one entry per page as
                // a side effect.
                HeaderPositions.Add(FindHeaderPositions(DocSD, p));
                int HeaderBottom = -1;
                if (HeaderPositions[p].Count < 1)
                    Logger.Log("No table headers found");
                else
                {
                    foreach (String RegionName in HeaderPositions[p].Keys)
                    {
                        // Taking the maximum gives the lowest header edge on the page. Example:
                        // headers with Bottom 140 and 152 give 152.
                        HeaderBottom = Math.Max(HeaderBottom, HeaderPositions[p][RegionName].Bottom);
                        Logger.Log("Table header found for column " + RegionName);
                    }
                }
                Logger.Log("AdjustTableWithCandidateColumns: using HeaderBottom " + HeaderBottom + " on page " + p);
                result.Add(HeaderBottom);
            }
            return result;
        }

        /// <summary>
        /// Removes every candidate whose top lies at or above the header bottom of its page; on
        /// pages without headers the bottom is -1, so only boxes with a Top of -1 or less are
        /// removed.
        /// </summary>
        private void RemoveCandidatesAboveHeader(SuperDoc DocSD, List<List<IRecoItem>> Candidates, List<Dictionary<string, System.Drawing.Rectangle>> HeaderPositions)
        {
            List<int> HeaderBottom = FindHeaderBottoms(DocSD, HeaderPositions);
            for (int i = 0; i < cpTable.SearchFields.Count; i++)
            {
                for (int j = Candidates[i].Count - 1; j >= 0; j--)
                {
                    IRecoItem Item = Candidates[i][j];
                    int p = Item.Page;
                    if (Item.BoundingBox.Top > HeaderBottom[p]) continue;
                    Candidates[i].RemoveAt(j);
                }
            }
        }

        /// <summary>
        /// Runs the check on the document held by this finder.
        /// </summary>
        public virtual void AdjustTableWithCandidateColumns(string KeyColumn, bool RemoveInvalidLinesAfterRebuild)
        {
            AdjustTableWithCandidateColumns(_SuperDoc, KeyColumn, RemoveInvalidLinesAfterRebuild);
        }
        /// <summary>
        /// Keeps the working table only if it passes three tests. The smallest distinct-line count
        /// among required columns must not exceed the row count. Every required column must hold
        /// the same number of values that are valid for its type. The first and last rows must have
        /// every required field filled. Otherwise the table is rebuilt from candidates and
        /// geometry.
        /// </summary>
        internal virtual void AdjustTableWithCandidateColumns(SuperDoc DocSD, string KeyColumn, bool RemoveInvalidLinesAfterRebuild)
        {
            // An empty table is left as it is; the later checks read Rows[0].
            if (Workingtable.Rows.Count == 0)
                return;
            List<Dictionary<string, System.Drawing.Rectangle>> HeaderPositions = GetHeaderPositions(DocSD);
            Logger.Log("Restart table search only using geometrical patterns");
            List<List<IRecoItem>> Candidates = GetCandidates(HeaderPositions);
            // GetCandidates only applies the strip under each column's own header; this step also
            // removes everything at or above the lowest header on each page.
            RemoveCandidatesAboveHeader(DocSD, Candidates, HeaderPositions);
            var maxLines = 0;
            // Starts far above any row count so the first required column sets it; if no required
            // column has candidates it stays 1000000, and the row-count check fails for any
            // smaller table.
            var minReqLines = 1000000;

            for (int i = 0; i < cpTable.SearchFields.Count; i++)
            {
                RegionDefinition rd = cpTable.SearchFields[i];
                if (Candidates[i] == null)
                    continue;
                // For each sheet, the area of this column built from the table's fields, seeded by
                // the first field on that sheet.
                Dictionary<int, System.Drawing.Rectangle> columnAreaPerSheet = new Dictionary<int, System.Drawing.Rectangle>();
                // Reset only when a sheet is first seen, so its value carries over from one
                // sheet's rows to the next.
                IRecoItem lastItemFound = null;
                foreach (Zendelor.DRID.Interop.IRow r in Workingtable.Rows)
                {
                    IField f = (IField)r.Regions[rd.Name];
                    // Rows without a placed, non-empty value do not shape the area.
                    if (f.BoundingBox.IsEmpty)
                        continue;
                    if (String.IsNullOrEmpty(f.Value.Text))
                        continue;
                    System.Drawing.Rectangle cbr = ConvertTo.Rectangle(f.BoundingBox);
                    // First row on this sheet: look for a candidate with exactly the same box. A
                    // match seeds the area with that box; no match stores an empty rectangle and
                    // clears lastItemFound, so the following rows skip at the null check while it
                    // stays null.
                    if (!columnAreaPerSheet.Keys.Contains(r.SheetIndex))
                    {
                        Boolean found = false;
                        IRecoItem l = null;
                        for (int k = 0; k < Candidates[i].Count; k++)
                        {
                            l = Candidates[i][k];
                            if (l.BoundingBox != cbr)
                                continue;
                            columnAreaPerSheet.Add(r.SheetIndex, cbr);
                            found = true;
                            break;
                        }
                        if (found)
                            lastItemFound = l;
                        else
                        {
                            columnAreaPerSheet.Add(r.SheetIndex, new System.Drawing.Rectangle());
                            lastItemFound = null;
                        }
                    }
                    if (columnAreaPerSheet.Count == 0)
                        continue;
                    if (lastItemFound == null)
                        continue;
                    // A field already inside the area adds nothing; the seeding row always stops
                    // here, because its box equals the area.
                    if (columnAreaPerSheet[r.SheetIndex].Contains(cbr))
                        continue;
                    // A field that encloses the current area replaces it, and the candidate check
                    // below still runs.
                    if (cbr.Contains(columnAreaPerSheet[r.SheetIndex]))
                        columnAreaPerSheet[r.SheetIndex] = cbr;
                    Boolean found2 = false;
                    IRecoItem l2 = null;
                    // Looks for a candidate with exactly this field's box, as in the seeding step.
                    for (int k = 0; k < Candidates[i].Count; k++)
                    {
                        l2 = Candidates[i][k];
                        if (l2.BoundingBox != cbr)
                            continue;
                        found2 = true;
                        break;
                    }
                    if (!found2)
                        l2 = null;
                    // Both items are candidates, and the one with more weight keeps the area. The
                    // better or equal MatchQuality earns a point, and each IsSegmentStart or
                    // IsSegmentEnd flag earns one; ties keep the old item. Example: old quality 80
                    // with a start flag scores 1, new quality 90 with start and end scores 3, so
                    // the new box becomes the area.
                    if ((l2 != null) && (lastItemFound != null))
                    {
                        int weightOld = 0;
                        int weightNew = 0;
                        if (lastItemFound.MatchQuality >= l2.MatchQuality)
                            weightOld++;
                        else
                            weightNew++;
                        if (lastItemFound.IsSegmentStart)
                            weightOld++;
                        if (lastItemFound.IsSegmentEnd)
                            weightOld++;
                        if (l2.IsSegmentStart)
                            weightNew++;
                        if (l2.IsSegmentEnd)
                            weightNew++;
                        if (weightNew <= weightOld)
                            continue;
                        lastItemFound = l2;
                        columnAreaPerSheet[r.SheetIndex] = lastItemFound.BoundingBox;
                        continue;
                    }
                    // A field with no matching candidate widens the area to cover both boxes.
                    columnAreaPerSheet[r.SheetIndex] = Rectangle.Union(columnAreaPerSheet[r.SheetIndex], cbr);
                }
                // clear candidates, if no candidates were found:
                if (columnAreaPerSheet.Count == 0)
                    Candidates[i].Clear();

                // Complete boxes for each column to full height, so that big distances
                // between unmatched rows will still be check successfully
                int[] sheetKeys = columnAreaPerSheet.Keys.ToArray();
                foreach (int k in sheetKeys)
                {
                    System.Drawing.Rectangle r = columnAreaPerSheet[k];
                    r = new Rectangle(r.Left, 0, r.Width, 100000);
                    columnAreaPerSheet[k] = r;
                }
                // Columns without candidates and optional columns do not take part in the line
                // count.
                if (Candidates[i].Count == 0)
                    continue;
                // Evaluation: If found candidates in Column do not match row count, count the matched lines
                if (!this.cpTable.SearchFields[i].Required)
                    continue;
                int count = 0;
                int lastLine = -1;
                foreach (IRecoItem rc in Candidates[i])
                {
                    if (rc.Line == lastLine)
                        continue;
                    lastLine = rc.Line;
                    count++;
                }
                maxLines = Math.Max(maxLines, count);
                // Ends as the smallest line count among required columns that have candidates.
                minReqLines = Math.Min(minReqLines, count);
            }

            // Example: 12 rows and required columns with 10 and 14 lines give 10 <= 12, so the
            // check passes.
            bool success = minReqLines <= Workingtable.Rows.Count;
            if (!success)
                Logger.Log("Table contains " + Workingtable.Rows.Count + " rows, but only " + minReqLines + " required candidates are available for one column. -> Rebuild will be initiated!");
            // Additional evaluation: Count values for each required column
            // It should be possible that we can find a value for each found line
            // If not, we should search for another table
            if (success)
            {
                // One counter per required field name; Add throws on a repeated key, so required
                // names must be distinct.
                Dictionary<string, int> foundValues = new Dictionary<string, int>();
                for (int i = 0; i < this.cpTable.SearchFields.Count; i++)
                    if (this.cpTable.SearchFields[i].Required)
                        foundValues.Add(this.cpTable.SearchFields[i].Name, 0);
                int minCount = 100000;
                int maxCount = 0;
                for (int i = 0; i < foundValues.Keys.Count; i++)
                {
                    string regionName = foundValues.Keys.ElementAt(i);
                    // The definition is read for its RegionType, which picks the validity test
                    // below.
                    RegionDefinition rd = cpTable.Name2SearchField[regionName];
                    for (int j = 0; j < Workingtable.Rows.Count; j++)
                    {
                        Zendelor.DRID.Interop.IRow row = Workingtable.Rows[j];
                        IField field = (IField)row.Regions[regionName];
                        String value = field.Value.Text;
                        // Counts the rows whose text is valid for the field type; types not listed
                        // count nothing, so their total stays 0.
                        switch (rd.RegionType)
                        {
                            case CRegionType.Amount:
                                if (Matching.Amount(value))
                                    foundValues[regionName]++;
                                break;
                            case CRegionType.Quantity:
                                double unused;
                                // Quantities must parse with NumberStyles.Any in the invariant
                                // culture, where '.' is the decimal separator.
                                if (Double.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out unused))
                                    foundValues[regionName]++;
                                break;
                            case CRegionType.DBLookup:
                                // Wraps the text in a @field object, which is the form
                                // Matching.Value takes together with the definition.
                                @field f = new @field();
                                f.value = value;
                                if (Matching.Value(f, rd, 1.0))
                                    foundValues[regionName]++;
                                break;
                            default:
                                // no equality check yet for this type of field
                                break;
                        }
                    }
                    minCount = Math.Min(minCount, foundValues[regionName]);
                    maxCount = Math.Max(maxCount, foundValues[regionName]);
                }
                // Example: two required Amount columns with 5 and 4 valid rows give min 4 and max
                // 5, so the check fails. A required field of an unlisted type counts 0 and fails
                // next to any column with valid values. With no required fields, min stays 100000
                // and max stays 0, which also fails.
                success = minCount == maxCount;
                if (!success)
                    Logger.Log("Some table rows contain only " + minCount + " required values, but others contain " + maxCount + " -> Rebuild will be initiated!");
            }
            // Additional evaluation: Compare first and last entry with required fields in iTable -> when these are correct, the if will pass correctly
            if (success)
            {
                // Every required field of the first row needs a box, non-empty text and a text
                // other than "@".
                Zendelor.DRID.Interop.IRow fR = Workingtable.Rows[0];
                for (int i = 0; i < this.cpTable.SearchFields.Count; i++)
                {
                    if (!this.cpTable.SearchFields[i].Required)
                        continue;
                    IField field = (IField)fR.Regions[this.cpTable.SearchFields[i].Name];
                    // The non-short-circuit | evaluates all three conditions before deciding.
                    if (field.BoundingBox.IsEmpty | String.IsNullOrEmpty(field.Value.Text) | (field.Value.Text == "@"))
                        success = false;
                }
            }
            if (success)
            {
                // Same test for the last row.
                Zendelor.DRID.Interop.IRow fR = Workingtable.Rows[Workingtable.Rows.Count - 1];
                for (int i = 0; i < this.cpTable.SearchFields.Count; i++)
                {
                    if (!this.cpTable.SearchFields[i].Required)
                        continue;
                    IField field = (IField)fR.Regions[this.cpTable.SearchFields[i].Name];
                    if (field.BoundingBox.IsEmpty | String.IsNullOrEmpty(field.Value.Text) | (field.Value.Text == "@"))
                        success = false;
                }
            }
            if (success)
                return;

            // At least one check failed: rebuild from the already filtered candidates and the
            // header positions.
            ProcessTableOnlyByColumnDefinitionsAndGeometry(KeyColumn, Candidates, HeaderPositions);

            if (RemoveInvalidLinesAfterRebuild)
            {
                // The row count is logged before and after the removal, so its effect shows in the
                // log.
                Logger.Log("Removing invalid lines from table");
                Logger.Log("Starting with " + Workingtable.Rows.Count);
                RemoveInvalidLinesFromTable(1);
                Logger.Log("Table contains " + Workingtable.Rows.Count + " rows after removal of invalid lines");
            }
        }

        /// <summary>
        /// Rebuilds directly, without the checks, on the document held by this finder.
        /// </summary>
        public void ProcessTableOnlyByColumnDefinitionsAndGeometry(string KeyColumn)
        {
            ProcessTableOnlyByColumnDefinitionsAndGeometry(_SuperDoc, KeyColumn);
        }
        internal void ProcessTableOnlyByColumnDefinitionsAndGeometry(SuperDoc DocSD, string KeyColumn)
        {
            List<Dictionary<string, System.Drawing.Rectangle>> HeaderPositions = GetHeaderPositions(DocSD);
            // Unlike AdjustTableWithCandidateColumns, this path does not remove candidates at or
            // above the header bottom; only the per-column strip filter in GetCandidates applies.
            List<List<IRecoItem>> Candidates = GetCandidates(HeaderPositions);
            ProcessTableOnlyByColumnDefinitionsAndGeometry(KeyColumn, Candidates, HeaderPositions);
        }

        /// <summary>
        /// Keeps only the items of those column sets that are as large as the largest set or larger than the average set.
        /// With at most one column set the unfiltered items are kept.
        /// </summary>
        protected List<IRecoItem> GetFilteredColumn(List<IRecoItem> Unfiltered, List<HashSet<IRecoItem>> Columns, List<List<IRecoItem>> CandidateColumns)
        {
            if (Columns.Count <= 1)
            {
                // GetRange makes a separate list, so later changes to CandidateColumns do not
                // alter the returned list.
                CandidateColumns.Add(Unfiltered.GetRange(0, Unfiltered.Count));
                return Unfiltered;
            }
            // Search for the largest column and the average column size
            int maxSize = 0;
            // Integer average of the set sizes, truncated towards zero.
            int avgSize = 0;
            foreach (HashSet<IRecoItem> ll in Columns)
            {
                avgSize += ll.Count;
                if (ll.Count <= maxSize)
                    continue;
                maxSize = ll.Count;
            }
            if (Columns.Count > 0)
                avgSize /= Columns.Count;
            // Every set is empty; CandidateColumns is left untouched in this case.
            if (maxSize == 0)
                return Unfiltered;
            List<IRecoItem> Columns2 = new List<IRecoItem>();
            for (int k = 0; k < Columns.Count; k++)
            {
                HashSet<IRecoItem> ll = Columns[k];
                // Example: sizes 10, 8 and 3 give an average of 7, so the sets of 10 and 8 are
                // kept. Sizes 10, 6 and 2 give an average of 6, so only the set of 10 is kept,
                // because 6 is not above average.
                if ((ll.Count < maxSize) && (ll.Count <= avgSize))
                {
                    // Skip columns that are smaller than the largest one and not above average
                    continue;
                }
                // here we found a column that should be further processed and added to the resulting table, because it matched many of the lines
                foreach (IRecoItem ri in ll)
                {
                    // Items of the kept sets are concatenated; an item contained in two kept sets
                    // appears twice.
                    Columns2.Add(ri);
                }
            }
            // The caller's candidate list is replaced by this single merged column.
            CandidateColumns.Clear();
            CandidateColumns.Add(Columns2);
            return Columns2;
        }
        /// <summary>
        /// Joins the small column sets into the big column sets: a small set is added to a big set if the full-height area of one
        /// contains the other, or if their overlap is at least a quarter as wide as the narrower of the two areas.
        /// Small sets that could not be joined are appended to the big sets.
        /// </summary>
        private void JoinColumns(List<HashSet<IRecoItem>> BigColumns, List<HashSet<IRecoItem>> SmallColumns)
        {
            // Each set must hold at least one item, because ElementAt(0) reads the first one. Big
            // sets are walked from last to first, so a small set joins the highest-indexed big set
            // that accepts it.
            for (int l = BigColumns.Count - 1; l >= 0; l--)
            {
                // The area starts as a full-height strip at the first item's horizontal span and
                // is widened by union with every item box. Example: items spanning x 100–150 and
                // 120–190 give x 100–190.
                Rectangle columnArea = new Rectangle(BigColumns[l].ElementAt(0).BoundingBox.Left, 0, BigColumns[l].ElementAt(0).BoundingBox.Width, 100000);
                foreach (IRecoItem rl in BigColumns[l])
                {
                    columnArea = Rectangle.Union(columnArea, rl.BoundingBox);
                }
                // The big area is fixed before this loop, so small sets joined here do not widen
                // it for the remaining small sets in this pass.
                for (int k = SmallColumns.Count - 1; k >= 0; k--)
                {
                    IRecoItem firstItem = SmallColumns[k].ElementAt(0);
                    Rectangle columnArea2 = new Rectangle(firstItem.BoundingBox.Left, 0, firstItem.BoundingBox.Width, 100000);
                    foreach (IRecoItem rr in SmallColumns[k])
                    {
                        columnArea2 = Rectangle.Union(columnArea2, rr.BoundingBox);
                    }
                    // Containment in either direction joins the set; HashSet.Add ignores items
                    // that are already present.
                    if (columnArea.Contains(columnArea2))
                    {
                        foreach (IRecoItem ri in SmallColumns[k])
                            BigColumns[l].Add(ri);
                        // A joined small set leaves SmallColumns and is not offered to the
                        // lower-indexed big sets.
                        SmallColumns.RemoveAt(k);
                        continue;
                    } else if (columnArea2.Contains(columnArea))
                    {
                        foreach (IRecoItem ri in SmallColumns[k])
                            BigColumns[l].Add(ri);
                        SmallColumns.RemoveAt(k);
                        continue;
                    } else
                    {
                        Rectangle columnIntersect = Rectangle.Intersect(columnArea2, columnArea);
                        if (!columnIntersect.IsEmpty)
                        {
                            // Partial overlap joins when the overlap is at least a quarter of the
                            // narrower area, using integer division. Example: widths 80 and 120
                            // with an overlap of 20 give 80 / 4 = 20 <= 20, so the sets join; an
                            // overlap of 19 does not.
                            int min = Math.Min(columnArea2.Width, columnArea.Width);
                            if (min / 4 <= columnIntersect.Width)
                            {
                                foreach (IRecoItem ri in SmallColumns[k])
                                    BigColumns[l].Add(ri);
                                SmallColumns.RemoveAt(k);
                                continue;
                            }
                        }
                    }
                }
            }
            // Unjoined small sets become separate entries at the end of BigColumns; SmallColumns
            // still holds them afterwards.
            for (int k = 0; k < SmallColumns.Count; k++)
                BigColumns.Add(SmallColumns[k]);
        }

        #endregion
    }
}
