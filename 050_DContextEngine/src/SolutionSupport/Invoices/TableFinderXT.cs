/*
 * Locates invoice position tables from recognised amounts and writes them into a position table
 * output region. DisabledTableFinder fills both finder interfaces while doing nothing and
 * reporting an empty result. TableFinderXT runs the base GenerateTable, then, page by page, groups
 * amounts by text line, keeps the rightmost non-zero amount per line, grows candidate tables of
 * left-aligned lines, takes the best by CompTextTable, adds article number and text to existing
 * rows and creates rows for lines that have none. FreeText's SegmentMergeWidth is the shared
 * tolerance: set per page, then widened and restored inside GetArticleNumber.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using Zendelor;
using DContextEngine.DesignerSupport;
using DContextEngine.Finders;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DRID.Interop;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using ITable = Zendelor.DRID.Interop.ITable;

namespace DContextEngine.SolutionSupport.Invoices
{
    /// <summary>
    /// Finder that never finds anything: every method is a no-op and every query answers with no
    /// table, true for IsEmpty, zero, false or null, so it can stand wherever either finder
    /// interface is expected.
    /// </summary>
    class DisabledTableFinder : IInvoiceTableFinder, ITableFinder
    {


        public void ClearColumn(string Col)
        {

        }
        public bool RemoveFooterLinesFromTable()
        {
            return false;

        }
        public void AddRowsToTarget(int Count)
        {


        }
        public void FormatSinglePrices()
        {

        }
        public void RawFormatPrices()
        {

        }
        public void CalculatePosPriceUnit()
        {

        }
        public void RemoveFooterLinesFromTable_Simple()
        {

        }
        public void RemoveOverlappingLinesFromTable(int dummy, string stringdummy)
        {

        }
        public void RemoveInvalidLinesFromTable(int dummy)
        {

        }
        public void DoSearch()
        {


        }
        /// <summary>
        /// Reports no table; together with IsEmpty returning true, this finder always looks empty.
        /// </summary>
        public bool HasTable
        {
            get
            {
                return false;
            }
        }
        public bool IsEmpty
        {
            get
            {
                return true;
            }
        }

        public void ClearRows()
        {

        }
        public double GetMisalignmentCount(TableAmounts Amounts)
        {
            return 0;

        }
        /// <summary>
        /// Required and FuzzyGeometrics both return null rather than an indexer, so any reader of
        /// them must handle null.
        /// </summary>
        public BoolIndexer Required
        {
            get
            {
                return null;
            }
        }
        public BoolIndexer FuzzyGeometrics
        {
            get
            {
                return null;
            }
        }
        /// <summary>
        /// The setter discards the value, so the getter stays false.
        /// </summary>
        public bool ForceCompleteCheck
        {
            get
            {
                return false;
            }
            set
            {
            }
        }
        /// <summary>
        /// TableName and SearchConfiguration are both null for this finder.
        /// </summary>
        public string TableName
        {
            get
            {
                return null;
            }
        }
        public string SearchConfiguration
        {
            get
            {
                return null;
            }
        }
    }





    /// <summary>
    /// Invoice table finder that builds position rows from the rightmost amount on each text line,
    /// with table parameters set up once in the constructor and read by every later step.
    /// </summary>
    class TableFinderXT : InvoiceTableFinder
    {


        /// <summary>
        /// Recognised text of the document; its SegmentMergeWidth is the horizontal tolerance used
        /// by the alignment and merging steps below.
        /// </summary>
        protected CEnhancedText FreeText;

        /// <summary>
        /// FieldFinder created over FreeText in the constructor.
        /// </summary>
        private FieldFinder FF;

        /// <summary>
        /// Runs the base table generation, then the per-page amount-driven pass; any exception is
        /// logged with its stack trace and not rethrown, so a failure keeps whatever rows were
        /// written up to that point.
        /// </summary>
        public override void DoSearch()
        {
            try
            {


                // The result of GenerateTable is cast to int; a value of zero or more counts as a
                // generic layout, which is what triggers AddFieldWeight afterwards.
                int result = (int)this.GenerateTable(1, TableBreakPoints.None, 0, null);
                bool genericlayout = result >= 0;
                // Runs even when GenerateTable returned a negative value; only the weighting step
                // depends on the sign.
                this.GenerateTableDienst(Target, result);
                if (genericlayout)
                    this.AddFieldWeight();
            }
            catch (Exception e)
            {
                modDebug.log_error("TableFinder", "Error " + e.ToString() + "\r\n" + e.StackTrace);
            }

        }
        /// <summary>
        /// Keeps the text locally as well as passing it to the base, and fills cpTable with mode 1
        /// parameters; GenerateTableDienst and FillTableField read SearchFields and
        /// Name2SearchField from cpTable, so they rely on this constructor having run.
        /// </summary>
        public TableFinderXT(SuperDoc SuperDoc, RID TargetRID,
             CEnhancedText Freetext, double MatchQuality, CFieldMapping FieldMapping)
            : base(SuperDoc, TargetRID, Freetext, MatchQuality,
                FieldMapping, 0)
        {
            FreeText = Freetext;

            FF = new FieldFinder(FreeText);
            cpTable = this.FillTableParameters(1);

        }

        protected ItemTable GetTableAmounts(int PageNum)
        {
            Amounts as1 = new Amounts(RecoText, PageNum, 0, RegBase.AmountAttachments, Amounts.NumberKind.RealAmounts, false);
            string p;


            // This first pass only logs every amount found, including any from other pages.
            foreach (IRecoItem v in as1)
            {
                modDebug.log_debug3("GetTablePage", "Found Amount =" + v.Value);

            }
            ItemTable tableItems = new ItemTable();
            foreach (IRecoItem v in as1)
            {
                // Only items on the requested page go into the table, even if Amounts yields
                // others.
                if (v.Page != PageNum)
                {
                    continue;
                }
                // The first item seen on a line creates its TableItems bucket; later items on that
                // line are appended to it.
                if (!tableItems.ContainsKey(v.Line))
                    tableItems.Add(v.Line, new TableItems(RecoText));
                tableItems[v.Line].Add(v);
            }
            // Init runs after every item is added and before the table is enumerated or returned.
            tableItems.Init();
            foreach (KeyValuePair<int, TableItems> kvp in tableItems)
            {
                p = "";
                modDebug.log_debug3("GetTablePage", "Line No = " + kvp.Key.ToString());


                // Items are copied into a separate list so that sorting by position for the log
                // leaves the TableItems order unchanged.
                List<IRecoItem> col = new List<IRecoItem>(kvp.Value.Count);
                foreach (IRecoItem v in kvp.Value)
                {
                    col.Add(v);
                }
                col.Sort(RecoItemClass.ComparePosition);
                foreach (IRecoItem v in col)
                {
                    p += "\"" + v.Value + "\";";
                }

                modDebug.log_debug3("GetTablePage", p);
            }


            return tableItems;
        }

        /// <summary>
        /// Copies a recognised item into a field on the front side of its sheet; the item's line
        /// goes into LineNo, not into lIndex.
        /// </summary>
        private field ToField(IRecoItem Value)
        {

            field feld = new field();
            feld.Left = Value.Left;
            feld.Top = Value.Top;
            feld.Right = Value.Right;
            feld.Bottom = Value.Bottom;
            feld.value = Value.Value;
            feld.LineNo = Value.Line;
            feld.SheetIndex = Value.Page;
            feld.SheetSide = Zendelor.DRID.Interop.ESheetSide.Front;
            return feld;

        }
        /// <summary>
        /// Finds an article number in a line: first locates a matching field in Table's first line,
        /// or in RecoLine itself when Table is null, then looks in RecoLine for a field starting at
        /// about the same left edge and merges neighbouring fields while the joined text still
        /// matches. Returns null when nothing qualifies. An empty search line throws at fields[0];
        /// every exception is rethrown after SegmentMergeWidth is restored.
        /// </summary>
        protected field GetArticleNumber(TextTable Table, List<IRecoItem> RecoLine)
        {
            // Saved so the width can be put back on every exit; oldmerge is also the left-edge
            // tolerance used in the second stage.
            int oldmerge = FreeText.SegmentMergeWidth;
            CMatchParams mp = new CMatchParams();
            try
            {
                int i;
                Line line = new Line();
                Line searchline;
                for (int recoitem = 0; recoitem < RecoLine.Count; recoitem++)
                    line.Add(ToField(RecoLine[recoitem]));
                field feld;
                // Accepts two letters, or three to twelve letters and digits with an optional dash
                // followed by a group that starts with three digits, e.g. ab, x12345 or 123-456x.
                mp.RegExp = @"([a-zäöü]{2})|([a-z0-9äöü]{3}[a-z0-9äöü]{0,9}(\-[0-9]{3}[a-z0-9äöü]{0,9})?)";
                mp.MergeLength = 6;
                mp.MergeChar = "";
                // Dots, commas, dashes and slashes are the characters Trim.Value strips from both
                // ends before a value is matched.
                mp.TrimChars = @".,-/";
                mp.bTrimLeft = true;
                mp.bTrimRight = true;
                if (Table == null)
                    searchline = line;
                else
                    searchline = Table[0];
                // The loop stops at the first field index for which Matching.Field succeeds, with
                // feld holding that match.
                feld = searchline.fields[0];
                for (i = 0; i <= searchline.fields.Count - 1; ++i)
                {
                    if (Matching.Field(mp, this.FreeText, searchline, i, out feld))
                    {
                        break;
                    }
                }

                // No merge width change has happened yet, so returning here needs no restore.
                if (feld == null)
                {
                    return feld;
                }
                // The second stage widens the gap that still counts as adjacent to 2.5 times the
                // page value, truncated to int, e.g. 8 becomes 20 and 9 becomes 22, so split
                // article numbers can be joined again.
                mp.MergeLength = 2;
                FreeText.SegmentMergeWidth = (int)(FreeText.SegmentMergeWidth * 2.5);
                field tmpfeld;
                double size;

                for (i = 0; i <= line.fields.Count - 1; ++i)
                {

                    // Only fields of RecoLine whose left edge is within the saved width of the
                    // match's left edge are tried, so the result always comes from the line being
                    // processed even when the match was found in Table's first line.
                    if (Math.Abs(feld.Left - line.fields[i].Left) <= oldmerge)
                    {
                        tmpfeld = null;
                        // Cloned so that trimming and merging change the copy, not the field held
                        // in line.
                        feld = line.fields[i].Clone();
                        Trim.Value(mp, ref feld.value);

                        // A distance of zero is accepted as a match; anything else makes the code
                        // try joining the next field.
                        size = RegBase.GetMatchDistByRE(mp.RegExp, true, feld.value);
                        if ((size != 0) && (i < line.fields.Count - 1))
                        {

                            // The next field is joined without a separator only when the gap is
                            // below the widened width, and i moves past it only when the joined
                            // text matches.
                            if (Math.Abs(feld.Right - line.fields[i + 1].Left) < FreeText.SegmentMergeWidth)
                            {

                                feld.value += line.fields[i + 1].value;
                                size = RegBase.GetMatchDistByRE(mp.RegExp, true, feld.value);
                                if (size == 0)
                                {
                                    feld.Right = line.fields[i + 1].Right;
                                    feld.Top = Math.Min(feld.Top, line.fields[i + 1].Top);
                                    feld.Bottom = Math.Max(feld.Bottom, line.fields[i + 1].Bottom);
                                    feld.MergedFields++;
                                    i++;
                                }


                            }
                        }
                        // From a matching start, later fields are appended one by one while each
                        // gap is below the widened width and the growing text still matches; the
                        // first failure ends the merge and tmpfeld is returned.
                        if (size == 0)
                        {
                            tmpfeld = feld;
                            i++;
                            while (i < line.fields.Count)
                            {


                                feld = line.fields[i];

                                if (Math.Abs(tmpfeld.Right - feld.Left) < FreeText.SegmentMergeWidth)
                                {

                                    size = RegBase.GetMatchDistByRE(mp.RegExp, true, tmpfeld.value + feld.value);
                                    if (size == 0)
                                    {
                                        tmpfeld.value += feld.value;
                                        tmpfeld.Right = feld.Right;

                                        tmpfeld.Top = Math.Min(tmpfeld.Top, feld.Top);
                                        tmpfeld.Bottom = Math.Max(tmpfeld.Bottom, feld.Bottom);
                                        tmpfeld.MergedFields++;
                                        i++;
                                    }
                                    else
                                    {
                                        feld = tmpfeld;
                                        break;
                                    }

                                }
                                else
                                {
                                    feld = tmpfeld;
                                    break;
                                }
                            }
                            FreeText.SegmentMergeWidth = oldmerge;
                            return tmpfeld;

                        }

                    }


                }
                // No field of RecoLine aligned with the match produced a matching text.
                FreeText.SegmentMergeWidth = oldmerge;
                return null;
            }
            catch (Exception e)
            {
                // The width is restored before rethrowing so a failure here does not leave
                // FreeText widened for later lines.
                FreeText.SegmentMergeWidth = oldmerge;
                string st = e.StackTrace;
                throw;
            }
        }


        /// <summary>
        /// Finds article text to the right of start: skips fields that match an amount, takes the
        /// first field matching at least two letters or digits, then appends following fields with
        /// a space until an amount, a non-matching field or a join that breaks the pattern is
        /// reached.
        /// </summary>
        protected field GetArticleText(List<IRecoItem> RecoLine, int start)
        {
            try
            {
                field feld = null;

                field tmpfeld;
                double size = 0;


                CMatchParams mp = new CMatchParams();
                CMatchParams mp_amount = new CMatchParams();
                Line line = new Line();
                for (int recoitem = 0; recoitem < RecoLine.Count; recoitem++)
                    line.Add(ToField(RecoLine[recoitem]));
                // The start must begin with two letters or digits; once a start is found the
                // pattern is relaxed so any short text can be appended.
                mp.RegExp = "[a-z0-9]{2}.{0,50}";
                mp.MergeLength = 1;
                // The amount pattern is RegBase.RE_Amount or a plain number with optional sign,
                // thousands groups and up to five decimals, such as -1.234,50; trimming is
                // switched off for it.
                mp_amount.RegExp = RegBase.RE_Amount + "|[-\\+]?[0-9]{1,3}([,\\.]?[0-9]{3})*([,\\.][0-9]{1,5})?";
                mp_amount.MergeLength = 4;
                mp_amount.bTrimLeft = false;
                mp_amount.bTrimRight = false;
                mp_amount.MergeChar = "";




                // The bound is Count - 1, so the last field of the line is only reachable through
                // merging, never as a start.
                for (int i = 0; i < line.fields.Count - 1; i++)
                {
                    tmpfeld = line.fields[i];
                    // Fields whose left edge is at or left of start, which callers pass as an
                    // article number's right edge, are ignored.
                    if (tmpfeld.Left > start)
                    {
                        if (Matching.Field(mp_amount, FreeText, line, i, out feld))
                        {
                            // i advances by MergedFields in total, counting the loop's own
                            // increment, so the rest of a multi-field amount is skipped.
                            i += feld.MergedFields - 1;
                            continue;
                        }


                        if (Matching.Field(mp, FreeText, line, i, out feld))
                        {
                            tmpfeld = feld;
                            // Here i moves past the fields consumed by the start match with no
                            // loop increment, unlike the amount skip above.
                            i += feld.MergedFields;
                            // mp is local, so relaxing its pattern only affects the rest of this
                            // call.
                            mp.RegExp = ".{0,50}";
                            while (i < line.fields.Count - 1)
                            {
                                if (Matching.Field(mp_amount, FreeText, line, i, out feld))
                                {
                                    feld = tmpfeld;
                                    break;
                                }

                                if (Matching.Field(mp, FreeText, line, i, out feld))
                                {

                                    // Each append is checked against the strict start pattern with
                                    // a space between the parts; a non-zero distance ends the
                                    // merge.
                                    size = RegBase.GetMatchDistByRE("[a-z0-9]{2}.{0,50}", true, tmpfeld.value + " " + feld.value);


                                    if (size == 0)
                                    {
                                        tmpfeld.value += " " + feld.value;
                                        tmpfeld.Right = feld.Right;

                                        tmpfeld.Top = Math.Min(tmpfeld.Top, feld.Top);
                                        tmpfeld.Bottom = Math.Max(tmpfeld.Bottom, feld.Bottom);
                                        tmpfeld.MergedFields++;
                                        i += feld.MergedFields;
                                    }
                                    else
                                    {
                                        feld = tmpfeld;
                                        break;
                                    }



                                }
                                else
                                {
                                    feld = tmpfeld;
                                    break;
                                }

                            }
                            // Whatever the inner loop ended on, the merged text is returned, and
                            // the search ends at the first text start found.
                            feld = tmpfeld;

                            break;


                        }

                    }
                }

                return feld;
            }
            catch (Exception e)
            {
                string st = e.StackTrace;
                throw;
            }
        }
        /// <summary>
        /// Returns the first line key, in enumeration order, whose vertical span contains the
        /// field's, or -1. Example: a field from 102 to 118 maps to a line spanning 100 to 120 but
        /// not to one spanning 105 to 125.
        /// </summary>
        protected int GetFieldlinenr(field field, ItemTable lines)
        {
            try
            {
                foreach (int key in lines.Keys)
                {
                    if ((field.Top >= lines[key].Top) && (field.Bottom <= lines[key].Bottom))
                    {
                        return key;
                    }
                }
                return -1;
            }
            catch (Exception e)
            {
                string st = e.StackTrace;
                throw;
            }
        }
        /// <summary>
        /// Lines count as the same when Top, Bottom and item count agree; identity is not checked,
        /// so two distinct lines with equal geometry and count compare equal.
        /// </summary>
        private bool IsSameLine(TableItems Line, TableItems Line1)
        {
            try
            {

                if (Line.Bottom != Line1.Bottom)
                    return false;
                if (Line.Top != Line1.Top)
                    return false;
                if (Line.Count != Line1.Count)
                    return false;

                return true;
            }
            catch (Exception e)
            {
                string st = e.StackTrace;
                throw;
            }
        }
        /// <summary>
        /// Decides by left alignment whether Line belongs to a table: the anchor is the first field
        /// of the table's first line (or of Line itself when Table is null) that passes
        /// Matching.Alnum, falling back to the first field, and the answer is true if any item of
        /// Line except its last starts within SegmentMergeWidth of it. Example: anchor Left 120,
        /// width 10, an item at 128 matches, one at 131 does not.
        /// </summary>
        private bool MatchTableLineLeft(TextTable Table, TableItems Line)
        {
            try
            {
                int j;
                int i;
                Line table;
                if (Table == null)
                    table = Line.AsLineClone(Target);
                else
                    table = Table[0];
                field firstelementtable = table.fields[0];
                for (j = 0; j < table.fields.Count; j++)
                {


                    string checktext = table.fields[j].value;
                    // Values shorter than three characters are never chosen as the anchor.
                    if (checktext.Length < 3)
                        continue;
                    if (!Matching.Alnum(checktext))
                        continue;
                    firstelementtable = table.fields[j];
                    break;
                }




                for (i = 0; i <= Line.Count - 2; i++)
                {
                    if (Math.Abs(firstelementtable.Left - Line[i].Left) <= FreeText.SegmentMergeWidth)
                    {
                        return true;

                    }
                }
                return false;
            }
            catch (Exception e)
            {
                string st = e.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Per page: maps existing output rows to text lines through their net amount, builds
        /// candidate tables from the rightmost amount of each line, picks the best one, adds
        /// article number and text to rows already mapped and creates new rows for table lines that
        /// have none. Rows are read from and created in the output region named by gTmpTableResult
        /// for TableOfPositionData.
        /// </summary>
        private void GenerateTableDienst(RID result, int tabanzlines)
        {
            List<RegionDefinition> sf = cpTable.SearchFields;
            Dictionary<string, RegionDefinition> as1 = cpTable.Name2SearchField;

            // Line key to index of the first existing output row found on that line; rebuilt for
            // each page.
            CDictionary<int, int> linenr2tablerow = new CDictionary<int, int>();
            ITable tmpTable = (ITable)modBase.GetOutputRegion(gTmpTableResult, ContextBase.gFieldMapping.TableOfPositionData);

            IRow tablerow;
            IField tableField = null;

            field fc_tabint;
            VarArray<TextTable> varpretable = new VarArray<TextTable>();

            ItemTable items;
            TextTable pretable;
            Line line;
            int rdindex;
            int i;

            // Pages are counted from result.Sheets, and every per-page collection is cleared at
            // the start of the page so nothing carries over.
            for (int page = 0; page <= result.Sheets.Count - 1; page++)
            {

                items = GetTableAmounts(page);


                // Sets the page's merge width, which every alignment tolerance below and in the
                // helper methods uses.
                FreeText.InitSegmentMergeWidth(page);
                varpretable.RemoveAll();
                linenr2tablerow.Clear();

                // Only rows already on this page are mapped; their net amount box places them on a
                // line.
                for (int tablerowindex = 0; tablerowindex <= tmpTable.Rows.Count - 1; tablerowindex++)
                {
                    tablerow = tmpTable.Rows[tablerowindex];
                    if (tablerow.SheetIndex == page)
                    {


                        tableField = (IField)tablerow.Regions[ContextBase.gFieldMapping.PosTotalNetAmount];
                        fc_tabint = new field();
                        fc_tabint.Top = tableField.Value.BoundingBox.Top;
                        fc_tabint.Bottom = tableField.Value.BoundingBox.Bottom;
                        fc_tabint.Left = tableField.Value.BoundingBox.Left;
                        fc_tabint.Right = tableField.Value.BoundingBox.Right;
                        fc_tabint.value = tableField.Value.Text;
                        // Only the first row that maps to a line key, -1 included, is stored.
                        int linekey = GetFieldlinenr(fc_tabint, items);
                        if (!linenr2tablerow.ContainsKey(linekey))
                            linenr2tablerow.Add(linekey, tablerow.Index);

                    }


                }



                if (items.Keys.Count > 0)
                {
                    // One candidate per line: its rightmost amount.
                    VarArray<field> candidate = GetMostRightAmountsFromPage(page, items);

                    if (candidate.Count > 0)
                    {
                        // After sorting with CompFieldsBetrag, trailing elements whose value is
                        // not below the last one's are removed, e.g. a sorted 5, 12, 40, 40 keeps
                        // 5 and 12; the loop stops once the list is empty.
                        ISortClass<field> qs = new QSort<field>();
                        qs.CompFunc = new CompFieldsBetrag();
                        qs.Sort(candidate, 0, candidate.Count - 1);
                        double exc = modBase.tDblVal(candidate[candidate.Count - 1].value);
                        while (exc <= modBase.tDblVal(candidate[candidate.Count - 1].value))
                        {
                            candidate.RemoveLast();
                            if (candidate.Count == 0)
                                break;
                        }

                    }

                    if (candidate.Count > 0)
                    {
                        // Candidates are ordered by CompFieldsRight and only the leading run whose
                        // right edge lies within SegmentMergeWidth of the first is kept; the first
                        // outlier ends it. With rights 500, 503, 498, 420, 501 and width 10, the
                        // first three stay. Amounts that parse to zero are then dropped.
                        ISortClass<field> qs = new BubbleSort<field>();
                        qs.CompFunc = new CompFieldsRight();
                        qs.Sort(candidate, 0, candidate.Count - 1);
                        VarArray<field> tmpfields = new VarArray<field>();
                        fc_tabint = candidate[0];
                        tmpfields.Add(fc_tabint);
                        for (i = 1; i <= candidate.Count - 1; i++)
                        {
                            if (Math.Abs(fc_tabint.Right - candidate[i].Right) <= FreeText.SegmentMergeWidth)
                                tmpfields.Add(candidate[i]);
                            else
                                break;
                        }
                        candidate = tmpfields.Clone();
                        tmpfields.RemoveAll();
                        for (i = 0; i <= candidate.Count - 1; i++)
                        {
                            if (modBase.tDblVal(candidate[i].value) != 0.0)
                                tmpfields.Add(candidate[i]);

                        }

                        candidate = tmpfields.Clone();
                        tmpfields.RemoveAll();


                    }
                    // Each remaining candidate seeds its own TextTable, whose first line is the
                    // candidate's text line with the amount appended as its last field and
                    // registered as the net amount candidate.
                    for (i = 0; i <= candidate.Count - 1; i++)
                    {

                        pretable = new TextTable();
                        varpretable.Add(pretable);
                        // Index i of varpretable is the table built in this iteration, since
                        // exactly one table is added per candidate.
                        pretable = varpretable[i];
                        pretable.goodlines = 1;



                        line = items[candidate[i].lIndex].AsLineClone(Target);
                        line.TableLine = true;
                        line.Add(candidate[i]);
                        line.FieldCandIndex[as1[ContextBase.gFieldMapping.PosTotalNetAmount].Index] = line.fields.Count - 1;
                        pretable.Add(line);
                        pretable.Linedist = 0;
                        pretable.Bottom = line.Bottom;
                        pretable.Left = line.Left;
                        pretable.Right = line.Right;
                        pretable.Top = line.Top;

                        // Adds the line of every other candidate that is not the same as the seed
                        // line and is left-aligned with it, counting goodlines and widening the
                        // table's extremes.
                        for (rdindex = 0; rdindex <= candidate.Count - 1; rdindex++)
                        {//Alle TableLines der candidates für die newtable raussuchen

                            if (!IsSameLine(items[candidate[i].lIndex], items[candidate[rdindex].lIndex]))
                            {
                                if (MatchTableLineLeft(varpretable[i], items[candidate[rdindex].lIndex]))
                                {

                                    line = items[candidate[rdindex].lIndex].AsLineClone(Target);
                                    line.TableLine = true;
                                    varpretable[i].goodlines++;
                                    line.fields.Add(candidate[rdindex]);
                                    line.FieldCandIndex[as1[ContextBase.gFieldMapping.PosTotalNetAmount].Index] = line.fields.Count - 1;
                                    pretable.Add(line);
                                    pretable.Bottom = Math.Max(pretable.Bottom, line.Bottom);
                                    pretable.Top = Math.Min(pretable.Top, line.Top);
                                    pretable.Right = Math.Max(pretable.Right, line.Right);
                                    pretable.Left = Math.Min(pretable.Left, line.Left);
                                }

                            }


                        }

                    }

                    TextTable pretable1;
                    CompTextTable ct = new CompTextTable();

                    ISortClass<TextTable> qs1 = new BubbleSort<TextTable>();
                    qs1.CompFunc = ct;
                    // After sorting with CompTextTable, index 0 is taken as the best table.
                    // When no candidate survived the filtering, varpretable is empty and no
                    // table is taken.
                    if (varpretable.Count > 0)
                        qs1.Sort(varpretable, 0, varpretable.Count - 1);

                    // einfach die Erste (beste Table) nehmen!!!
                    pretable1 = varpretable.Count > 0 ? varpretable[0] : null;
                    // Article numbers are only extracted when a mapping name is configured; an
                    // empty name skips the step.
                    if (ContextBase.gFieldMapping.PosArticleNumber.Length > 0)
                    {
                        foreach (int key in linenr2tablerow.Keys)
                        {
                            // Rows stored under a key that items lacks, such as -1 when no line
                            // contained the net amount, are skipped.
                            if (!items.ContainsKey(key))
                                continue;
                            tablerow = tmpTable.Rows[linenr2tablerow[key]];
                            fc_tabint = GetArticleNumber(null, items[key].CompleteLine);
                            if (fc_tabint != null)
                            {
                                tableField = (IField)tablerow.Regions[ContextBase.gFieldMapping.PosArticleNumber];
                                tableField.Value.BoundingBox.Top = fc_tabint.Top;
                                tableField.Value.BoundingBox.Bottom = fc_tabint.Bottom;
                                tableField.Value.BoundingBox.Left = fc_tabint.Left;
                                tableField.Value.BoundingBox.Right = fc_tabint.Right;
                                tableField.Value.Text = fc_tabint.value;

                                tableField.SetSheetRef(page, ESheetSide.Front);
                            }
                        }

                    }

                    if (ContextBase.gFieldMapping.PosArticleText.Length > 0)
                    {
                        foreach (int key in linenr2tablerow.Keys)
                        {
                            if (!items.ContainsKey(key))
                                continue;
                            tablerow = tmpTable.Rows[linenr2tablerow[key]];
                            // The search starts right of the row's article number region, so text
                            // is only looked for past that right edge.
                            fc_tabint = GetArticleText(items[key].CompleteLine, ((IField)tablerow.Regions[ContextBase.gFieldMapping.PosArticleNumber]).Value.BoundingBox.Right);
                            if (fc_tabint != null)
                            {
                                tableField = (IField)tablerow.Regions[ContextBase.gFieldMapping.PosArticleText];
                                tableField.Value.BoundingBox.Top = fc_tabint.Top;
                                tableField.Value.BoundingBox.Bottom = fc_tabint.Bottom;
                                tableField.Value.BoundingBox.Left = fc_tabint.Left;
                                tableField.Value.BoundingBox.Right = fc_tabint.Right;
                                tableField.Value.Text = fc_tabint.value;

                                tableField.SetSheetRef(page, ESheetSide.Front);
                            }
                        }

                    }

                    // Only lines of the best table that have no mapped row get new rows.
                    if (pretable1 != null)
                    {
                        for (i = 0; i < pretable1.Count; i++)
                        {
                            int j;
                            string tmpana = "";
                            // The last field of each line is the amount appended as its candidate.
                            fc_tabint = pretable1[i].fields[pretable1[i].fields.Count - 1];
                            foreach (int key in linenr2tablerow.Keys)
                            {

                                // Clearing the value marks the line as already covered by an
                                // existing row; this also changes the field held in pretable1.
                                if (fc_tabint.lIndex == key)
                                {
                                    fc_tabint.value = "";
                                    break;
                                }
                            }
                            if (fc_tabint.value != "")
                            {
                                // Position for the new row: index of the first row on this page
                                // whose net amount starts below the amount's top, or -1 when none
                                // exists, as passed to Rows.Create.
                                int mayy = -1;
                                foreach (IRow tr in tmpTable.Rows)
                                {

                                    if (((IField)tr.Regions[ContextBase.gFieldMapping.PosTotalNetAmount]).SheetIndex == page)
                                    {
                                        if (tr.Regions[ContextBase.gFieldMapping.PosTotalNetAmount].BoundingBox.Top > fc_tabint.Top)
                                        {
                                            mayy = tr.Index;
                                            break;
                                        }
                                    }
                                }

                                tablerow = tmpTable.Rows.Create(mayy);
                                // minhpos and minlpos collect the smallest Top and Left, minrpos
                                // and minlnr the largest Bottom and Right, of all non-empty field
                                // boxes; together they form the row box.
                                int minhpos = 1000000;
                                int minrpos = 0;
                                int minlpos = 1000000;
                                int minlnr = 0;
                                for (j = 0; j <= sf.Count - 1; j++)
                                {
                                    // Search fields whose name starts with "ZZZZZ" are not filled.
                                    // Names shorter than five characters are filled as usual.
                                    if (!sf[j].Name.StartsWith("ZZZZZ", StringComparison.Ordinal))
                                    {
                                        // Clearing every candidate index except the net amount on
                                        // both this line and the master line makes FillTableField,
                                        // in search mode 1, go through each field's
                                        // DienstRedirectField.
                                        if (sf[j].Name != ContextBase.gFieldMapping.PosTotalNetAmount)
                                        {
                                            pretable1[i].FieldCandIndex[j] = -1;
                                            pretable1[0].FieldCandIndex[j] = -1;
                                        }
                                        tableField = (IField)tablerow.Regions[sf[j].Name];
                                        FillTableField(tableField, pretable1, 0, i, j, page, 1);

                                        if (!tableField.Value.BoundingBox.IsEmpty)
                                        {
                                            if (minhpos > tableField.Value.BoundingBox.Top)
                                            {
                                                minhpos = tableField.Value.BoundingBox.Top;
                                            }
                                            if (minlpos > tableField.Value.BoundingBox.Left)
                                            {
                                                minlpos = tableField.Value.BoundingBox.Left;
                                            }
                                            if (minrpos < tableField.Value.BoundingBox.Bottom)
                                            {
                                                minrpos = tableField.Value.BoundingBox.Bottom;
                                            }
                                            if (minlnr < tableField.Value.BoundingBox.Right)
                                            {
                                                minlnr = tableField.Value.BoundingBox.Right;
                                            }

                                        }
                                        tableField.SetSheetRef(page, ESheetSide.Front);
                                        tmpana += "'" + tableField.Value.Text + "' +";
                                    }
                                }
                                if (ContextBase.gFieldMapping.PosArticleNumber.Length > 0)
                                {
                                    // The article number comes from this line's text, with the
                                    // best table's first line giving the initial match.
                                    fc_tabint = GetArticleNumber(varpretable[0], items[pretable1[i].fields[0].LineNo].CompleteLine);
                                    if (fc_tabint != null)
                                    {
                                        tableField = (IField)tablerow.Regions[ContextBase.gFieldMapping.PosArticleNumber];
                                        tableField.Value.BoundingBox.Top = fc_tabint.Top;
                                        tableField.Value.BoundingBox.Bottom = fc_tabint.Bottom;
                                        tableField.Value.BoundingBox.Left = fc_tabint.Left;
                                        tableField.Value.BoundingBox.Right = fc_tabint.Right;
                                        tableField.Value.Text = fc_tabint.value;

                                        tableField.SetSheetRef(page, ESheetSide.Front);
                                    }
                                }
                                if (ContextBase.gFieldMapping.PosArticleText.Length > 0)
                                {
                                    // tableField here is the article number region when one was
                                    // just written, otherwise the last search field filled above;
                                    // its right edge is where the text search begins.
                                    fc_tabint = GetArticleText(items[pretable1[i].fields[0].LineNo].CompleteLine, tableField.Value.BoundingBox.Right);
                                    if (fc_tabint != null)
                                    {
                                        tableField = (IField)tablerow.Regions[ContextBase.gFieldMapping.PosArticleText];
                                        tableField = (IField)tablerow.Regions[ContextBase.gFieldMapping.PosArticleText];
                                        tableField.Value.BoundingBox.Top = fc_tabint.Top;
                                        tableField.Value.BoundingBox.Bottom = fc_tabint.Bottom;
                                        tableField.Value.BoundingBox.Left = fc_tabint.Left;
                                        tableField.Value.BoundingBox.Right = fc_tabint.Right;
                                        tableField.Value.Text = fc_tabint.value;
                                        tableField.SetSheetRef(page, ESheetSide.Front);
                                    }
                                }

                                if (minhpos > 0)
                                {
                                    tablerow.BoundingBox.SetCoordinates(minlpos, minhpos, minlnr, minrpos);
                                    tablerow.SetSheetRef(page, ESheetSide.Front);
                                }
                                // Logs the new row's index with every filled text, each quoted and
                                // followed by ' +'.
                                modDebug.log_debug2("GenerateTableDienst", "assign line " + tablerow.Index.ToString() + ": " + tmpana);
                            }
                        }
                    }

                }

            }
        }

        /// <summary>
        /// For each line of PageAmounts, picks the item on PageNum that passes Matching.Amount with
        /// the largest right edge; ties keep the earlier item, and lines with no such item add
        /// nothing. The field's lIndex holds the line number that GenerateTableDienst uses to find
        /// the line again.
        /// </summary>
        protected VarArray<field> GetMostRightAmountsFromPage(int PageNum, ItemTable PageAmounts)
        {
            VarArray<field> Result = new VarArray<field>();
            foreach (int key in PageAmounts.Keys)
            {
                IRecoItem v;
                TableItems tableeiml;

                tableeiml = PageAmounts[key];
                int f;
                int tmpright = tableeiml.Count;
                // Starting at -1 lets any item with a right edge of zero or more win the first
                // comparison.
                int max = -1;
                int ptr = -1;
                for (f = 0; f < tmpright; f++)
                {

                    v = tableeiml[f];
                    if (v.Page != PageNum)
                    {
                        continue;
                    }
                    if (!Matching.Amount(v.Value))
                    {
                        continue;
                    }
                    if (v.Right > max)
                    {
                        max = v.Right;
                        ptr = f;
                    }

                }
                if (ptr < 0)
                {
                    continue;
                }
                v = tableeiml[ptr];
                field feld = new field();
                feld.Top = v.Top;
                feld.Bottom = v.Bottom;
                feld.Left = v.Left;
                feld.Right = v.Right;
                feld.value = v.Value;
                feld.lIndex = v.Line;
                feld.SheetIndex = v.Page;
                feld.SheetSide = Zendelor.DRID.Interop.ESheetSide.Front;
                string newprice = feld.value;
                newprice = Externals.FormatField(ERegionType.Price, newprice, 0, null);
                Result.Add(feld);

            }
            return Result;
        }

        /// <summary>
        /// Writes one search field into objField from line Line of Tabelle. In a non-zero search
        /// mode a missing candidate is redirected to DienstRedirectField, and a negative index
        /// leaves objField untouched. Without a usable candidate the field gets the DefaultExport
        /// text and an empty box, and if master line rline has a candidate its box is moved down by
        /// the distance between the two lines.
        /// </summary>
        private void FillTableField(IField objField, TextTable Tabelle, int rline, int Line, int Candindex, int SheetCounter, int TableSearchMode)
        {
            try
            {


                int o = Candindex;
                field tmpfield;
                Line line = Tabelle[Line];
                Line master = Tabelle[rline];
                if (TableSearchMode != 0)
                    if (line.FieldCandIndex[o] < 0)
                    {
                        o = cpTable.SearchFields[o].DienstRedirectField;
                    }
                if (o < 0)
                    return;

                RegionDefinition sf = cpTable.SearchFields[o];

                // An index below zero or at or beyond the line's field count both mean no
                // candidate.
                if (line.FieldCandIndex[o] < 0 || line.FieldCandIndex[o] >= line.Count)
                {
                    objField.Value.Text = sf.DefaultExport;
                    objField.Value.BoundingBox.Clear();

                    objField.SheetIndex = SheetCounter;
                    objField.SheetSide = 0;

                    // Relative placement example: master Bottom 500, master candidate Top 480 and
                    // Bottom 495, line Bottom 600 gives Top 580 and Bottom 595; Left and Right are
                    // copied unchanged.
                    if (master.FieldCandIndex[o] >= 0)
                    {

                        tmpfield = master.FieldCand[o];
                        objField.Value.BoundingBox.Top = line.Bottom + (tmpfield.Top - master.Bottom);
                        objField.Value.BoundingBox.Bottom = line.Bottom + (tmpfield.Bottom - master.Bottom);
                        objField.Value.BoundingBox.Left = tmpfield.Left;
                        objField.Value.BoundingBox.Right = tmpfield.Right;

                    }
                    return;
                }
                else
                {
                    tmpfield = line.FieldCand[o];
                    // Both branches write the raw candidate value; for the single price in this
                    // mode there is only an extra debug log entry.
                    if (ContextGlobals.gPosPriceOutputMode != 1 && objField.Name == ContextBase.gFieldMapping.PosSinglePrice)
                    {
                        modDebug.log_debug3("FillTableField", "Use raw amount for " + tmpfield.value + ": " + tmpfield.value);
                        objField.Value.Text = tmpfield.value;
                    }
                    else
                        objField.Value.Text = tmpfield.value;
                    objField.Value.BoundingBox.Top = tmpfield.Top;
                    objField.Value.BoundingBox.Bottom = tmpfield.Bottom;
                    objField.Value.BoundingBox.Left = tmpfield.Left;
                    objField.Value.BoundingBox.Right = tmpfield.Right;
                    // Sheet and side follow the candidate, not SheetCounter.
                    objField.SheetIndex = tmpfield.SheetIndex;
                    objField.SheetSide = (int)tmpfield.SheetSide;
                }
            }
            catch (Exception e)
            {

                string st = e.StackTrace;
                throw;
            }

		}
    }
}
