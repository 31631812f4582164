/*
 * Collects candidate values for each configured table column from the recognition text, builds one
 * line-grouped table per page from them, and copies accepted lines into the working table.
 * GetColumnCandidates returns a map from page index to column name to items. GetTablePage takes
 * one page's entry from that map, keeps only items inside a vertical band and, for trained
 * columns, a horizontal band, and groups them by line into an ItemTable.
 * AddFoundRowsToWorkingResult turns such a table into rows of Workingtable and drops rows that got
 * no usable field. GetAboveAndBelow fills AboveRegions and BelowRegions from the context
 * configuration, and GetTablePage reads those lists to set the band's top and bottom, so they have
 * to be filled first for those limits to apply.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Externals = DContextEngine.Externals;
using Context = BRAROZO.X4D.Context;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DCat.Interop;
using BRAROZO.X4D.SearchField2.Interface;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT;


namespace DContextEngine.Finders
{
    /// <summary>
    /// This class implements the so called TableFinder,
    /// which is the main code piece of DContextEngine, implementing the tabulated information
    /// extraction aspects of DContextEngine
    /// </summary>
    public partial class TableFinder : ITableFinder
    {
        /// <summary>
        /// Builds the candidate lists in three passes. The first pass extracts values per region
        /// for lookup, regex and SF2 columns and records which plain typed columns (amount, date,
        /// quantity, percent rate) are present. The second pass runs one shared extractor per
        /// recorded type. The third pass copies the shared results into every region of that type.
        /// </summary>
        protected Dictionary<int, Dictionary<string, RecoItems>> GetColumnCandidates()
        {
            var ColumnCandidates = new Dictionary<int, Dictionary<string, RecoItems>>();
            // Every page gets an entry before any items are stored, because items are later filed
            // under their own Page value; an item whose page is outside 0..Pages.Count-1 would
            // make the dictionary lookup throw.
            for (int PageIndex = 0; PageIndex < RecoText.Pages.Count; PageIndex++)
                ColumnCandidates.Add(PageIndex, new Dictionary<string, RecoItems>());

            // find every column
            HashSet<CRegionType> ColumnTypes = new HashSet<CRegionType>();
            for (int RegionsIndex = 0; RegionsIndex < cpTable.SearchFields.Count; RegionsIndex++)
            {
                RegionDefinition aRegion = cpTable.SearchFields[RegionsIndex];
                CRegionType RegType = aRegion.RegionType;
                string RegionName = aRegion.Name;
                // initialize all lists
                for (int PageIndex = 0; PageIndex < RecoText.Pages.Count; PageIndex++)
                    ColumnCandidates[PageIndex].Add(RegionName, new RecoItems(RecoText));

                // Find candidates within recognition text for the column data. Numeric data has to be treated
                // special, because there the Hocrizontal line number is not accurate. The column items should be
                // searched for Recoogntion text, not on text in base text lines
                RecoItems Column = null;


                // When the search field configuration covers this region, typed regions are
                // redirected to SF2 variants, so their values come from the SearchField result and
                // not from the generic extractors. For example, a Date region becomes SF2Date and
                // an Amount region becomes SF2Number. The third pass repeats the same mapping so
                // that the two passes treat the region alike.
                if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched(Externals.CIDRegionTemplate(RegionName)))
                {
                    // found in CIDContext configuration
                    switch (RegType)
                    {
                        case CRegionType.Date:
                            RegType = CRegionType.SF2Date;
                            break;
                        case CRegionType.Amount:
                        case CRegionType.Quantity:
                        case CRegionType.Percentrate:
                            RegType = CRegionType.SF2Number;
                            break;
                        case CRegionType.SFLookupByRE:
                            RegType = CRegionType.SF2;
                            break;
                    }
                }
                // Amount, Date, Quantity and Percentrate reach their case here only if the mapping
                // above did not redirect them.
                switch (RegType)
                {
                    case CRegionType.Amount:
                    case CRegionType.Date:
                    case CRegionType.Quantity:
                    case CRegionType.Percentrate:
                        // in case of a typed columns (amount, date, quantity)
                        // stores a datatype hint for the column
                        ColumnTypes.Add(RegType);
                        // The typed region only records its type and skips the per-region result
                        // handling below. Its per-page lists, already created above, are filled in
                        // the third pass.
                        continue;
                    case CRegionType.DBLookup:
                        Logger.Log("Searching values for column "
                                + aRegion.Name + " with Context SF2 Column mode for " + aRegion.Tabelle + "." + aRegion.KeyColumn);
                        Column =
                            new Finders.DBValues(
                                RecoText,
                                -1,
                                -1,
                                aRegion.Tabelle,
                                aRegion.ValueColumn,
                                aRegion.KeyColumns,
                                aRegion.CheckColumns,
                        Target);
                        break;
                    case CRegionType.Formatted:
                        Logger.Log("Searching values for column "
                                + aRegion.Name + " with Context SF2 RegExp " + aRegion.RegExp);
                        Column = new RecoItems(
                              RecoText,
                              -1, -1,
                              aRegion.RegExp,
                              aRegion.IgnoreLeft,
                              aRegion.IgnoreRight,
                              aRegion.ClassifierPrefix,
                              false);
                        break;
                    case CRegionType.SF2:
                    case CRegionType.SF2Number:
                    case CRegionType.SF2Date:
                        Logger.Log("Searching values for column " + aRegion.Name + " with SF2");

                        // Alternatives are filtered only against the alternative kept just before
                        // them, so duplicate removal depends on the order in which the result
                        // lists them.
                        SearchResult sr = BRAROZO.X4D.Context.Internal.SearchField.Result(_SuperDoc, Target, RegionName);
                        Column = new RecoItems(RecoText);
                        int prevSheetIndex = -1;
                        int prevLine = -1;
                        int prevCharIndex = -1;
                        int prevRawLength = -1;
                        SimpleMatch prevAlt = null;
                        IRecoItem prevItem = null;
                        double prevDeveation = 9999;
                        if (sr != null)
                            foreach (SimpleMatch alt in sr.Alternatives)
                            {
                                // The duplicate and containment checks apply only when the
                                // alternative lies on the same sheet as the previous one. The
                                // first alternative always passes, because prevSheetIndex starts
                                // at -1.
                                if (alt.SheetIndex == prevSheetIndex)
                                {
                                    // The same line, start character and raw length with a
                                    // deviation that is not lower counts as a duplicate. A copy
                                    // with a lower deviation is added as well, and the earlier
                                    // item stays in the column.
                                    if (alt.FreetextLineIndex == prevLine
                                            && alt.CharIndex == prevCharIndex
                                            && alt.RawText.Length == prevRawLength
                                            && alt.Deviation >= prevDeveation)
                                        // likely to be a duplication
                                        continue;
                                    // For two hits on the same common line, a box nested inside
                                    // the previous one is dropped. If the new box encloses the
                                    // previous one, the previous item is removed, but only when it
                                    // still carries the previous alternative's value.
                                    if (prevAlt != null)
                                        if (alt.CommonLineIndex == prevAlt.CommonLineIndex)
                                        {
                                            // same recognition line in different base text lines
                                            if (prevAlt.BoundingBox.Contains(alt.BoundingBox))
                                                // new alternative is contained in old one
                                                continue;
                                            else if (alt.BoundingBox.Contains(prevAlt.BoundingBox))
                                            {
                                                // old alternative is contained in new one
                                                if (prevItem != null)
                                                    if (prevItem.Value == prevAlt.Value)
                                                        Column.Remove(prevItem);
                                            }
                                        }
                                }
                                // These values are updated only for alternatives that are kept,
                                // because the continue statements above leave them unchanged. Any
                                // later alternative is therefore compared with the last kept one.
                                prevSheetIndex = alt.SheetIndex;
                                prevLine = alt.FreetextLineIndex;
                                prevCharIndex = alt.CharIndex;
                                prevRawLength = alt.RawText.Length;
                                prevDeveation = alt.Deviation;

                                // Add as recognition item
                                int Index = 0;
                                // The index is shifted down by one and clamped at zero. For
                                // example, alt.Index 3 gives 2, while 1 and 0 both give 0.
                                Index = alt.Index - 1; // match #1 is full match, group 0; can ignore it. Alternatives are stored with suffix 1
                                Index = Math.Max(0, Index);
                                int Line = alt.CommonLineIndex;
                                IRecoItem item = new RecoItemClass(
                                        alt.Value,
                                        alt.Value,
                                        alt.RawText,
                                        alt.SheetIndex,
                                        Line,
                                        Index,
                                        alt.StartsAtSegment,
                                        alt.EndsAtSegment,
                                        alt.BoundingBox,
                                        alt.RowId,
                                        alt.Deviation); // distance between recognition results and typed result
                                Column.Add(item);
                                prevItem = item;
                                prevAlt = alt;
                            }
                        // Only SF2Number columns have their values reformatted with the region's
                        // type handler. SF2 and SF2Date values are kept as returned.
                        if (RegType == CRegionType.SF2Number)
                            FormatNumbers(Column, aRegion.TypeHandler);
                        break;
                    // Builds one alternation regex from every non-empty key in the mapping table,
                    // with each branch named by its row number. For example, keys "AB" in row 1,
                    // empty in row 2 and "CD" in row 3 give "(?<1>AB)|(?<3>CD)" after trimming.
                    // Keys are inserted as they are, so any regex syntax in a key takes effect.
                    case CRegionType.SFLookupByRE:
                        string tableName = aRegion.Tabelle;
                        // Get all rows of special mapping table
                        var rowCount = CatDB4Context.RowCount(tableName);
                        // Transform key column value into regex template for search in recognition text
                        string lookupRegex = "";
                        for (var row = 1; row <= rowCount; row++)
                        {
                            var key = CatDB4Context.Select(tableName, aRegion.KeyColumn, row);
                            if (key.Length == 0) continue;
                            var subRegex = "(?<" + row + ">" + key + ")|";
                            lookupRegex += subRegex;
                        }
                        // If every key is empty, the case ends with Column still null, and the
                        // region is logged and skipped below.
                        if (lookupRegex.Length == 0) break;
                        // remove last "|"
                        lookupRegex = lookupRegex.Trim('|');
                        Column = new RecoItems(RecoText, -1, -1, lookupRegex, false, false, ContextGlobals.gClassifierPrefix, false);
                        // Map the found key values to their real column values from mapping table
                        foreach (RecoItemClass item in Column)
                        {
                            var foundHit = item.Value;
                            // Each hit's text is looked up again as a key, and the value column of
                            // the first matching row replaces it. If no row matches, the item
                            // keeps the key text as its value.
                            var foundRows = CatDB4Context.Match(tableName, aRegion.KeyColumn, foundHit, 1);
                            if (foundRows.Length == 0) continue;
                            var itemValue = CatDB4Context.Select(tableName, aRegion.ValueColumn, foundRows[0]);
                            item.Value = itemValue;
                        }
                        break;
                }
                // A region with no result list contributes no items, so its per-page lists stay
                // empty.
                if (Column == null)
                {
                    Logger.Log("Region " + RegionName + " has no result list, region skipped!");
                    Column = new RecoItems(RecoText);
                }
                else
                {
                    // Each item is filed under its own page and the region's name, so one column's
                    // hits can spread over several pages.
                    Column.AdjustLineNumbers(-1);
                    foreach (IRecoItem item in Column)
                    {
                        Logger.Log("Found " + item.Value + " on page " + item.Page + " at line "
                                        + item.Line + " Index " + item.Index);
                        Dictionary<string, RecoItems> pageCandidates = ColumnCandidates[item.Page];
                        pageCandidates[RegionName].Add(item);
                    }
                }
            }

            // These shared results stay null when no region of the matching type was recorded in
            // the first pass. The third pass then skips such regions.
            Amounts amounts = null;
            Dates dates = null;
            Amounts percentrates = null;
            Amounts quantities = null;

            // generate numbers/ dates in order to pick the column items from it
            foreach (CRegionType RegType in ColumnTypes)
            {
                switch (RegType)
                {
                    case CRegionType.Amount:
                        Logger.Log("Searching values for amount column");
                        amounts = new Amounts(RecoText, -1, -1, RegBase.Currencies, Finders.Amounts.NumberKind.RealAmounts, true);
                        foreach (IRecoItem item in amounts)
                            Logger.Log("Found " + item.Value + " on page " + item.Page + " at line "
                                            + item.Line + " Index " + item.Index);
                        break;
                    case CRegionType.Date:
                        Logger.Log("Searching values for date column");
                        // The date expression is reinitialized before every Dates extraction.
                        RegBase.ReInitializeDateRE();
                        dates = new Dates(RecoText, -1, -1, Target, RegBase.MonthMapping);
                        foreach (IRecoItem item in dates)
                            Logger.Log("Found " + item.Value + " at line " + item.Line + " Index " + item.Index);
                        break;
                    case CRegionType.DBLookup:
                        // Because of its syntactic nature this type of column is handled special.
                        // It is realized as a kind of Regexp, but with different scoring
                        // strategy. In this case, each substring in each line is taken as matching,
                        // if no context check suppresses the match!
                        // Because of the same reason the actual generated list is stored directly to
                        // the SearchField Region.
                        // Therefore no additional analysis on common fields is needed.
                        break;
                    case CRegionType.Percentrate:
                        Logger.Log("Searching values for percentrate column");
                        percentrates = new Amounts(RecoText, -1, -1, 
                            new HashSet<String>() {"%"},
                            Finders.Amounts.NumberKind.PercentRates,
                            true);
                        // The loop runs backwards so that Remove(i) does not shift items that are
                        // still to be checked. Values above 100 are dropped; for example 150 is
                        // removed and 19.5 is kept. Values are parsed with the invariant culture,
                        // and a value that does not parse throws.
                        for (int i = percentrates.Count - 1; i >= 0; i--)
                        {
                            IRecoItem item = percentrates[i];
                            double dItem = Convert.ToDouble(item.Value, System.Globalization.CultureInfo.InvariantCulture);
                            if (dItem > 100) percentrates.Remove(i);
                            else Logger.Log("Found " + item.Value + " on page " + item.Page + " at line "
                                            + item.Line + " Index " + item.Index);
                        }
                        break;
                    case CRegionType.Quantity:
                        Logger.Log("Searching values for numeric column");
                        quantities = new Amounts(
                                RecoText, -1, -1, RegBase.QuantityUnits, Finders.Amounts.NumberKind.Other, true);
                        foreach (IRecoItem item in quantities)
                            Logger.Log("Found " + item.Value + " on page " + item.Page + " at line "
                                            + item.Line + " Index " + item.Index);
                        break;
                }

            }

            // merge the columns to the numeric/date fileds
            for (int RegionsIndex = 0; RegionsIndex < cpTable.SearchFields.Count; RegionsIndex++)
            {
                // The type is read again and mapped exactly as in the first pass. As a result,
                // regions redirected to SF2 find no shared column here and are skipped.
                CRegionType RegType = cpTable.SearchFields[RegionsIndex].RegionType;
                string RegionName = cpTable.SearchFields[RegionsIndex].Name;

                if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched(Externals.CIDRegionTemplate(RegionName)))
                {
                    // found in CIDContext configuration
                    switch (RegType)
                    {
                        case CRegionType.Date:
                            RegType = CRegionType.SF2Date;
                            break;
                        case CRegionType.Amount:
                        case CRegionType.Quantity:
                        case CRegionType.Percentrate:
                            RegType = CRegionType.SF2Number;
                            break;
                        case CRegionType.SFLookupByRE:
                            RegType = CRegionType.SF2;
                            break;
                    }
                }
                RegionDefinition Region = cpTable.SearchFields[RegionsIndex];
                RecoItems commonColumn = null;
                switch (RegType)
                {
                    case CRegionType.Amount:
                        commonColumn = amounts;
                        break;
                    case CRegionType.Date:
                        commonColumn = dates;
                        break;
                    case CRegionType.DBLookup:
                        // no handling necessary
                        break;
                    case CRegionType.Percentrate:
                        commonColumn = percentrates;
                        break;
                    case CRegionType.Quantity:
                        commonColumn = quantities;
                        break;
                }
                // Regions of SF2, Formatted, lookup or DBLookup type, and typed regions whose
                // extractor found nothing, skip the merge.
                if (commonColumn == null) continue;

                int RecoCounter = -1;
                int LineCounter = -1;
                Rectangle BoundingBox = Rectangle.Empty;
                // A hit is skipped when it has the same page, line and bounding box as the
                // previous kept hit. A second match at the same spot from the shared extractor is
                // therefore not added twice.
                foreach (RecoItemClass item in commonColumn)
                {
                    if (RecoCounter == item.Page
                            && LineCounter == item.Line
                            && item.BoundingBox.Equals(BoundingBox))
                        continue;
                    ColumnCandidates[item.Page][Region.Name].Add(item);
                    RecoCounter = item.Page;
                    LineCounter = item.Line;
                    BoundingBox = item.BoundingBox;
                }
            }
            return ColumnCandidates;
        }

        /// <summary>
        /// Builds one page's table. It sets a vertical band from header bottoms and the Above/Below
        /// regions, narrows trained columns to their stored horizontal band, merges all columns,
        /// keeps the items of PageNum inside the band and groups them by line. A column name with
        /// no entry in ColumnPageCandidates makes the lookup below throw.
        /// </summary>
        private ItemTable GetTablePage(int PageNum, Dictionary<string, RecoItems> ColumnPageCandidates, SuperDoc DocSD, bool TryHeaders)
        {
            try // to avoid in trouble, when a column result is missing (due to CatTable field definitions)
            {
                HashSet<CRegionType> ColumnTypes;
                Dictionary<RegionDefinition, RecoItems> ColumnToMerge;
                RecoItems CompleteCol0;
                Dictionary<string, Rectangle> ColumnHeaderPositions;
                ColumnTypes = new HashSet<CRegionType>();
                ColumnToMerge = new Dictionary<RegionDefinition, RecoItems>();
                CompleteCol0 = new RecoItems(RecoText);
                ColumnHeaderPositions = new Dictionary<string, Rectangle>();
                // Headers are searched only when TryHeaders is set. Otherwise the map stays empty
                // and the band starts without an upper limit.
                if (TryHeaders) ColumnHeaderPositions = FindHeaderPositions(DocSD, PageNum);
                // A top of -1 means no upper limit, and the bottom starts at the page height, so
                // without any limits every item on the page passes the band filter.
                int TableTop = -1;
                int TableBottom = RecoText.Pages[PageNum].Height;
                if (ColumnHeaderPositions.Count() < 1)
                    Logger.Log("No table headers found");
                else
                {
                    foreach (string RegionName in ColumnHeaderPositions.Keys)
                    {
                        // The table starts below the lowest header. For example, header bottoms at
                        // 400 and 420 give a top of 420.
                        TableTop = Math.Max(TableTop, ColumnHeaderPositions[RegionName].Bottom);
                        Logger.Log("Table header found for column " + RegionName);
                    }
                }

                // find the TableTop/Bottom
                foreach (string RegionName in AboveRegions)
                {
                    Zendelor.DRID.Interop.IRegion region = Target.Regions[RegionName];
                    Zendelor.DRID.Interop.IField HighestElement = null;
                    switch (region.RegionType)
                    {
                        case ERegionType.ERT_Field:
                            HighestElement = (Zendelor.DRID.Interop.IField)Target.Regions[RegionName];
                            break;
                        case ERegionType.ERT_Table:
                            // For a table region, rows are scanned from the last one backwards.
                            // The first row on this page is used, which is the last such row, and
                            // among its non-empty subregions the one whose bottom is lowest is
                            // taken.
                            Zendelor.DRID.Interop.ITable t = (Zendelor.DRID.Interop.ITable)region;
                            // Inside the switch, continue moves on to the next above-region in the
                            // outer loop, so an empty table is ignored.
                            if (t.Rows.Count == 0) continue;
                            for (int i = t.Rows.Count - 1; i >= 0; i--)
                            {
                                Zendelor.DRID.Interop.IRow row = t.Rows[i];
                                if (row.SheetIndex != PageNum) continue;
                                foreach (Zendelor.DRID.Interop.IRegion subsubRegion in row.Regions)
                                {
                                    if (subsubRegion.BoundingBox.IsEmpty) continue;
                                    if (HighestElement == null) HighestElement = (Zendelor.DRID.Interop.IField)subsubRegion;
                                    if (HighestElement.BoundingBox.Bottom < subsubRegion.BoundingBox.Bottom) HighestElement = (Zendelor.DRID.Interop.IField)subsubRegion;
                                }
                                break;
                            }
                            break;
                    }
                    if (HighestElement == null) continue;
                    if (HighestElement.BoundingBox.IsEmpty) continue;
                    else if (HighestElement.SheetIndex < PageNum) continue;
                    TableTop = Math.Max(TableTop, HighestElement.BoundingBox.Bottom);
                    // An above-element on a later page means the table cannot start on this page.
                    // The top becomes the page height, which rejects every item that starts above
                    // the bottom edge, and the remaining above-regions are not examined.
                    if (HighestElement.SheetIndex > PageNum)
                    {
                        TableTop = RecoText.Pages[PageNum].Height;
                        break;
                    }
                }
                foreach (string RegionName in BelowRegions)
                {
                    Zendelor.DRID.Interop.IRegion region = Target.Regions[RegionName];
                    Zendelor.DRID.Interop.IField LowestElement = null;
                    switch (region.RegionType)
                    {
                        case ERegionType.ERT_Field:
                            LowestElement = (Zendelor.DRID.Interop.IField)Target.Regions[RegionName];
                            break;
                        case ERegionType.ERT_Table:
                            Zendelor.DRID.Interop.ITable t = (Zendelor.DRID.Interop.ITable)region;
                            if (t.Rows.Count == 0) continue;
                            // For a table region, rows are scanned forwards. The first row on this
                            // page is used, and among its subregions the one with the smallest top
                            // is taken, which is the highest element below the table.
                            for (int i = 0; i < t.Rows.Count; i++)
                            {
                                Zendelor.DRID.Interop.IRow row = t.Rows[i];
                                if (row.SheetIndex != PageNum) continue;
                                foreach (Zendelor.DRID.Interop.IRegion subsubRegion in row.Regions)
                                {
                                    if (subsubRegion.BoundingBox.IsEmpty) continue;
                                    if (LowestElement == null) LowestElement = (Zendelor.DRID.Interop.IField)subsubRegion;
                                    if (LowestElement.BoundingBox.Top > subsubRegion.BoundingBox.Top) LowestElement = (Zendelor.DRID.Interop.IField)subsubRegion;
                                }
                                break;
                            }
                            break;
                    }
                    if (LowestElement == null) continue;
                    if (LowestElement.BoundingBox.IsEmpty) continue;
                    else if (LowestElement.SheetIndex > PageNum) continue;
                    TableBottom = Math.Min(TableBottom, LowestElement.BoundingBox.Top);
                    // A below-element on an earlier page sets the bottom to -1. Every item with
                    // non-negative coordinates then fails the bottom test, and later Min calls
                    // cannot raise the bottom again.
                    if (LowestElement.SheetIndex < PageNum) TableBottom = -1;
                }

                // find every column
                for (int RegionsIndex = 0; RegionsIndex < cpTable.SearchFields.Count; RegionsIndex++)
                {
                    RegionDefinition aRegion = cpTable.SearchFields[RegionsIndex];
                    CRegionType RegType = aRegion.RegionType;
                    string RegionName = aRegion.Name;
                    Rectangle ColumnHeader = new Rectangle();
                    RecoItems Column = ColumnPageCandidates[RegionName];
                    
                    // check training information, if for this configuration already trained positions are known
                    if (!Training.IsFieldTrained(aRegion.Name, Training.GetTrainingId(DocSD, Target), false))
                        if (ColumnHeaderPositions.ContainsKey(cpTable.SearchFields[RegionsIndex].Name))
                            ColumnHeader = ColumnHeaderPositions[cpTable.SearchFields[RegionsIndex].Name];
                    
                    // if from headers/ KB training not available
                    if (cpTable.SearchFields[RegionsIndex].IsTrained)
                        if (string.IsNullOrEmpty(cpTable.SearchFields[RegionsIndex].GeoBase))
                        {
                            RecoItems Column0 = new RecoItems(RecoText);
                            // The stored position is scaled from 300 dpi to the X resolution of
                            // page 0, using that page for every page. Multiplication happens
                            // before integer division; for example, a Left of 600 on a 200 dpi
                            // page gives 600*200/300 = 400.
                            int Left = cpTable.SearchFields[RegionsIndex].GeoAbsolute.Left * RecoText.Pages[0].ResolutionX / 300;
                            int Width = cpTable.SearchFields[RegionsIndex].GeoAbsolute.Width * RecoText.Pages[0].ResolutionX / 300;
                            Rectangle bounds = new Rectangle(Left, 0, Width, int.MaxValue);
                            for (int i = 0; i < Column.Count; i++)
                            {
                                IRecoItem itemCand = Column[i];
                                if (bounds.IntersectsWith(itemCand.BoundingBox)) Column0.Add(itemCand);
                                else Logger.Log("Remove value " + itemCand.Value + " of line " + itemCand.Line + " as candidate of " + cpTable.SearchFields[RegionsIndex].Name + " because it does not match the trained column!");
                            }
                            Column = Column0;
                        }

                    ColumnToMerge[aRegion] = Column;
                    Logger.Log("Searching values for column " + aRegion.Name);
                    // The column is tagged with its region name and its header rectangle, which is
                    // empty when no header applies, before it is merged into the combined list.
                    Column.AddUser(aRegion.Name, ColumnHeader);
                    CompleteCol0.Merge(Column);
                }

                CompleteCol0.AdjustLineNumbers(PageNum);
                // Sorting by position before grouping means each line's items are added in
                // position order.
                CompleteCol0.Sort(RecoItemClass.ComparePosition);

                for (int i = 0; i < CompleteCol0.Count; i++)
                {
                    IRecoItem item = CompleteCol0[i];
                    modDebug.log_debug3("GetTablePage", "Found Table Item =" + item.Value);
                }

                // group the columns by line
                ItemTable ColLines = new ItemTable();
                for (int CandidatesIndex = 0; CandidatesIndex < CompleteCol0.Count; CandidatesIndex++)
                {
                    IRecoItem item = CompleteCol0[CandidatesIndex];
                    // Only items on this page that lie fully inside the band are kept. For
                    // example, with TableTop 420 an item whose Top is 410 is dropped.
                    if (item.Page != PageNum) continue;
                    if (item.Top < TableTop) continue;
                    if (item.Bottom > TableBottom) continue;
                    // Items are grouped by their Line value, and a line's group is created the
                    // first time one of its items appears.
                    if (!ColLines.ContainsKey(item.Line)) ColLines.Add(item.Line, new TableItems(RecoText));
                    ColLines[item.Line].Add(item);
                }
                // Init runs once, after every line has been filled.
                ColLines.Init();

                // Debug output only: each line's values are written in position order from a
                // sorted copy, so ColLines itself is not reordered.
                foreach (KeyValuePair<int, TableItems> colLine in ColLines)
                {
                    string logtext = "";
                    modDebug.log_debug3("GetTablePage", "Line No = " + colLine.Key);
                    var sortedValues = new List<RecoItemClass>(colLine.Value.Count);
                    foreach (RecoItemClass value in colLine.Value)
                    {
                        sortedValues.Add(value);
                    }
                    sortedValues.Sort(RecoItemClass.ComparePosition);
                    foreach (RecoItemClass value in sortedValues)
                    {
                        logtext = logtext + "\"" + value.Value + "\";";
                    }
                    modDebug.log_debug3("GetTablePage", logtext);
                }

                return ColLines;
            }
            catch (Exception ex)
            {
                string Msg = ex.Message;
                // The plain throw rethrows the original exception with its stack trace, so the
                // caller still sees the failure.
                throw;
            }
        }
        /// <summary>
        /// Creates one working-table row for each accepted line of oTable and fills each field
        /// through FillTableField using a reference line. It then removes the newly created rows in
        /// which no field received a non-empty box with text other than the reject character. Rows
        /// that existed before the call are not touched.
        /// </summary>
        private void AddFoundRowsToWorkingResult(int SheetCounter, ItemTable oTable, TableItems PredefinedReferenceLine = null)
        {
            int GoodLines = 0;
            TableItems RefLine = null;

            // if we have a specified TableByRE, table rows found by the default functionality shoulb be ignored.
            // It is flagged as GoodLine, which means it would be accepted.
            // On the other hand, if no TableByREs are available, we won't like to exclude those Table Rows, which
            // wouldn't be founds because a column not having been found. So we have to decide, which lines to reject.
            // This action is postponed now, using the line TabelFromRE to prevent rejection again.
            // In case the default Tablefinder must be excluded, define one row within the columns group, which
            // is always being accepted
            if (ReplaceDefault)
                // part2: exclude "uncompleted lines". If only first column is found, this column wouldn't accepted
                // It the same logic is required as in function CleanResults
                if (RequiredCount == 0)
                    foreach (int lineIndex in oTable.Keys)
                    {
                        TableItems line = oTable[lineIndex];
                        if (line.TableLine) continue;
                        // Field index 0 is skipped, so a line becomes accepted only when some
                        // other column has a candidate. A line that holds only the first column
                        // stays unaccepted.
                        for (int FieldIndex = 1; FieldIndex < cpTable.SearchFields.Count; FieldIndex++)
                        {
                            if (line.FieldCandIndex[FieldIndex] < 0) continue;
                            line.TableLine = true; // part1: flag as to be accepted
                                                   // Default tabelfinder.
                            break;
                        }
                    }

            foreach (int lineIndex in oTable.Keys)
                if (oTable[lineIndex].TableLine)
                    GoodLines++;
            // A reference line passed in by the caller takes precedence over the table's own
            // RefLine. If neither exists, each line later serves as its own reference.
            if (PredefinedReferenceLine == null)
            {
                if (oTable.RefLine >= 0)
                    RefLine = oTable[oTable.RefLine];
            }
            else
                RefLine = PredefinedReferenceLine;
            if (GoodLines > 0)
            {
                if (RefLine == null)
                    modDebug.log_debug2("GenerateTable", "Using no reference line, but " + GoodLines + " are found as GoodLines.");
                else
                    modDebug.log_debug2("GenerateTable", "Choosen ref line " + oTable.RefLine + ": Guete=" + RefLine.Guete + ", Rows=" + GoodLines + ": " + RefLine.PrintLineContent(cpTable));
            }

            // The arrays have at least one slot, so a call with no accepted lines still allocates
            // them. Slots are indexed by r.Index - RowIndex0, which maps the first row created
            // here to 0, the next to 1, and so on, as long as new row indexes continue from the
            // earlier row count.
            bool[] flags = new bool[Math.Max(GoodLines, 1)];
            string[] Texts = new string[Math.Max(GoodLines, 1)];
            int RowIndex0 = Workingtable.Rows.Count;
            foreach (int lineIndex in oTable.Keys)
            {
                TableItems currentLine = oTable[lineIndex];
                if (!currentLine.TableLine) continue;
                string Text = "";
                IRow r = Workingtable.Rows.Create(-1);
                // The starting values make the first Min and Max calls take the first filled
                // field's edges. Because of this, the bounds are computed only from fields at or
                // after the first filled one.
                int top = 1000000; // initializing to a safe bet
                int bottom = 0;
                int left = 1000000;
                int right = 0;
                bool RowIndex0Filled = false;
                int effectiveSheetIndex = SheetCounter;
                List<RegionDefinition> searchFields = cpTable.SearchFields;
                var refLine = RefLine;
                if (refLine == null) refLine = currentLine;
                // For a level-0 document, the row's sheet index is taken from the document's own
                // index and not from SheetCounter.
                if (_SuperDoc.Level == 0) effectiveSheetIndex = _SuperDoc.Index;
                for (int RegionsIndex = 0; RegionsIndex < searchFields.Count; RegionsIndex++)
                {
                    // Fields whose names start with "ZZZZZ" are neither filled nor counted. The
                    // length check keeps Substring from throwing on names shorter than five
                    // characters.
                    if (searchFields[RegionsIndex].Name.Length >= 5)
                    {
                        if (cpTable.SearchFields[RegionsIndex].Name.Substring(0, 5) == "ZZZZZ")
                        {
                            continue;
                        }
                    }
                    IField FieldIndex0_0 = (IField)r.Regions[searchFields[RegionsIndex].Name];
                    FillTableField(FieldIndex0_0, oTable, refLine, lineIndex, RegionsIndex, effectiveSheetIndex, 0);
                    // Once one field has a non-empty value box and non-reject text, the row counts
                    // as filled for the rest of the loop, and each later field with a box widens
                    // the row's bounds.
                    if (!FieldIndex0_0.Value.BoundingBox.IsEmpty && FieldIndex0_0.Value.Text != RegBase.gRejectChar)
                        RowIndex0Filled = true;
                    if (RowIndex0Filled)
                        if (!FieldIndex0_0.BoundingBox.IsEmpty)
                        {
                            top = Math.Min(top, FieldIndex0_0.Value.BoundingBox.Top);
                            left = Math.Min(left, FieldIndex0_0.Value.BoundingBox.Left);
                            bottom = Math.Max(bottom, FieldIndex0_0.Value.BoundingBox.Bottom);
                            right = Math.Max(right, FieldIndex0_0.Value.BoundingBox.Right);
                        }
                    Text = Text + "'" + FieldIndex0_0.Value.Text + "' +";
                }
                // Only filled rows whose top is above zero get a bounding box and a sheet
                // reference.
                if (RowIndex0Filled)
                {
                    if (top > 0)
                    {
                        r.BoundingBox.SetCoordinates(left, top, right, bottom);
                        r.SetSheetRef(effectiveSheetIndex, ESheetSide.ESS_RIGHT);
                    }
                }
                flags[r.Index - RowIndex0] = RowIndex0Filled;
                Texts[r.Index - RowIndex0] = Text;
                modDebug.log_debug2("GenerateTable", "assign line " + r.Index + ": " + oTable[lineIndex].PrintLineContent(cpTable));
            }
            // refine the table: approach: save the rows in a new table / remove the uncompleted ones
            int LastIndex0 = Workingtable.Rows.Count;
            // Removal runs from the end so that deleting row i leaves lower row indexes, which are
            // still to be checked, unchanged. The loop stops at RowIndex0, so only rows added in
            // this call are candidates for removal.
            for (int i = LastIndex0 - 1; i >= RowIndex0; i--)
            {
                IRow r = Workingtable.Rows[i];
                if (!flags[r.Index - RowIndex0])
                {
                    modDebug.log_debug2("GenerateTable", "reject line " + i + ": " + Texts[r.Index - RowIndex0]);
                    Workingtable.Rows.Remove(i);
                }
            }
        }
        /// <summary>
        /// Reads the configuration keys "&lt;TableName&gt;[.&lt;SearchConfig&gt;]/AboveRegions" and
        /// ".../BelowRegions" and appends each child node's Type to the matching list. For example,
        /// table "Positions" with config "A" reads "Positions.A/AboveRegions". A missing node is
        /// replaced by the root of a new graph, so the loops need no null check.
        /// </summary>
        private void GetAboveAndBelow()
        {
            string tblName = TableName;
            string CfgApp = _SearchConfig;
            string kCIDTable = tblName;
            if (!string.IsNullOrEmpty(CfgApp))
                kCIDTable = kCIDTable + "." + CfgApp;
            kCIDTable = kCIDTable + "/";
            DNode AboveRegions = Externals.CIDContextConfig(kCIDTable + "AboveRegions");
            if (AboveRegions == null) AboveRegions = new DGraphClass().Root;
            foreach (DNode Above in AboveRegions.Children)
                this.AboveRegions.Add(Above.Type);
            DNode BelowRegions = Externals.CIDContextConfig(kCIDTable + "BelowRegions");
            if (BelowRegions == null) BelowRegions = new DGraphClass().Root;
            foreach (DNode Below in BelowRegions.Children)
                this.BelowRegions.Add(Below.Type);

        }
    }
}
