/*
 * Adds missing line items to the invoice position table by scanning each sheet for right-aligned
 * amount columns. DoSearch either works on the rows the table already has or builds the table
 * first with GenerateTable, then hands over to AddMoreTableLines and AddFieldWeight. On each
 * sheet, AddMoreTableLines groups the rightmost amounts into columns by their right edges. It
 * flags the amounts whose line is already in the table or whose value reads as zero. From at most
 * two chosen columns it inserts a new row for each unflagged amount, filled by WriteFieldToRow.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DContextEngine.Finders;
using Zendelor.DRID.Interop;
using Zendelor.DCore.Interop;
using DContextEngine.DesignerSupport;
using BRAROZO.X4D.CAT;
using System.Linq.Expressions;
using Zendelor.DFingerprint.Interop;


namespace DContextEngine.SolutionSupport.Invoices
{
    class TableFinderAT : TableFinderXT
    {
        /// <summary>
        /// Passes every argument unchanged to TableFinderXT; this class declares no fields of its
        /// own.
        /// </summary>
        public TableFinderAT(SuperDoc SuperDoc, RID TargetRID, CEnhancedText Freetext, double MatchQuality, CFieldMapping FieldMapping)
            : base(SuperDoc, TargetRID, Freetext, MatchQuality, FieldMapping)
        {

        }

        public override void DoSearch()
        {
            try
            {
                // A null or empty mapping entry falls back to the name "TableOfPositionData".
                string AmountsTableName = ContextBase.gFieldMapping.TableOfPositionData;
                if (AmountsTableName == null) AmountsTableName = "TableOfPositionData";
                if (AmountsTableName.Length == 0) AmountsTableName = "TableOfPositionData";

                // Without that region nothing is added and AddFieldWeight is not run.
                if (!Target.Regions.get_ItemExists(AmountsTableName) ) return;

                int Rows = ((ITable)Target.Regions[ AmountsTableName]).Rows.Count;
                // True only when the table started empty and was built here; AddMoreTableLines
                // then collects no existing fields, so no amount is flagged for its line being in
                // the table.
                bool Independant = true;
                if (Rows > 0)
                {
                    Independant = false;
                }
                else
                {
                    Rows = (int)this.GenerateTable(0, TableBreakPoints.None, 0);
                }

                // An existing table always passes, since Rows is above zero; after GenerateTable,
                // a negative result skips both steps.
                if (Rows >= 0) this.AddMoreTableLines(Independant);
                if (Rows >= 0) this.AddFieldWeight();
            }
            catch (Exception e)
            {
                // The exception is logged and swallowed, so rows inserted before the failure stay
                // in the table.
                modDebug.log_error("TableFinder", "Error " + e.ToString() + "\r\n" + e.StackTrace);
            }
        }

        /// <summary>
        /// Copies one found field into the row's region of that name: text, sheet reference,
        /// bounding box and Tag. A null source or a row without that region leaves the row
        /// unchanged.
        /// </summary>
        private void WriteFieldToRow(IRow Row, field FieldSource, string ParameterName, string DefaultName, string Tag)
        {
            if (FieldSource == null) return;
            // The mapping entry wins; only a null or empty entry falls back to DefaultName.
            string RegName = ParameterName;
            if (RegName == null) RegName = DefaultName;
            if (RegName.Length == 0) RegName = DefaultName;

            if (!Row.Regions.get_ItemExists(RegName)) return;
            IField Reg = (IField)Row.Regions[RegName];
            Reg.Value.Text = FieldSource.value;
            Reg.SetSheetRef(FieldSource.SheetIndex, FieldSource.SheetSide);
            Reg.BoundingBox.Top = FieldSource.Top;
            Reg.BoundingBox.Left = FieldSource.Left;
            Reg.BoundingBox.Right = FieldSource.Right;
            Reg.BoundingBox.Bottom = FieldSource.Bottom;
            // Callers pass the chosen column's index here, so each added field records which
            // column it came from.
            Reg.Tag = Tag;

        }

        /// <summary>
        /// Runs once per sheet. Independant false means the table already had rows, and their
        /// fields on this sheet are used to flag amounts whose line is covered.
        /// </summary>
        private void AddMoreTableLines(bool Independant)
        {
            for (int SheetIndex = 0; SheetIndex <= Target.Sheets.Count - 1; SheetIndex++)
            {
                ItemTable Items = GetTableAmounts(SheetIndex);
                //init merge with cause we use that early on for inferrring which segmentation algo we want to use
                FreeText.InitSegmentMergeWidth(SheetIndex);
                // Holds line numbers from GetFieldlinenr for each field of an existing row on this
                // sheet; rows on other sheets are skipped.
                HashSet<int> FieldsInsideTable = new HashSet<int>();
                //get all fields inside the table and find the corresponding position data
                ITable PositionData;
                PositionData = (ITable)modBase.GetOutputRegion(gTmpTableResult, ContextBase.gFieldMapping.TableOfPositionData);

                if (!Independant)
                {
                    for (int i2 = 0; i2 < PositionData.Rows.Count; i2++)
                    {
                        IRow row = PositionData.Rows[i2];
                        if (row.SheetIndex != SheetIndex) continue;
                        foreach (IField item in row.Regions)
                        {

                            field temp2 = new field();
                            temp2.Top = item.Value.BoundingBox.Top;
                            temp2.Bottom = item.Value.BoundingBox.Bottom;
                            temp2.Left = item.Value.BoundingBox.Left;
                            temp2.Right = item.Value.BoundingBox.Right;
                            temp2.value = item.Value.Text;
                            temp2.SheetIndex = item.SheetIndex;
                            temp2.SheetSide = ESheetSide.SheetSide_Front;

                            FieldsInsideTable.Add(GetFieldlinenr(temp2, Items));
                        }
                    }
                }
                //find the absolute right most column of values
                //and put them in a sortable thing
                VarArray<field> mostRightAmounts = GetMostRightAmountsFromPage(SheetIndex, Items);
                // A sheet without right-hand amounts adds no rows.
                if (mostRightAmounts.Count == 0) continue;
                // The grouping below compares each amount only with its neighbour, so it depends
                // on this CompFieldsRight order.
                ISortClass<field> sorter = new BubbleSort<field>();
                sorter.CompFunc = new CompFieldsRight();
                sorter.Sort(mostRightAmounts, 0, mostRightAmounts.Count - 1);
                //save the field files line (use hashset to ignore doublettes)
                List<HashSet<int>> Columns = new List<HashSet<int>>();
                List<HashSet<int>> FilteredColumns = new List<HashSet<int>>();
                // Index 0 always opens column 0, so Columns[0] is never empty and at least one
                // column is picked below.
                Columns.Add(new HashSet<int>());
                Columns[0].Add(0);
                FilteredColumns.Add(new HashSet<int>());
                FilteredColumns[0].Add(0);
                int curCol = 0;
                for (int i = 1; i < mostRightAmounts.Count; i++)
                {
                    field prev = mostRightAmounts[i - 1];
                    // A new column starts when neighbouring right edges differ by more than
                    // SegmentMergeWidth; with a width of 10, edges 500, 503 and 620 give columns
                    // {0,1} and {2}.
                    if (Math.Abs(prev.Right - mostRightAmounts[i].Right) > FreeText.SegmentMergeWidth)
                        curCol++;
                    // curCol grows by at most one per step, so one new set per side keeps Columns
                    // and FilteredColumns the same length.
                    if (curCol == Columns.Count)
                    {
                        Columns.Add(new HashSet<int>());
                        FilteredColumns.Add(new HashSet<int>());
                    }
                    Columns[curCol].Add(i);
                    FilteredColumns[curCol].Add(i);
                }
                HashSet<int> indexOfDuplicates = new HashSet<int>();
                for (int i = mostRightAmounts.Count - 1; i >= 0; i--) //search through the entire table 
                {
                    //if we naver had this field in this line before or the field is not present in our table fields, this field qualifies and we take it
                    field item = mostRightAmounts[i];
                    // The amount is flagged if its lIndex is among the line numbers collected
                    // above or its value reads as zero; the non-short-circuit | evaluates both
                    // tests.
                    if (FieldsInsideTable.Contains(item.lIndex) | modBase.tDblVal(item.value) == 0)
                    {
                        indexOfDuplicates.Add(i);
                    }
                }
                //remove Duplicate indices and now whereever we need to use one more row to get the sum, do it and fill data in
                for (int i = 0; i < Columns.Count; i++)
                {
                    // After this loop each FilteredColumns set holds only the flagged indices of
                    // its column, and Columns keeps every index.
                    int[] array = new int[Columns[i].Count];
                    Columns[i].CopyTo(array);
                    for (int z = Columns[i].Count - 1; z >= 0; z--)
                        if (!indexOfDuplicates.Contains(array[z]))
                            FilteredColumns[i].Remove(array[z]);
                }
                HashSet<int> colsToReadOut = new HashSet<int>();
                //find most entries
                int maxEntries = 0;
                int minEntries = 0;
                int maxColIndex = -1;
                int minColIndex = -1;
                // maxColIndex becomes the column with most amounts and minColIndex the one with
                // most flagged amounts; strict comparison keeps the first on ties.
                for (int i = 0; i < Columns.Count; i++)
                {
                    if (maxEntries < Columns[i].Count)
                    {
                        maxEntries = Columns[i].Count;
                        maxColIndex = i;
                    }
                    if (minEntries < FilteredColumns[i].Count)
                    {
                        minEntries = FilteredColumns[i].Count;
                        minColIndex = i;
                    }
                }
                // With no flagged amount minColIndex stays -1, so only the largest column is read;
                // the HashSet reads a column picked by both tests once.
                if (minColIndex >= 0)
                    colsToReadOut.Add(minColIndex);
                if (maxColIndex >= 0)
                    colsToReadOut.Add(maxColIndex);
                foreach (int index in colsToReadOut)
                {
                    foreach (int item in Columns[index])
                    {
                        // Flagged amounts are skipped, so only amounts on lines not yet covered
                        // and with a nonzero value create rows.
                        if (FilteredColumns[index].Contains(item)) continue;
                        field ActField = mostRightAmounts[item];
                        // An amount whose lIndex has no entry in Items has no line to read article
                        // data from and adds nothing.
                        if (!Items.Keys.Contains(ActField.lIndex))
                        {
                            continue;
                        }
                        TableItems ActItem = Items[ActField.lIndex];

                        //read the article number and text
                        List<IRecoItem> ocrInLine = ActItem.CompleteLine;
                        IRow newRow = null;
                        for (int i2 = 0; i2 < PositionData.Rows.Count; i2++)
                        {
                            IRow row = PositionData.Rows[i2];
                            if (row.SheetIndex < ActField.SheetIndex) continue;
                            // The new row goes in front of the first existing row on a later sheet
                            // or at or below the amount's top, which keeps the table in reading
                            // order. Rows from earlier sheets are skipped. If no row matches,
                            // Create(-1) appends the row at the end.
                            if (row.SheetIndex > ActField.SheetIndex || row.BoundingBox.Top >= ActField.Top)
                            {
                                newRow = PositionData.Rows.Create(i2); break;
                            }
                        }
                        if (newRow == null) newRow = PositionData.Rows.Create(-1);
                        newRow.SheetIndex = SheetIndex;
                        // The same amount field is written to both the total and the single price
                        // regions.
                        WriteFieldToRow(newRow, ActField, ContextBase.gFieldMapping.PosTotalNetAmount, "PosTotalNetAmount", index.ToString());
                        WriteFieldToRow(newRow, ActField, ContextBase.gFieldMapping.PosSinglePrice, "PosSinglePrice", index.ToString());
                        // Article number and text are taken from the OCR items of the amount's
                        // full line.
                        field article = GetArticleNumber(null, ocrInLine);
                        WriteFieldToRow(newRow, article, ContextBase.gFieldMapping.PosArticleNumber, "PosArticleNumber", index.ToString());
                        field articleText = GetArticleText(ocrInLine, 0);
                        WriteFieldToRow(newRow, articleText, ContextBase.gFieldMapping.PosArticleText, "PosArticleText", index.ToString());
                        // The row box becomes the union of its regions' non-empty boxes; if none
                        // has a box, Left and Top stay at Int32.MaxValue and Right and Bottom at
                        // 0.
                        int left = Int32.MaxValue;
                        int top = Int32.MaxValue;
                        int right = 0;
                        int bottom = 0;
                        foreach (IRegion reg in newRow.Regions)
                            if (!reg.BoundingBox.IsEmpty)
                            {
                                left = System.Math.Min(left, reg.BoundingBox.Left);
                                right = System.Math.Max(right, reg.BoundingBox.Right);
                                top = System.Math.Min(top, reg.BoundingBox.Top);
                                bottom = System.Math.Max(bottom, reg.BoundingBox.Bottom);
                            }
                        newRow.BoundingBox.Left = left;
                        newRow.BoundingBox.Top = top;
                        newRow.BoundingBox.Right = right;
                        newRow.BoundingBox.Bottom = bottom;
                    }
                }

            }

        }
    }
}
