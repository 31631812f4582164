/*
 * Finds a line-item table on a recognized document and copies its rows into a working result
 * table. For each sheet, GenerateTable builds a page table of words. BuildLines and BuildMultiLine
 * merge consecutive physical lines into taller logical rows and fold duplicate words together.
 * IsGoodLine, CheckConstraints and GetMisalignmentCount judge each row. The best-scoring row
 * becomes the reference row, and rows that match it geometrically are marked as table lines. The
 * SearchField helpers locate column values from trained geometry and from the column each word has
 * been assigned to. State is shared through instance members such as cpTable.SearchFields,
 * pTableFrom, pTableTo, Workingtable, gSegmentMergeWidth and SearchOrder.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Zendelor.DRID.Interop;
using BRAROZO.X4D;
using BRAROZO.X4D.CAT.FreeText;
using Zendelor.DCore.Interop;
using System.Diagnostics;
using System.Drawing;
using Zendelor.DCat.Interop;
using System.IO;
using BRAROZO.X4D.CAT;
using Zendelor.DFingerprint.Interop;
using Zendelor.Verify.Interop;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using Zendelor.DRecoResult.Interop;
using System.Windows;

namespace DContextEngine.Finders
{
    public partial class TableFinder : ITableFinder
    {
        #region "Standard Functions"
        #region "Initialize, Dispose"

        /// <summary>
        /// The return value changes with the mode. It is -1 when the field weight limit is
        /// exceeded. For a designer breakpoint on DesignerBreakPage it is an intermediate table, a
        /// single row or null. For the PageTable breakpoint it is Workingtable. Otherwise it is the
        /// final startline, boxed. In normal runs the rows found are written into Workingtable
        /// through AddFoundRowsToWorkingResult.
        /// </summary>
        internal virtual System.Object GenerateTable(int SearchMode, DesignerSupport.TableBreakPoints DesignerBreak = DesignerSupport.TableBreakPoints.None, int DesignerBreakPage = -1,
            TableItems PredefinedReferenceLine = null )
        {
            GetAboveAndBelow();

            modDebug.log_debug("GenerateTable","### Starting table search ###");
            // The required flags are overridden from _Required before they are counted, so
            // RequiredCount reflects the overrides and not only the trained setting.
            RequiredCount = 0;
            foreach (var search in cpTable.SearchFields)
            {
                if (_Required.ContainsKey(search.Name))
                {
                    search.Required = _Required[search.Name];
                    Logger.Log("Changing required status of column " + search.Name + " to " + search.Required.ToString());
                }
                if (search.Required) RequiredCount++;
            }
            // The search stops before any page work if the accumulated field weight is already
            // over its limit.
            if (FieldWeightLimitExceeded())
                return -1;
            ItemTable PageTable = null;
            ItemTable bestTable = null;
            int i,k;
            bool gTablefound = false;
            double bestScore;
            VarArray<ItemTable> ResultTable;
            bool tableFinished;
            ISortClass<ItemTable> mysort = new BubbleSort<ItemTable>();
            CompItemTable Comp;
            int startline = 0;
            // Despite its name, startline is passed to BuildLines as the number of physical lines
            // merged into one logical row. Each loop pass that finds no table line increases it by
            // one, up to pTableTo.
            startline = pTableFrom;

            //bei manuellem Markieren:
            if (PredefinedReferenceLine != null)
            {
                int mostTop = 1000;
                int mostDown = 0;
                for (int kx = 0; kx < cpTable.SearchFields.Count; kx++)
                {
                    // A negative candidate index means no item is assigned to that search field,
                    // so the field does not affect the span.
                    if (PredefinedReferenceLine.FieldCandIndex[kx] < 0) continue;
                    IRecoItem pr = PredefinedReferenceLine.FieldCand[kx];
                    int l = pr.Line;
                    mostTop = Math.Min(mostTop, l);
                    mostDown = Math.Max(mostDown, l);

                }
                startline = mostDown - mostTop + 1;

            }

            // Column candidates are computed once for the whole document and then indexed by page
            // number inside the loop.
            var colCandidates = GetColumnCandidates();


            for (int page=0; page < Target.Sheets.Count; page++)
            {
                // A single-level document (Level 0) is searched on its first sheet only.
                if (_SuperDoc.Level == 0 && page > 0)
                    break;

                if (DesignerBreak != DesignerSupport.TableBreakPoints.None)
                {
                    // Other pages are skipped only when DesignerBreakPage is positive. With 0 or
                    // -1 every page is still processed, and the breakpoints below fire only on the
                    // page whose number equals DesignerBreakPage.
                    if (DesignerBreakPage != page && DesignerBreakPage > 0) continue;
                }
                modDebug.log_debug2("GenerateTable",  "Processing sheet " + page);
                Logger.Log("Generate table, processing sheet " + page);
                // Trained geometry is loaded only for the automatic search. With a marked row, its
                // items are moved onto the current page instead, because ColumnGeoMatch returns 0
                // for items on different pages.
                if (PredefinedReferenceLine == null)
                    GetTrainedGeometric();
                else
                {
                    for (int idx = 0; idx < PredefinedReferenceLine.Count; idx++)
                        ((RecoItemClass)(PredefinedReferenceLine[idx])).Page = page;
                }

                //Erst einmal alle Worte in der richtigen Reihenfolge auf der Seite zur Verfügung haben
                //die Reihenfolge ist noch falsch bei den Spalten
                PageTable = GetTablePage(page, colCandidates[page], _SuperDoc, PredefinedReferenceLine == null);
                // The Header breakpoint returns the raw page table before any rows are merged.
                if (DesignerBreak == DesignerSupport.TableBreakPoints.Header) if (DesignerBreakPage == page)return PageTable;
                //Lineliste durchsuchen
                if (PredefinedReferenceLine == null)
                {
                    // The row height goes back to pTableFrom only while no rows have been
                    // collected. Once an earlier sheet has added rows, that sheet's height carries
                    // over to this one.
                    if (Workingtable == null)
                        startline = pTableFrom;
                    else if (Workingtable.Rows.Count == 0)
                        startline = pTableFrom;
                }

                // Each pass tries one row height. The loop ends when a table line is found or when
                // one of the stop conditions at the bottom applies.
                while (true)
                {
                    #region lines

                    // Every pass starts from a fresh clone of the page table, because BuildLines
                    // replaces the table by reference with merged rows that depend on startline.
                    bestTable = PageTable.Clone(-1);
                    int ActLines = pTableFrom;
                    
                    BuildLines(ref bestTable, ref ActLines, startline);
                    bestTable.ResetRefLine();
                    if (DesignerBreak == DesignerSupport.TableBreakPoints.LinesBuilt) if (DesignerBreakPage == page) return bestTable;
                   
                    bestScore = 0.0;
                    if (PredefinedReferenceLine == null)
                    {
                        
                        tableFinished = false;
                        // Words that no search field has claimed (empty Users) are removed before
                        // the row is judged. They would otherwise take up positions and inflate
                        // the combination estimate in IsGoodLine.
                        foreach(var r in bestTable.Keys)
                        {
                            var line = bestTable[r];
                            Logger.Log("Checking line " + line.Line);
                            for (k = line.Count - 1; k >= 0; k--)
                                if (line[k].Users.Count == 0)
                                    line.RemoveAt(k);
                            // A row that fails the check gets quality (Guete) 0, which keeps it
                            // out of the best-row choice below and out of ResultTable.
                            var isgoodline = IsGoodLine(line, DesignerBreak, SearchMode);

                            if (isgoodline)
                            {

                                tableFinished = true;
                                line.TableLine = true;
                                line.NormFieldIndex();
                                CalculateLineScore(line);
                                modDebug.log_debug2("GenerateTable", "Found ref line: " + r + ", Guete=" + line.Guete + ": " + line.PrintLineContent(cpTable));
                            }
                            else
                                line.Guete = 0;
                        }
                            
                        // On the breakpoint page, these designer stops return the current table as
                        // soon as any row qualified or the maximum height is reached. Otherwise
                        // the search goes on with taller rows.
                        switch (DesignerBreak)
                        {
                            case DesignerSupport.TableBreakPoints.Header:
                            case DesignerSupport.TableBreakPoints.LinesBuilt:
                            case DesignerSupport.TableBreakPoints.LinesComplete:
                            case DesignerSupport.TableBreakPoints.LinesWithoutBadScore:
                            case DesignerSupport.TableBreakPoints.LinesWithNoOverlaps:
                            case DesignerSupport.TableBreakPoints.LinesGood:
                                if (DesignerBreakPage != page) break;
                                if (tableFinished) return bestTable;// only possible way for ref line in designer
                                if (startline >= pTableTo) return bestTable;
                                break;
                        }

                        //check for best table candidate by table quality
                        bestScore = 0;
                        // The comparison is strictly greater, so when two rows tie on quality the
                        // first one in key order stays the reference row.
                        foreach (var r in bestTable.Keys)
                        {
                            var current = bestTable[r];
                            if (current.Guete > bestScore)
                            {
                                bestTable.RefLine = r;
                                current.TableLine = true;
                                bestScore = current.Guete;
                            }
                            else
                                current.TableLine = false;
                        }
                    }
                    else
                        bestScore =999;
                    // Zero means no row qualified at this height, and bestTable becomes null for
                    // the checks that follow.
                    if (bestScore == 0)
                        bestTable = null;
                    else
                    {
                        ResultTable = new VarArray<ItemTable>();
                        #region bestTable
                        if (PredefinedReferenceLine == null)
                        {
                            modDebug.log_debug2("GenerateTable", "Ref line with highest quality " + bestTable.RefLine + ": Guete=" + bestScore + ": " + bestTable[bestTable.RefLine].PrintLineContent(cpTable));
                            // One candidate table is made for each qualifying row, cloned with
                            // that row's key. The loop below reads each clone through its RefLine
                            // as the reference row.
                            foreach (var r in bestTable.Keys)
                            {
                                if (bestTable[r].Guete > 0)
                                {
                                    ResultTable.Add(new ItemTable());
                                    ResultTable[ResultTable.Count - 1] = bestTable.Clone(r);
                                }
                            }
                        }
                        else
                        {
                            ResultTable.Add(new ItemTable());
                            ResultTable[0] = bestTable.Clone(-1);
                            // In manual mode there is a single candidate, whose reference is the
                            // marked row's line.
                            ResultTable[0].RefLine = PredefinedReferenceLine.Line;
                        }

                        for (i = 0; i < ResultTable.Count; i++)
                        {
                            bestTable = ResultTable[i];
                            TableItems crefline;
                            if (PredefinedReferenceLine == null)
                            {
                                crefline = bestTable[bestTable.RefLine];
                                crefline.TableLine = true;
                                // goodlines counts the reference row itself here, plus one for
                                // each row that matches it below.
                                bestTable.goodlines++;
                            }
                            else
                            {
                                crefline = PredefinedReferenceLine;
                            }
                            var crdescr = crefline.PrintLineContent(cpTable);
                            modDebug.log_debug3("GenerateTable", "Get geometric matching lines for ref line " + bestTable.RefLine + ": " + crdescr);
                            Logger.Log("Get geometric matching lines for ref line " + bestTable.RefLine + ": " + crdescr);
                            foreach (var r in bestTable.Keys)
                            {
                                var current = bestTable[r];
                                // In automatic mode the reference row is skipped because it is
                                // already counted. In manual mode every row, including the one at
                                // RefLine, is tested against the marked row.
                                if (bestTable.RefLine == r)
                                    if (PredefinedReferenceLine == null)
                                    {
                                        continue;
                                    }
                                if (MatchToRefLine(crefline, current))
                                {
                                    bestTable.goodlines++;
                                    current.TableLine = true;
                                    var curdescr = current.PrintLineContent(cpTable);
                                    modDebug.log_debug3("GenerateTable", "Line " + r + " matched geometric: " + curdescr);
                                    Logger.Log("Line " + r + " matched geometric: " + curdescr);
                                }
                                else
                                    current.TableLine = false;
                            }
                        }

                        // Arithmetic checks run on every candidate first. CompItemTable then ranks
                        // the candidates, and after the sort the first entry is the one kept.
                        for (i = 0; i <= ResultTable.Count - 1; i++)
                        {
                            bestTable = ResultTable[i];
                            bestTable.CheckArithmetics(this, SearchMode, cpTable);
                        }
                        Comp = new CompItemTable(this, cpTable);
                        mysort.CompFunc = Comp;
                        mysort.Sort(ResultTable, 0, ResultTable.Count - 1);
                        //exportiert besten Wert
                        if (ResultTable.Count == 0)
                            Logger.Log("No reference line found");
                        else
                        {
                            var firstline = ResultTable[0].RefLine;
                            //Erste Zeile besser von FieldIndex finden
                            TableItems crowS = null;
                            if (PredefinedReferenceLine == null)
                                crowS = ResultTable[0][firstline];
                            else
                                crowS = PredefinedReferenceLine;
                            int fc = 1000;
                            string search = "";
                            for (int sField = 0; sField < cpTable.SearchFields.Count; sField++)
                            {
                                if (crowS.FieldCandIndex[sField] < 0) continue;
                                fc = Math.Min(crowS.FieldCand[sField].Line, fc);
                                search += cpTable.SearchFields[sField].Name + ": " + crowS.FieldCand[sField].Value + ", ";
                            }
                            if (search.Length > 2) search = search.Substring(0, search.Length - 2); //remove last ", "


                            Logger.Log("Using line " + fc + " as reference Line - " + search);
                        }
                        // exportiert besten Wert
                        bestTable = ResultTable[0];
                        // Only the top-ranked candidate survives; the other candidate tables are
                        // dropped.
                        ResultTable = null;
                        #endregion

                    }

                    // The ReferenceLine breakpoint returns the chosen reference row itself, a
                    // TableItems and not a table. It returns null once the height limit is reached
                    // without one.
                    if (DesignerBreak == DesignerSupport.TableBreakPoints.ReferenceLine) if (DesignerBreakPage == page)
                        {
                            if (bestTable!=null)if (bestTable.RefLine >= 0)
                                    return bestTable[bestTable.RefLine];
                            if (startline >= pTableTo) return null;
                        }
                    // A height counts as successful if at least one row in the chosen table is
                    // marked as a table line.
                    bool good = false;
                    if (bestTable!=null)
                        foreach(var r in bestTable.Keys)
                        {
                            TableItems cline = bestTable[r];
                            if (cline.TableLine)
                            {
                                good = true;
                                break;
                            }
                        }

                    if (good)
                    {
                        gTablefound = true;
                        break;
                    }
                    // gTablefound stays set across pages. So once a table was found on an earlier
                    // sheet, each later sheet gets a single attempt at the current height and the
                    // height is not increased further.
                    if (gTablefound)
                    {
                        break;
                    }
                    #endregion
                    // The height stops growing at pTableTo. SearchMode 1 and a marked row also
                    // allow only a single pass.
                    bool startok = startline >= pTableTo;
                    if (startok)
                        break;
                    if (SearchMode == 1)
                        break;
                    if (PredefinedReferenceLine != null)
                        break; //gets all at once
                    startline++;
                }
                // Rows from an earlier call are discarded while sheet 0 is processed, just before
                // its own rows are added. Rows from later sheets then accumulate.
                if (page == 0)
                    Workingtable.Rows.Clear();



                if (bestTable == null)
                    modDebug.log_debug2("GenerateTable", "No table found on page " + page);
                else
                {
                    AddFoundRowsToWorkingResult(page, bestTable, PredefinedReferenceLine);
                }
            }
            if (DesignerBreak == DesignerSupport.TableBreakPoints.PageTable) return Workingtable;
            return startline;
        }




        /// <summary>
        /// The page's field weight is added to the super document only when field weights are
        /// enabled; otherwise nothing changes.
        /// </summary>
        protected void AddFieldWeight()
        {
            if (FieldWeights.AreUsed)
            {
                _SuperDoc.AddFieldWeight(pFieldWeight);
                modDebug.log_debug("TableSearch","Field weight increased to: " +  _SuperDoc.GetFieldWeights());
            }
        }
        
        /// <summary>
        /// Builds a fresh result holding a table region named __TableName, with the same column
        /// names and types as the target's table. Workingtable then points at that empty table so
        /// found rows can be added to it.
        /// </summary>
        private void CreateWorkingResult()
        {
            gTmpTableResult = new Zendelor.DRID.Interop.RIDClass();
            ITable TCTarget = null;
            ITable t = (ITable)Target.Regions.Item[__TableName];

            TCTarget = (ITable)(gTmpTableResult.Regions.Create(__TableName, ERegionType.rtTable));
            foreach (IColumn c in t.Columns)
            {
                TCTarget.Columns.Create(c.Name, c.RegionType);
            }
            Workingtable = (ITable)(gTmpTableResult.Regions.Item[__TableName]);
        }
        
        /// <summary>
        /// Merges rows to the given height through BuildMultiLine, then removes duplicate words
        /// inside each merged row. A duplicate has the same text and the same bounding box.
        /// ActLines is not read.
        /// </summary>
        private void BuildLines(ref ItemTable Table, ref int ActLines, int AnzLines)
        {
            BuildMultiLine(ref Table, AnzLines);


            for (int i = 0; i < Table.Count; i++)
            {
                int retrow = Table.Keys.ElementAt(i);
                var row = Table[retrow];
                for (int l = row.Count - 1; l >= 0; l--)
                {
                    bool match = false;

                    for (int k2 = l - 1; k2 >= 0; k2--)
                    {
                        var w1 = row[k2];
                        var w2 = row[l];
                        if (w2.Value != w1.Value)
                        {
                            continue;
                        }

                        var intersec = System.Drawing.Rectangle.Intersect(w2.BoundingBox, w1.BoundingBox);
                        if (intersec.IsEmpty) continue;
                        // Duplicates must have identical boxes that also overlap. Two zero-area
                        // boxes have an empty intersection, so they are never treated as
                        // duplicates.
                        if (w1.BoundingBox != w2.BoundingBox) continue;
                        //wenn identisch
                        match = true;
                        // The later copy's field claims are merged into the earlier copy before
                        // the later one is removed, so no assignment is lost. Scanning l downward
                        // keeps RemoveAt from shifting positions not yet visited.
                        w1.Users.UnionWith(w2.Users);
                        break;
                    }
                    if (match==true)
                        row.RemoveAt(l);
                }
            }

            // The table is re-initialized after rows were replaced and words removed.
            Table.Init();
        }
        /// <summary>
        /// Replaces the table with merged rows. Each row absorbs the following rows whose line
        /// number is less than Lineanz above its own. For example, with keys 10, 11, 12 and 20 and
        /// Lineanz 2, row 10 absorbs 11 (gap 1), but not 12 (gap 2).
        /// </summary>
        private bool BuildMultiLine(ref ItemTable Table, int Lineanz)
        {
            try
            {
                // A height of 0 leaves the table unchanged.
                if (Lineanz == 0) return true;
                int n1 = 0;
                int k1;

                TableItems neu = null;

                ItemTable newScopes = null;


                newScopes = new ItemTable();


                // The keys are copied into an array so the rows that follow can be reached by
                // position while the new table is built.
                int[] lineNrs = Table.Keys.ToArray();

                //prüft, ob in der vergrößerten Zeile das gleiche Feld gefunden wurde
                for (n1 = 0; n1 < Table.Count; n1++)
                {
                    var retrow = lineNrs[n1];
                    neu = Table[retrow].Clone();

                    for (k1 = 1; k1 <= Lineanz; k1++)
                    {
                        // Near the end of the key list, fewer than Lineanz following rows exist,
                        // so the loop stops early.
                        if (n1 + k1 > lineNrs.GetUpperBound(0))
                        {
                            break;
                        }

                        int nextrow = lineNrs[n1 + k1];
                        if ((nextrow - retrow) < Lineanz)
                        {
                            neu = TableAmounts.MergeLines(RecoText, neu, (TableItems)Table[nextrow], nextrow);
                        }
                    }
                    if (neu != null)
                        newScopes.Add(neu[0].Line, neu);

                }
                Table = newScopes;
                return true;
            }

            catch (Exception ex)
            {

                var test = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns "name=text" pairs for every field region with non-empty text, joined by ", ".
        /// For example, "Qty=2, Price=9.90". The trailing separator is cut off, and an empty row
        /// gives "".
        /// </summary>
        protected string PrintRowContent(IRow row)
        {
            try
            {
                string ret = "";
                IRegion reg;
                IField f;
                var enu = row.Regions.GetEnumerator();
                while (enu.MoveNext())
                {
                    reg = (IRegion)enu.Current;
                    f = reg as IField;
                    if (f.Value != null)
                        if (!String.IsNullOrEmpty(f.Value.Text))
                            ret += reg.Name + "=" + f.Value.Text + ", ";
                }
                if (ret.Length > 0)
                    ret = ret.Remove(ret.Length - 2);
                return ret;
            }
            catch (Exception ex)
            {

                var test = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns the horizontal overlap of two items as a fraction of the narrower width, from 0
        /// to 1. For example, 100..200 against 150..300 overlap by 50 out of a narrower width of
        /// 100, giving 0.5.
        /// </summary>
        private double ColumnGeoMatch(IRecoItem f1, IRecoItem f2)
        {
            try

            {
                // Items on different pages, or items that only touch or sit side by side, give 0.
                if (f1.Page != f2.Page) return 0;
                if (f1.Right <= f2.Left)
                    return 0;
                if (f2.Right <= f1.Left)
                    return 0;
                //no overlaps
                System.Drawing.Rectangle f1rect = new System.Drawing.Rectangle(f1.Left, 0, f1.Right - f1.Left, 100);
                System.Drawing.Rectangle f2rect = new System.Drawing.Rectangle(f2.Left, 0, f2.Right - f2.Left, 100);
                var all = System.Drawing.Rectangle.Intersect(f1rect, f2rect);
                double width = Math.Min(f1rect.Width, f2rect.Width);
                // A width below 1 is raised to 1, so zero-width boxes do not cause a division by
                // zero.
                if (width < 1) width = 1;
                return all.Width / width;
            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }

        }
        /// <summary>
        /// Tells whether an item lies in the trained absolute column of a field. A field with
        /// geometry relative to another field (non-empty GeoBase) never matches here.
        /// </summary>
        private bool ValueInSameColumn(RegionDefinition f1, IRecoItem f2)
        {
            try
            {
                if (!string.IsNullOrEmpty(f1.GeoBase)) return false;
                double maxdelta;
                int dist, dist2, mind;
                // The trained coordinates are in 300 dpi units and are scaled to page 0's
                // horizontal resolution. For example, 600 at 150 dpi becomes 300.
                int left = f1.GeoAbsolute.Left * RecoText.Pages[0].ResolutionX / 300;
                int right = f1.GeoAbsolute.Right * RecoText.Pages[0].ResolutionX / 300;
                if (right <= f2.Left)
                    return false;
                if (f2.Right <= left)
                    return false;
                //no overlaps


                dist = Math.Abs(left - f2.Right);
                dist2 = Math.Abs(f2.Left - right);
                mind = Math.Min(dist, dist2);
                dist = right - left;
                dist2 = f2.Right - f2.Left;
                if (dist - mind < gSegmentMergeWidth) return true;
                if (dist2 - mind < gSegmentMergeWidth) return true;
                // The edge tolerance is 2.5 average character widths, capped at
                // gSegmentMergeWidth. For example, width 200 and value "12.50" give 200 / 5 * 2.5
                // = 100. Both edges must lie within it.
                maxdelta = Math.Min((double)(right - left) / f2.Value.Length * 2.5, gSegmentMergeWidth);
                if (Math.Abs(f2.Left - left) > maxdelta) return false;
                if (Math.Abs(f2.Right - right) > maxdelta) return false;
                return true;
            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Returns true when some search field with a valid candidate index points at item Index
        /// and is flagged in found. Indexes outside 0..Count-1 are ignored, and Expanded is not
        /// read.
        /// </summary>
        private bool IsTableField(TableItems cline, int Index, bool[] found, bool Expanded)
        {
            try
            {
                for (int i = 0; i <= cline.FieldCandIndex.Ubound; i++)
                    if (cline.FieldCandIndex[i] > -1 && cline.FieldCandIndex[i] < cline.Count)
                        if (cline.FieldCandIndex[i] == Index && found[i]) return true;
                return false;
            }

            catch (Exception ex)
            {

                var test = ex.StackTrace;
                throw;
            }
        }
        /// <summary>
        /// Finds the item in CurrentLine that sits in the same column as the given reference-row
        /// item. The item must be claimed by the field and lie on the same physical-line offset.
        /// The best ColumnGeoMatch wins. Returns -1 if nothing overlaps at all; on ties the first
        /// item stays.
        /// </summary>
        private int SearchFieldGeo(IRecoItem field, RegionDefinition FieldType, RecoItems RefLine, RecoItems CurrentLine)
        {
            try
            {
                int k;
                IRecoItem neu;
                int delta = field.Line - RefLine.Line;
                //rausfinden, ob value in den markierten Spalten ist
                double gNum = 0;
                int foundiIndex = -1;
                for (k = 0; k < CurrentLine.Count; k++)
                {
                    neu = CurrentLine[k];
                    int cdelta = neu.Line - CurrentLine.Line;
                    if (cdelta != delta) continue;
                    if (!neu.Users.Contains(FieldType.Name)) continue;
                    double test = ColumnGeoMatch(field, neu);
                    if (test > gNum)
                    {
                        gNum = test;
                        foundiIndex = k;
                    }
                }

                return foundiIndex;


            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Like SearchFieldGeo, but items on other line offsets are allowed. The first claimed item
        /// is always taken, because the limits start at 10000.
        /// </summary>
        private int SearchFieldFuzzyGeo(IRecoItem field, RegionDefinition FieldType, RecoItems RefLine, RecoItems CurrentLine)
        {
            try
            {
                int k;
                IRecoItem neu;
                int delta = field.Line - RefLine.Line;
                //rausfinden, ob value in den markierten Spalten ist
                double gNum = 0;
                int foundiIndex = -1;
                int maxcdelta = 10000;
                int maxdeltaleft = 10000;
                for (k = 0; k < CurrentLine.Count; k++)
                {
                    neu = CurrentLine[k];
                    if (!neu.Users.Contains(FieldType.Name)) continue;
                    int cdelta = neu.Line - CurrentLine.Line;
                    int xxx = Math.Abs(cdelta - delta);
                    int xxx2 = Math.Abs(field.Left - neu.Left);
                    // Items farther in line offset than the best so far are skipped, so maxcdelta
                    // never grows. An item replaces the current pick if it overlaps more, is
                    // closer in offset, or, when neither overlaps, sits on the exact offset with a
                    // closer left edge.
                    if (xxx > maxcdelta) continue;
                    double test = ColumnGeoMatch(field, neu);
                    if (test > gNum || xxx < maxcdelta
                            || (test == 0 && gNum == 0 && xxx2 < maxdeltaleft && cdelta == delta))
                    {
                        maxcdelta = xxx;
                        maxdeltaleft = xxx2;
                        gNum = test;
                        foundiIndex = k;
                    }
                }

                return foundiIndex;


            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Returns the first claimed item in the field's trained column. If there is none, it falls
        /// back to the first item of any assignment whose left or right edge is near the trained
        /// edges. Returns -1 if both passes fail.
        /// </summary>
        private int SearchFieldGeo(RegionDefinition field, List<IRecoItem> Line)
        {
            try
            {
                int k;
                int idx = -1;
                for (k = 0; k <= Line.Count - 1; k++)
                {
                    IRecoItem neu;
                    neu = Line[k];
                    //rausfinden, ob value in den markierten Spalten ist
                    bool found = false;
                    foreach (var u in neu.Users)
                    {
                        if (u != field.Name) continue;
                        found = true;
                    }
                    if (!found) continue;
                    if (ValueInSameColumn(field, neu))
                    {
                        idx = k;
                        return idx;

                    }
                }


                // The expected character count is the largest of the regex length, Precision + 2
                // and the DefaultExport length. For example, a trained width of 300 and 12
                // characters give a tolerance of 62.5, capped at gSegmentMergeWidth.
                double d = Math.Max(field.RegExp.Length, field.Precision + 2);
                if (field.DefaultExport != null)
                    d = Math.Max(d, field.DefaultExport.Length);
                int geoLeft = field.GeoAbsolute.Left * RecoText.Pages[0].ResolutionX / 300;
                int geoRight = field.GeoAbsolute.Right * RecoText.Pages[0].ResolutionX / 300;
                double delta = Math.Min((geoRight - geoLeft) / d * 2.5, gSegmentMergeWidth);
                for (k = 0; k <= Line.Count - 1; k++)
                {
                    IRecoItem neu;
                    neu = Line[k];
                    if ((Math.Abs(geoLeft - neu.Left) < delta)
                        || (Math.Abs(neu.Right - geoRight) < delta))
                    {
                        idx = k;
                        return idx;
                    }
                }

                return idx;


            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }


        }

        //if all the trained searchfields have a match, return true, else false
        private bool TableSearchTrainedFields(TableItems CurrentLine, out Dictionary<int, List<int>> FoundIdx)
        {
            try
            {
                int i, k;
                RegionDefinition Sf;
                List<RegionDefinition> tableCands = new List<RegionDefinition>();
                // FoundIdx gets an empty list for every search-field position. The method returns
                // true when no field qualifies, or when at least one list ends up non-empty.
                FoundIdx = new Dictionary<int, List<int>>();
                for (int y = 0; y < cpTable.SearchFields.Count; y++)
                    FoundIdx.Add(y, new List<int>());
                var ta = new TableAmounts(RecoText);
                //search for all cands that are trained
                for (i = 0; i <= cpTable.SearchFields.Count - 1; i++)
                {
                    Sf = cpTable.SearchFields[i];
                    if (!Sf.Required) continue;
                    if (!Sf.IsTrained) continue;
                    if (!string.IsNullOrEmpty(Sf.GeoBase)) continue;
                    // A copy with Required forced true is searched, so the shared definition in
                    // cpTable stays untouched.
                    RegionDefinition Sf2 = new RegionDefinition(Sf.Name, Sf.ClassifierPrefix);
                    Sf2.IsTrained = true;
                    Sf2.DefaultValue = Sf.DefaultValue;
                    Sf2.DienstRedirectField = Sf.DienstRedirectField;

                    Sf2.GeoAbsolute = Sf.GeoAbsolute;
                    Sf2.GeoRelative = Sf.GeoRelative;
                    Sf2.GeoBase = Sf.GeoBase;
                    Sf2.IgnoreCase = Sf.IgnoreCase;
                    Sf2.Index = Sf.Index;
                    Sf2.Precision = Sf.Precision;
                    Sf2.RegExp = Sf.RegExp;
                    Sf2.RegionType = Sf.RegionType;
                    Sf2.Required = true;
                    Sf2.KeyColumns.AddRange(Sf.KeyColumns);
                    Sf2.Tabelle = Sf.Tabelle;
                    Sf2.TypeHandler = Sf.TypeHandler;
                    Sf2.ValueColumn = Sf.ValueColumn;

                    tableCands.Add(Sf2);
                }

                if (tableCands.Count == 0)
                    return true;


                for (i = 0; i < tableCands.Count; i++)
                {
                    Sf = tableCands[i];
                    int foundInCurrentLine = SearchFieldGeo(Sf, CurrentLine);
                    if (foundInCurrentLine < 0) continue;
                    // Results are stored under the field's Index, which must match a position
                    // 0..Count-1. Otherwise the dictionary lookup throws and the catch rethrows
                    // it.
                    int ss = Sf.Index;
                    if (!FoundIdx[ss].Contains(foundInCurrentLine))
                        FoundIdx[ss].Add(foundInCurrentLine);
                }

                for (i = 0; i < FoundIdx.Count; i++)
                    if (FoundIdx[i].Count > 0)
                        return true;

                return false;
            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Puts trained hits into the candidate slots of trained, required fields. Returns how many
        /// slots now hold at least one candidate. TrainedSearches must have an entry for every
        /// candidate position.
        /// </summary>
        private int PrepareTableSearchFields(CTableCandidates Candidates, Dictionary<int, List<int>> TrainedSearches)
        {
            RegionDefinition Sf;


            for (int i = 0; i < Candidates.Count; i++)
            {
                try
                {

                    Sf = Candidates[i].Type;
                    if (Candidates[i].Type.IsTrained)
                        if (Candidates[i].Type.Required)
                            if (TrainedSearches[i].Count != 0)
                            {
                                foreach (var ss in TrainedSearches[i])
                                    Candidates[i].Add(ss);
                            }
                }
                catch (Exception ex)
                {
                    var test = ex.StackTrace;
                    throw;
                }
            }
            //check number of candidates
            int NumUsedCandidates = 0;
            for (int i = 0; i < Candidates.Count; i++)
                if (Candidates[i].UBound >= 0)
                    NumUsedCandidates++;
            return NumUsedCandidates;
        }

        /// <summary>
        /// Fills every candidate slot that is still empty with each item in the row claimed by that
        /// slot's field. Slots that already hold trained hits from PrepareTableSearchFields keep
        /// only those hits.
        /// </summary>
        private void AddCandidates(TableItems CurrentLine, CTableCandidates Candidates)
             
        {
            //prüft, ob der value überhaupt für den Suchtyp passt (bzw. bei versch. DefValues auch einen grösseren Wert akzeptieren, falls erkannt)
            IRecoItem Value;
            RegionDefinition SearchType;


            bool log = true;

            int precision = 0;
            // Counts decimals in the arithmetic tolerance. For example, 0.01 gives precision 2 and
            // scale 100. Zero or negative tolerance leaves precision 0.
            double scale = ContextGlobals.gArithmeticTolerance;
            if (scale > 0)
                while (scale < 1)
                {
                    precision++;
                    scale *= 10;
                }
            scale = 1;
            for (int i = 0; i < precision; i++) scale *= 10;

            for (int i = 0; i < Candidates.Count; i++)
            {
                if (Candidates[i].UBound >= 0) continue;
                SearchType = Candidates[i].Type;

                for (int k = 0; k < CurrentLine.Count; k++)
                {

                    try
                    {
                        Value = CurrentLine[k];
                        if (!Value.Users.Contains(SearchType.Name)) continue;

                        int numdecs = 0;
                        if (Value.Value.Contains('.'))
                            numdecs = Value.Value.Length - Value.Value.LastIndexOf('.');
                        int numDigits = ContextGlobals.CountDigits(Value.Value);
                        if (!SearchType.IsTrained)
                            if (log)
                                modDebug.log_debug3("AddTableCandidates", "Accept " + Value.Value + " for " + SearchType.Name);
                        Candidates.Add(i, k);
                    }
                    catch (Exception ex)
                    {
                        var test = ex.StackTrace;
                        throw;
                    }

                }



            }
        }

        /// <summary>
        /// Passes the ordered values and boxes to ArithmeticChecks.CustomChecks and returns its
        /// result, together with the matching rule through the out parameter.
        /// </summary>
        protected virtual bool CheckAritmetics(Object[] fields, System.Drawing.Rectangle[] Boxes, out string MatchingRule)
        {
            bool ret = false;
            MatchingRule = null;
            //check arithmetics if there are candidates of all the used fields in this line
            //everytime the combination of all works, the value is assigned to the line
            //the combination with the most valid arithmetics wins

            ret = ArithmeticChecks.CustomChecks(fields, Boxes, ref MatchingRule, false);

            return ret;

        }

        /// <summary>
        /// Builds one value per search field, in search-field order, from the row's candidates and
        /// runs the arithmetic rules on them. When a rule matches, its name is stored on the row. A
        /// missing required field fails the row at once, before any arithmetic.
        /// </summary>
        internal virtual bool CheckConstraints(TableItems CurrentLine, int SearchMode)
        {
            try
            {

                bool ret = false;
                RegionDefinition Sf1;
                int I;
                Object[] fields;
                System.Drawing.Rectangle[] boxes;
                List<RegionDefinition> SearchFields = cpTable.SearchFields;
                //Werte nach SearchFields geordnet in CurrentLine.FieldCand
                fields = new object[SearchFields.Count];
                boxes = new System.Drawing.Rectangle[SearchFields.Count];
                ret = false;

                for (I = 0; I < cpTable.SearchFields.Count; I++) fields[I] = cpTable.SearchFields[I].DefaultValue;
                for (I = 0; I < SearchFields.Count; I++)
                {
                    boxes[I] = new System.Drawing.Rectangle();
                    IRecoItem t = CurrentLine.FieldCand[I];
                    Sf1 = SearchFields[I];
                    if (t == null)
                    {
                        //field is undefined as not found in line
                        //if required field is missing in line, 
                        if (cpTable.SearchFields[I].Required)
                            return false;
                        // A missing optional field gets a neutral value by type: quantity 1.0,
                        // amount and percent 0.0, date MinValue, text "". Any other type keeps its
                        // DefaultValue.
                        switch (Sf1.RegionType)
                        {
                            case CRegionType.Quantity:
                                fields[I] = 1.0;
                                break;
                            case CRegionType.Amount:
                            case CRegionType.Percentrate:
                                fields[I] = 0.0;
                                break;
                            case CRegionType.Date:
                                DateTime DefDate = DateTime.MinValue;
                                fields[I] = DefDate;
                                break;
                            case CRegionType.Formatted:
                            case CRegionType.DBLookup:
                            case CRegionType.SF2:
                                fields[I] = "";
                                break;
                        }
                    }
                    else
                    {
                        // The box always comes from the field's own item, even when the value is
                        // taken from a redirect field below.
                        boxes[I] = t.BoundingBox;
                        // In SearchMode 1, a field with a redirect index takes its value from the
                        // candidate of the field it points to.
                        if (SearchMode == 1 & Sf1.DienstRedirectField >= 0)
                        {
                            Sf1 = SearchFields[Sf1.DienstRedirectField];
                            int k = Sf1.Index;
                            t = CurrentLine.FieldCand[k];
                        }

                        if (!t.Users.Contains(Sf1.Name))
                        // this mostly happens to the redirect fields (when no redirect found)
                        {
                            // An item not claimed by the field leaves that field at its default
                            // value.
                            continue;
                        }
                        switch (Sf1.RegionType)
                        {
                            case CRegionType.Quantity:
                                // Values are parsed with the invariant culture, so "1.5" gives
                                // 1.5. Non-numeric text throws FormatException, which the catch
                                // rethrows.
                                double quantity = Convert.ToDouble(t.Value, System.Globalization.CultureInfo.InvariantCulture);
                                fields[I] = quantity;
                                break;
                            case CRegionType.Amount:
                            case CRegionType.Percentrate:
                                fields[I] = Sf1.DefaultValue;
                                double val = Convert.ToDouble(t.Value, System.Globalization.CultureInfo.InvariantCulture);

                                if (Sf1.Required)
                                {
                                    fields[I] = val;
                                }
                                else
                                {
                                    if (t != null)
                                    {
                                        val = Convert.ToDouble(t.Value, System.Globalization.CultureInfo.InvariantCulture);
                                    }
                                    fields[I] = val;
                                }
                                break;
                            case CRegionType.Date:
                                // Unlike the numbers, dates are parsed with the current culture.
                                DateTime zDate = Convert.ToDateTime(t.Value);
                                fields[I] = zDate;
                                break;
                            case CRegionType.Formatted:
                            case CRegionType.DBLookup:
                            case CRegionType.SF2:
                                fields[I] = t.Value;
                                break;
                            default:
                                fields[I] = t.Value;
                                break;
                        }
                    }
                }
                //check arithmetics if there are fields of all the used fields in this line
                //everytime the combination of all works, the value is assigned to the line
                //the combination with the most valid arithmetics wins
                string MatchingRule;
                ret = CheckAritmetics(fields, boxes, out MatchingRule);
                if (ret) CurrentLine._Rule = MatchingRule;
                return ret;
            }
            catch (Exception ex)
            {
                var test = ex.StackTrace;
                throw;
            }



        }

        /// <summary>
        /// Scores how far the order of the row's fields departs from the closest trained order in
        /// SearchOrder; lower is better. FoundRatio returns the share of that order's fields
        /// present in the row.
        /// </summary>
        internal double GetMisalignmentCount(TableItems CurrentLine, out double FoundRatio)
        {

            double ret;
            List<RegionDefinition> SearchFields;
            SearchFields = cpTable.SearchFields;
            IndexList curLine = new IndexList(CurrentLine);

            // Item positions map to field indexes, so curLine lists the fields in item order. Two
            // fields sharing one item would make SortedDictionary.Add throw.
            SortedDictionary<int, int> sd = new SortedDictionary<int, int>();
            for (int j = 0; j < SearchFields.Count; j++)
            {
                int i = CurrentLine.FieldCandIndex[j];
                if (i < 0) continue;

                sd.Add(i, j);
            }
            var keys = sd.Keys.ToList();
            keys.Sort();
            for (int j = 0; j < keys.Count; j++)
                curLine.Add(sd[keys[j]]);
            //find Order with the lowest misaligment count.
            ret = 1000;
            FoundRatio = 0;
            // Example with line fields [2,0,1], order [0,1,2], all required: myCand = [0,1,2]. The
            // penalties are 2 + 1 + 1 = 4 and FoundRatio is 1.0. Optional fields weigh 0.2, and
            // fields absent from an order cost 1 each.
            for (int candOrd = 0; candOrd < SearchOrder.Count; candOrd++)
            {
                double s = 0;
                List<int> cand = SearchOrder[candOrd];

                List<int> myCand = new List<int>();
                for (int i = 0; i < cand.Count; i++)
                {
                    int ii = cand[i];
                    if (curLine.Contains(ii))
                        myCand.Add(ii);
                }

                for (int i = 0; i < curLine.Count; i++)
                {
                    int ii = curLine[i];
                    if (cand.Contains(ii)) continue;
                    s++;
                }
                for (int i = 0; i < myCand.Count; i++)
                {
                    double misc;
                    int ii = curLine[i];
                    if (SearchFields[ii].Required)
                        misc = 1;
                    else
                        misc = 0.2;
                    if (!myCand.Contains(ii))
                    {
                        s += misc;
                        continue;
                    }
                    if (ii == myCand[i]) continue;
                    s += misc * Math.Abs(myCand.IndexOf(ii)-i);


                }

                double FoundRatioLocal = myCand.Count * 1.0 / cand.Count;
                // The lowest score wins. On a tie, the higher found ratio is kept. If SearchOrder
                // is empty, the result is 1000 and the ratio 0.
                if (ret > s)
                {
                    ret = s;
                    FoundRatio = FoundRatioLocal;
                }
                else if (ret == s && FoundRatio < FoundRatioLocal)
                    FoundRatio = FoundRatioLocal;

            }
            return ret;
        }

        /// <summary>
        /// Rejects rows with too many possible word-to-field assignments before the full check. The
        /// product of (claims + 1) over the words estimates that number.
        /// </summary>
        protected bool IsGoodLine(TableItems CurrentLine, DesignerSupport.TableBreakPoints DesignerBreak, int SearchMode)
        {
            bool ret;

            double used = 1;
            for (int k = 0; k < CurrentLine.Count; k++)
            {
                used *= (CurrentLine[k].Users.Count + 1);
            }
            // For example, 20 words with 5 claims each give 6^20 ≈ 3.7e15, which is skipped. An
            // empty row gives 1, so CurrentLine[0] is read only for non-empty rows.
            if (used > 1e15)
            {
                Logger.Log("Skipping line " + CurrentLine.Line + " of sheet " + CurrentLine[0].Page);
                return false;
            }

            DateTime d1 = DateTime.Now;
            ret = IsGoodLine_Fast(CurrentLine, DesignerBreak, SearchMode);
            DateTime d2 = DateTime.Now;
            var diff = d2.Subtract(d1);
            var secondsNeeded = diff.TotalSeconds;
            return ret;

        }
        /// <summary>
        /// Returns true if the bounding boxes of any two assigned field candidates intersect. Two
        /// fields assigned the same non-empty item count as overlapping.
        /// </summary>
        bool HasOverlappingItems(TableItems CurrentLine)
        {
            for (int i = 0; i <= CurrentLine.FieldCandIndex.Ubound; i++)
            {
                var a = CurrentLine.FieldCand[i];
                if (a == null) continue;
                for (int j = i + 1; j <= CurrentLine.FieldCandIndex.Ubound; j++)
                {
                    var b = CurrentLine.FieldCand[j];
                    if (b == null) continue;
                    if (System.Drawing.Rectangle.Intersect(a.BoundingBox, b.BoundingBox).IsEmpty == false)
                        return true;
                }
            }
            return false;
        }
        #endregion
        #endregion


    }
}
