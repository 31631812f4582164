/*
 * Turns CAT.Search results into SearchField2 SearchResult objects. Each result has one main
 * SimpleMatch plus an Alternatives list whose first entry is that same main match. Simple, barcode
 * and table results each have their own entry method, and each returns null when there is nothing
 * to convert. The simple and table paths drop capture stacks whose filter key (the formatted text
 * of the first capture with a real box) was already seen. All three paths can replace a match's
 * Value with a cell from a lookup table row, then apply doPostProcessing. Verbose output goes
 * through the trace delegate given to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities
{
    using System.Runtime.InteropServices;
    using __SearchField2 = BRAROZO.X4D.SearchField2.Interface;

    using TalneNo.X4D.SearchFieldConfig.Settings;

    using BRAROZO.X4D.CAT.Search;
    using BRAROZO.X4D.CAT.Extended;
    using BRAROZO.X4D.CAT.FreeText;
    using BRAROZO.X4D.CAT.Database;
    using Capture = BRAROZO.X4D.CAT.Search.Capture;
    using CaptureCollection = BRAROZO.X4D.CAT.Search.CaptureCollection;

    /// <summary>
    /// (EXPERIMENTAL!) Integration of LookupRequest<> of SearchField2.Mapping with SimpleSearchObject/CaptureCollection of CAT.Search
    /// </summary>
    [ComVisible(false)]
    internal class MatchMapper 
    {
        /// <summary>
        /// Holds the caller's trace delegate. Every verbose message in this class goes through
        /// _t.trace.
        /// </summary>
        TraceServiceFake _t;
        
        public MatchMapper(Action<string, string> trace)
        {
            _t = new TraceServiceFake() { trace = trace };
        }

        /// <summary>
        /// Is instance intruded because a quanter doesn't provide a bbox
        /// </summary>
        private bool bboxIsMagic(Rectangle box) { return box.X == 0 && box.Y == 0 && box.Height == 30; }

        /// <summary>
        /// The key is the text of the first capture with a real box, falling back to the first
        /// capture when every box is a placeholder. Page, line, value, deviation, result, box and
        /// Best flag all count, and the row index counts when dumpRowId is set. The strategy does
        /// not count, so stacks from different strategies at the same spot collapse to one key.
        /// </summary>
        private string captures2FilterKey(CaptureCollection captureCollection, bool dumpRowId)
        {
            foreach (Capture c in captureCollection)
                if (!bboxIsMagic(c.BoundingBox))
                    return capture2String(c, dumpRowId);

            return capture2String(captureCollection[0], dumpRowId);
        }
        private string capture2String(Capture c, bool dumpRowId)
        {
            if (!dumpRowId)
                return string.Format("   Page {0}, Line {1}: {2} ({3}:{4}) bbox {5}{6}", c.PageIndex, c.LocalLineIndex, c.Value, c.Deviation, c.Result, c.BoundingBox, c.Best ? " [BEST]" : "");
            else
                return string.Format("   Page {0}, Line {1}, Row {2}: {3} ({4}:{5}) bbox {6}{7}", c.PageIndex, c.LocalLineIndex, c.Index, c.Value, c.Deviation, c.Result, c.BoundingBox, c.Best ? " [BEST]" : "");
        }

        private string capture2String(BarcodeCapture c, bool dumpRowId)
        {
            if (!dumpRowId)
                return string.Format("   Page {0}: ({1}:{2}) type='{3}' bbox {4}", c.PageIndex, c.Value, c.SelectedText, c.TypeName, c.BoundingBox);
            else
                return string.Format("   Page {0}, Row {1}, DbEntry {2}: ({3}:{4}) type='{5}' bbox {6}", c.PageIndex, c.RowIndex, c.DatabaseEntry, c.Value, c.SelectedText, c.TypeName, c.BoundingBox);
        }

        /// <summary>
        /// Value comes from the capture's Result and RawText from its Value. Location fields are
        /// set only for a real box; otherwise BoundingBox keeps its default, empty value.
        /// </summary>
        private __SearchField2.SimpleMatch capture2Result(Capture c, CaptureStack captureStack, string tooltip) 
        {
            var res2 = new __SearchField2.SimpleMatch()
            {
                Value = c.Result,
                RawText = c.Value,
                RowId = c.Index,
                StrategyId = captureStack.StrategyIndex,
            };
            if (!bboxIsMagic(c.BoundingBox))
                assignMatchLocation(res2, c);
            return res2;
        }

        /// <summary>
        /// The barcode's selected text becomes Value and its raw value becomes RawText. The box is
        /// copied as-is, with no placeholder check.
        /// </summary>
        private __SearchField2.SimpleMatch capture2Result(BarcodeCapture c, bool dumpRowId) 
        {
            var res2 = new __SearchField2.SimpleMatch() 
            {
                Value = c.SelectedText,
                RawText = c.Value,
                ValueType = c.TypeName,
                BoundingBox = c.BoundingBox,
                SheetIndex = c.PageIndex, 
                RowId = c.RowIndex
            };
            return res2;
        }
        /// <summary>
        /// Copy information from Capture into the lookup match.
        /// </summary>
        /// <remarks>
        /// Not for └─(c as DraftCapture) it seems with pseudo drafts OCR confidence > 0 can be retrieved (in __SearchField2.Match there is
        /// no confidence property for drafts - for real OCR only!!) 
        /// </remarks>
        private void assignMatchLocation(__SearchField2.SimpleMatch match, Capture c)
        {
            match.BoundingBox = c.BoundingBox;
            match.SheetIndex = c.PageIndex;
            match.CommonLineIndex = c.CommonLineIndex;
            match.FreetextLineIndex = c.LocalLineIndex;
            match.StartsAtSegment = c.StartsAtSegment;
            match.EndsAtSegment = c.EndsAtSegment;
            match.CharIndex = c.CharIndex;
            match.Deviation = c.Deviation;
            match.Best = c.Best;
        }

        /// <remarks>
        /// Best candidate for a certain freetext position:
        ///     1) Higher priority
        ///     2) Best = True
        /// choose also alternatives, first is Measure = true
        /// </remarks>
        internal __SearchField2.SearchResult SimpleResultToLookupMatch(DataSet _catdb, PostProcessingConfig postProcessingSettings, SimpleSearchResult oSimpleResult,
            string resultTable, string resultColumn, int captureStep, bool dumpRowId, bool verbose)
        {

            // A null or empty stack list gives null rather than an empty SearchResult.
            if ((oSimpleResult.CaptureStacks == null) || (oSimpleResult.CaptureStacks.Count == 0))
            {
                if (verbose)
                    _t.trace("SimpleResultToLookupMatch", "no matches");

                return null;
            }

            // Case-insensitive, so keys that differ only in letter case count as duplicates.
            HashSet<string> captureKeys = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            List<__SearchField2.SimpleMatch> matches = new List<__SearchField2.SimpleMatch>();

            foreach (CaptureStack captureStack in oSimpleResult.CaptureStacks) 
            {
                // Only stacks that have a capture at position captureStep take part. Example: with
                // captureStep 1, a stack of one capture is skipped.
                if (captureStack.Captures.Count >= captureStep + 1)
                {
                    Capture c = captureStack.Captures[captureStep];
                    string key = captures2FilterKey(captureStack.Captures, dumpRowId);
                    if (captureKeys.Contains(key))
                    {
                        if (verbose)
                            _t.trace("SimpleResultToLookupMatch", "... skip " + key);
                    }
                    else
                    {
                        captureKeys.Add(key);

                        if (verbose)
                            _t.trace("SimpleResultToLookupMatch", key);

                        // The capture at captureStep gives the main value, while the duplicate key
                        // is built from the whole stack.
                        __SearchField2.SimpleMatch res2 = capture2Result(c, captureStack, c.Value);

                        if (captureStack.Captures.Count > 1)            // further captures come from subsequent columns of the search table
                        {
                            // Only captures after captureStep are merged in. Earlier captures of
                            // the stack add nothing to RawText or the box.
                            for (int i = captureStep + 1; i < captureStack.Captures.Count; i++)
                            {
                                Capture sub_c = captureStack.Captures[i];
                                if (verbose)
                                    _t.trace("SimpleResultToLookupMatch", "  sub-capture " + capture2String(sub_c, dumpRowId));

                                res2.RawText += " " + sub_c.Value;       // Header text 

                                // upgrade bounding box
                                var enlarged1 = Rectangle.Inflate(res2.BoundingBox, 50, 50);
                                var enlarged2 = Rectangle.Inflate(sub_c.BoundingBox, 50, 50);
                                if (enlarged1.IntersectsWith(enlarged2))
                                    res2.BoundingBox = Rectangle.Union(res2.BoundingBox, sub_c.BoundingBox);
                            }
                        }

                        // When a result column is set, the match's row index selects the lookup
                        // row, and that cell replaces the recognised value. This happens before
                        // post-processing, so the cleanup applies to the table value.
                        if (!string.IsNullOrEmpty(resultColumn))
                        {
                            int rowId = res2.RowId;
                            Value value = _catdb.Tables[resultTable].Rows[rowId][resultColumn];
                            res2.Value = (string)value;
                        }

                        doPostProcessing(postProcessingSettings, res2);

                        matches.Add(res2);
                        if (verbose && !string.IsNullOrEmpty(resultTable))
                        {
                            int rowIdCap = c.Index;
                            // Row dumps are written only for row indexes above 0.
                            if (rowIdCap > 0)
                            {
                                string s2 = resultTable + "[row " + rowIdCap.ToString() + "]: ";
                                foreach (Column column in _catdb.Tables[resultTable].Columns)
                                {
                                    Value cellValue = _catdb.Tables[resultTable].Rows[rowIdCap][column.Name];
                                    s2 += (string)cellValue + ";";
                                }
                                _t.trace("SimpleResultToLookupMatch", s2);
                            }
                        }
                    }
                }
            }

            if (matches.Count == 0)
                return null;

            // The main match is the first one flagged Best, otherwise the first one added.
            // Example: [m0, m1 Best, m2] gives main m1 and Alternatives [m1, m0 with Index 1, m2
            // with Index 2].
            __SearchField2.SimpleMatch best = matches.Find((m) => { return m.Best; });
            if (best == null)
                best = matches[0];
            // The main match is removed first, so the loop below does not add it to Alternatives a
            // second time.
            matches.Remove(best);       //or we got main + duplicate alternative below
            __SearchField2.SearchResult res = new __SearchField2.SearchResult(best);
            res.Alternatives.Add(best);     // first alternative equals main value
            foreach (__SearchField2.SimpleMatch m in matches) 
            {
                m.Index = res.Alternatives.Count;
                res.Alternatives.Add(m);
            }
            return res;
        }

        /// <summary>
        /// Found 1 BC instance, needs to go into a lookup dataset (azubis, brands...)
        /// </summary>
        internal __SearchField2.SearchResult BarcodeResultToLookupMatch(DataSet _catdb, PostProcessingConfig postProcessingSettings, BarcodeCaptureCollection result,
            string resultTable, string resultColumn, int captureStep, bool dumpRowId, bool verbose)
        {
            // Every barcode capture becomes a match in input order, with no duplicate filtering.
            // The first one becomes the main result and also Alternatives[0].
            if ((result == null) || (result.Count == 0))
            {
                if (verbose)
                    _t.trace("BarcodeResultToLookupMatch", "no matches");

                return null;
            }

            __SearchField2.SearchResult res = null;
            string traceC;
            __SearchField2.SimpleMatch res2 = null;

            foreach (BarcodeCapture c in result) 
            {
                traceC = capture2String(c, dumpRowId);
                if (verbose) 
                    _t.trace("BarcodeResultToLookupMatch", traceC);

                res2 = capture2Result(c, dumpRowId);

                // The barcode's row index selects the lookup row, and the cell in resultColumn
                // replaces the selected text as Value.
                if (!string.IsNullOrEmpty(resultColumn)) 
                {
                    int rowId = res2.RowId;
                    Value value = _catdb.Tables[resultTable].Rows[rowId][resultColumn];
                    res2.Value = (string)value;
                    traceC += " rowId=" + rowId + " '" + (string)value + "': " + res2.RawText;
                }


                doPostProcessing(postProcessingSettings, res2);

                if (res == null)
                {
                    res = new __SearchField2.SearchResult(res2);
                    res.Alternatives.Add(res2);     // first alternative equals main value
                }
                else 
                {
                    // Index holds the position in Alternatives, so later matches are numbered 1, 2
                    // and so on.
                    res2.Index = res.Alternatives.Count;
                    res.Alternatives.Add(res2);
                }
                if (verbose && !string.IsNullOrEmpty(resultTable))
                {
                    int rowIdCap = c.RowIndex;
                    if (rowIdCap > 0)
                    {
                        string s2 = resultTable + "[row " + rowIdCap.ToString() + "]: ";
                        foreach (Column column in _catdb.Tables[resultTable].Columns)
                        {
                            Value cellValue = _catdb.Tables[resultTable].Rows[rowIdCap][column.Name];
                            s2 += (string)cellValue + ";";
                        }
                        _t.trace("BarcodeResultToLookupMatch", s2);
                    }
                }
            }
            return res;
        }

        /// <summary>
        /// Generate match object from a table result which already has table lookup values
        /// </summary>
        internal __SearchField2.SearchResult TableResultToLookupMatch(DataSet _catdb, PostProcessingConfig postProcessingSettings, SimpleSearchResult oSimpleResult,
            string resultTable, string resultColumn, bool dumpStrategies, bool verbose)
        {
            // A null or empty stack list gives null.
            if ((oSimpleResult.CaptureStacks == null) || (oSimpleResult.CaptureStacks.Count == 0))
            {
                if (verbose)
                    _t.trace("TableResultToLookupMatch", "no matches");

                return null;
            }

            __SearchField2.SearchResult res = null;

            // let's remember which results entries come from the same location - maybe from different recognition strategies
            // but we want to return each result only once
            HashSet<string> captureKeys = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            foreach (CaptureStack captureStack in oSimpleResult.CaptureStacks)
            {
                Capture c0;
                // Empty stacks are skipped because capture 0 is the main capture.
                if (captureStack.Captures.Count == 0)
                    continue;

                c0 = captureStack.Captures[0];
                string traceC = dumpStrategies ? string.Format("Page {0}, Line {1}, RowId {2}: {3} [strategy {4}]",
                    c0.PageIndex, c0.LocalLineIndex, c0.Index, c0.Result, captureStack.StrategyIndex) :
                    string.Format("Page {0}, Line {1}, RowId {2}: {3}",
                    c0.PageIndex, c0.LocalLineIndex, c0.Index, c0.Result);

                Rectangle bbox = c0.BoundingBox;
                string boundingValues = bbox.ToString();

                __SearchField2.SimpleMatch res2 = capture2Result(c0, captureStack, c0.Result);

                // Keys here always include the row index, so the same text at the same place but
                // from different table rows is kept as separate matches.
                string key = captures2FilterKey(captureStack.Captures, true);
                if (captureKeys.Contains(key))
                {
                    if (verbose)
                        _t.trace("TableResultToLookupMatch", "... skip " + key);
                }
                else
                {
                    captureKeys.Add(key);

                    if (verbose)
                        _t.trace("TableResultToLookupMatch", key);

                    // rows visited so far, for independent lines, we must not exceed dbl linewise
                    // number of visited rows (for linespacing independent from document scale)
                    Rectangle b1 = res2.BoundingBox;
                    int height = b1.Height; 
                    List<Rectangle> rowsVisited = new List<Rectangle>();
                    // A box whose Location is (0,0) means no location yet, so it is not recorded
                    // as a visited row.
                    if (!res2.BoundingBox.Location.IsEmpty)
                        rowsVisited.Add(res2.BoundingBox);

                    // part 2 results - result string is concatenated of captures (reg exp match groups) that build up a row of the table
                    for (int i = 1; i < captureStack.Captures.Count; i++)
                    {
                        Capture sub_c = captureStack.Captures[i];
                        if (verbose)
                            _t.trace("TableResultToLookupMatch", "  sub-capture " + capture2String(sub_c, true));

                        traceC += " " + sub_c.Result;
                        res2.RawText += " " + sub_c.Value;       // Header text 

                        // upgrade bounding box
                        Rectangle c1 = res2.BoundingBox;
                        Rectangle c2 = sub_c.BoundingBox;
                        // Sub-captures with no location or a placeholder box only add text; they
                        // never change the box.
                        if (!c2.Location.IsEmpty && !bboxIsMagic(c2))   
                        {
                            bool ok2 = false;

                            // bounding values need location in page 
                            if (c1.Location.IsEmpty)
                            {
                                assignMatchLocation(res2, sub_c);
                                height = c2.Height;
                                rowsVisited.Add(c2);
                            }
                            // Table columns normally have same text heights - but this simple table algorithms does not necessarily detect columns correctly! 
                            // In that case the bounding box will get over-sized
                            // Avoid this by detecting too distant columns - do not accept too low columns for one result
                            // Then estimate 
                            else if (res2.SheetIndex == sub_c.PageIndex)
                            {
                                // Both boxes grow by 100 sideways and by twice the row height
                                // vertically. Example: with height 20, rows at y 100–120 and y
                                // 150–170 grow to 60–160 and 110–210, which overlap vertically.
                                Rectangle enlarged1 = Rectangle.Inflate(c1, 100, 2 * height);
                                Rectangle enlarged2 = Rectangle.Inflate(c2, 100, 2 * height);
                                ok2 = enlarged1.IntersectsWith(enlarged2);
                                if (!ok2)
                                {
                                    // checking extend of each single row might help, maybe line bbox are too low but columns are OK
                                    int vCenter = (c2.Top + c2.Bottom) / 2;
                                    foreach (Rectangle r in rowsVisited)
                                    {
                                        int vCenterOther = (r.Top + r.Bottom) / 2;
                                        // Example: with height 20, centres at 110 and 125 differ
                                        // by 15, which is under 40, so the column is accepted even
                                        // when it lies far to the side.
                                        if (Math.Abs(vCenter - vCenterOther) < 2 * height)        // rows appear distinctly - don't continue learning
                                        {
                                            ok2 = true;
                                            break;
                                        }
                                    }
                                }
                                if (ok2)
                                {
                                    res2.BoundingBox = Rectangle.Union(c1, c2);
                                    rowsVisited.Add(c2);
                                }
                            }
                            // Every located sub-box is added to the trace text, whether or not it
                            // was merged.
                            boundingValues += c2.ToString();
                        }
                    }
                    if (verbose)
                        _t.trace("TableResultToLookupMatch", "candidate " + traceC + ", " + boundingValues);


                    if (verbose && !string.IsNullOrEmpty(resultTable))
                    {
                        int rowId = c0.Index;
                        
                        // Unlike the other two paths, row index 0 is dumped here too.
                        if (rowId >= 0) 
                        {
                            string s2 = resultTable + "[row " + rowId.ToString() + "]: ";
                            foreach (Column column in _catdb.Tables[resultTable].Columns)
                            {
                                Value cellValue = _catdb.Tables[resultTable].Rows[rowId][column.Name];
                                s2 += (string)cellValue + ";";
                            }
                            _t.trace("TableResultToLookupMatch", s2);
                        }
                    }

                    if (!string.IsNullOrEmpty(resultColumn))
                    {
                        int rowId = c0.Index;
                        Value value = _catdb.Tables[resultTable].Rows[rowId][resultColumn];
                        res2.Value = (string)value;
                    }

                    doPostProcessing(postProcessingSettings, res2);

                    // The anchor text will be the first capture! --- this simplifies things a little bit, we only have alternative results
                    if (res2.BoundingBox.IsEmpty && oSimpleResult.CaptureStacks.Count == 1)
                    {
                        Capture c = oSimpleResult.CaptureStacks[0].Captures[0];
                        if (bboxIsMagic(c.BoundingBox))
                        {
                            _t.trace("TableResultToLookupMatch", "  take magic bounding box from input value");
                            res2.BoundingBox = c.BoundingBox;
                        }
                    }

                    if (res == null)
                    {
                        res = new __SearchField2.SearchResult(res2);
                        res.Alternatives.Add(res2);     // first alternative equals main value
                    }
                    else 
                    {
                        res2.Index = res.Alternatives.Count;
                        res.Alternatives.Add(res2);
                    }
                }
            }

            return res;
        }

        /// <summary>
        /// Null settings leave the match unchanged. Blanks are removed first, then each purge
        /// character is removed everywhere. Example: "AB-12 /3" with RemoveBlanks set and
        /// PurgeChars "-/" becomes "AB123".
        /// </summary>
        private void doPostProcessing(PostProcessingConfig postProcessingSettings, __SearchField2.SimpleMatch res2)
        {
            if (postProcessingSettings == null)
                return;

            if (postProcessingSettings.RemoveBlanks &&
                    !string.IsNullOrEmpty(res2.Value))
            {
                // Only the space character is removed; tabs and other whitespace stay.
                res2.Value = res2.Value.Replace(" ", "");
            }

            if (!string.IsNullOrEmpty(postProcessingSettings.PurgeChars) &&
                    !string.IsNullOrEmpty(res2.Value))
            {
                foreach (char c in postProcessingSettings.PurgeChars.ToCharArray())
                    res2.Value = res2.Value.Replace(c.ToString(), "");
            }
        }

        /// <summary>
        /// Holds only the trace delegate used by MatchMapper.
        /// </summary>
        [ComVisible(false)]
        private class TraceServiceFake
        {
            internal Action<string, string> trace;
        }
    }
}
