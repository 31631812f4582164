/*
 * Turns the capture stacks of a SimpleSearchResult into one SearchResult. The result's own fields
 * copy the first accepted match, and its Alternatives list holds every accepted match in order.
 * Each non-empty stack yields at most one SimpleMatch, built from its first capture. Later
 * captures in the stack are folded into the raw and display text, and into the bounding box when
 * their boxes lie close enough. Candidates are deduplicated with a case-insensitive set of
 * formatted text keys, the value can be replaced by a cell from a lookup table, and blanks or
 * listed characters are then stripped from it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using BRAROZO.X4D.CAT.Database;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Search;
using BRAROZO.X4D.SearchField2.Interface;
using TalneNo.X4D.SearchFieldConfig.Settings;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    /// <summary>
    /// Holds no state besides the trace wrapper; each call builds its own key set, match list and
    /// result.
    /// </summary>
    [ComVisible(false)]
    class MatchMapper
    {
        /// <summary>
        /// Wrapper around the trace delegate; both mapping methods pass their own method name as
        /// the first argument and call it only when verbose is set.
        /// </summary>
        private TraceServiceFake _t;
        /// <summary>
        /// The delegate receives the method name and a message; it is only stored here.
        /// </summary>
        public MatchMapper(Action<string, string> trace)
        {
            _t = new TraceServiceFake()
            {
                trace = trace
            };
        }
        /// <summary>
        /// Maps stacks in their given order and keeps a stack when the key of its first capture is
        /// new. With dumpRowId false, two stacks whose first captures differ only in row index
        /// collapse into one; with dumpRowId true, both survive. Returns null when CaptureStacks is
        /// null or no stack is kept.
        /// </summary>
        internal SearchResult SimpleResultToLookupMatch(DataSet _catdb, PostProcessingConfig postProcessingSettings, SimpleSearchResult oSimpleResult, string resultTable, string resultColumn, bool dumpRowId, bool verbose)
        {
            SearchResult oResult = null;

            if (oSimpleResult.CaptureStacks == null)
            {
                return null;
            }

            // Keys compare ignoring case, so results such as "ABC" and "abc" at the same page,
            // line and deviation count as one match.
            var results = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            // Alternatives
            // Capture strategies and more capture representatives (search different parts of a line).
            foreach (CaptureStack stack in oSimpleResult.CaptureStacks)
            {
                if (stack.Captures.Count == 0)
                {
                    continue;
                }
                // Collapse captures from different strategies that identify matches at the same location 
                var capture = (stack.Captures[0]);
                // The key carries page, line, value, deviation, result and box, plus the row index
                // only when dumpRowId is set; the same text is later extended and used as the
                // trace message.
                var desc = dumpRowId ? string.Format("   Page {0}, Line {1}, Row {2}: {3} ({4}:{5}) bbox {6}", capture.PageIndex, capture.LocalLineIndex, capture.Index, capture.Value, capture.Deviation, capture.Result, capture.BoundingBox) : string.Format("   Page {0}, Line {1}: {2} ({3}:{4}) bbox {5}", capture.PageIndex, capture.LocalLineIndex, capture.Value, capture.Deviation, capture.Result, capture.BoundingBox);
                if (!results.Contains(desc))
                {
                    results.Add(desc);
                    var res2 = new SimpleMatch
                    {
                        DisplayText = capture.Result,
                        Value = capture.Value,
                        RawText = capture.Result,
                        BoundingBox = capture.BoundingBox,
                        SheetIndex = capture.PageIndex,
                        RowId = capture.Index,
                        FreetextLineIndex = capture.LocalLineIndex,
                        StartsAtSegment = (capture).StartsAtSegment,
                        EndsAtSegment = (capture).EndsAtSegment,
                        CharIndex = (capture).CharIndex,
                        StrategyId = stack.StrategyIndex,
                        Index = 0
                    };
                    if (stack.Captures.Count > 1)
                    {
                        for (int i = 1; i < stack.Captures.Count; i++)
                        {
                            var c = stack.Captures[i];
                            // The key is built from c, so each later capture in a stack is
                            // appended unless the same fragment was already seen.
                            var desc1 = string.Format("   Page {0}, Line {1}, Row {2}: {3} ({4}:{5})", c.PageIndex, c.LocalLineIndex, c.Index, c.Value, c.Deviation, c.Result);
                            // Later captures are keyed without the box, and the set is shared
                            // across stacks. A fragment already taken into an earlier stack is
                            // therefore skipped here and adds nothing to raw or display text.
                            if (!results.Contains(desc1))
                            {
                                results.Add(desc1);
                                res2.RawText += " " + c.Result;

                                // Each box grows by 50 on every side, so two boxes join when both
                                // their horizontal and vertical gaps are under 100. For example, a
                                // box ending at X=10 and one starting at X=100 give inflated edges
                                // 60 and 50, which overlap. Because the union replaces res2's box,
                                // later captures are tested against the grown box.
                                Rectangle r1 = Rectangle.Inflate(res2.BoundingBox, 50, 50);
                                Rectangle r2 = Rectangle.Inflate(c.BoundingBox, 50, 50);
                                if (r1.IntersectsWith(r2))
                                {
                                    // Only nearby captures reach the display text, while RawText
                                    // above gets every new fragment regardless of distance.
                                    res2.DisplayText += " " + c.Result;
                                    res2.BoundingBox = Rectangle.Union(res2.BoundingBox, (c).BoundingBox);
                                }
                            }
                        }
                    }
                    // The row index of the first capture selects the row in resultTable, and the
                    // cell in resultColumn, cast to string, replaces the captured value.
                    if (!string.IsNullOrEmpty(resultColumn))
                    {
                        var rowId = res2.RowId;
                        var val = (string)_catdb.Tables[resultTable].Rows[rowId][resultColumn];
                        res2.Value = val;
                        desc += " rowId=" + rowId + " '" + val + "': " + res2.RawText;
                    }
                    if (verbose)
                    {
                        _t.trace("simpleResultToLookupMatch", desc);
                    }
                    // Post-processing runs after the table lookup, so blank removal and purging
                    // apply to the looked-up value.
                    doPostProcessing(postProcessingSettings, res2);
                    // The first kept match supplies the result's own fields and also becomes
                    // Alternatives[0] with Index 0; later matches get their position in the list
                    // as Index.
                    if (oResult == null)
                    {
                        oResult = new SearchResult
                        {
                            DisplayText = res2.DisplayText,
                            Value = res2.Value,
                            RawText = res2.RawText,
                            BoundingBox = res2.BoundingBox,
                            SheetIndex = res2.SheetIndex,
                            RowId = res2.RowId,
                            FreetextLineIndex = res2.FreetextLineIndex,
                            StartsAtSegment = res2.StartsAtSegment,
                            EndsAtSegment = res2.EndsAtSegment,
                            CharIndex = res2.CharIndex,
                            StrategyId = res2.StrategyId
                        };
                        oResult.Alternatives.Add(res2);
                    }
                    else
                    {
                        res2.Index = oResult.Alternatives.Count;
                        oResult.Alternatives.Add(res2);
                    }
                }
            }
            return oResult;
        }

        /// <summary>
        /// Differs from SimpleResultToLookupMatch in three ways. Every stack builds its candidate
        /// before the duplicate check, and the key includes the merged display text. A candidate
        /// whose box overlaps an accepted one can also be dropped.
        /// </summary>
        internal SearchResult TableResultToLookupMatch(DataSet _catdb, PostProcessingConfig postProcessingSettings, SimpleSearchResult oSimpleResult, string resultTable, string resultColumn, bool dumpStrategies, bool verbose)
        {
            SearchResult oResult = null;

            if (oSimpleResult.CaptureStacks == null)
            {
                return null;
            }

            var results = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

            // Mirrors the accepted alternatives for the overlap search below.
            List<BRAROZO.X4D.SearchField2.Interface.SimpleMatch> matches = new List<BRAROZO.X4D.SearchField2.Interface.SimpleMatch>();

            // Alternatives
            // Capture strategies and more capture representatives (search different parts of a line).
            foreach (CaptureStack stack in oSimpleResult.CaptureStacks)
            {
                if (stack.Captures.Count == 0)
                {
                    continue;
                }

                // Collapse captures from different strategies that identify matches at the same location 
                var capture = (stack.Captures[0]);

                // description gathers all fragments of the stack for the verbose candidate trace,
                // and candidateAdditional gathers the text of their boxes.
                string description = string.Format("Page {0}, Line {1}, RowId {2}: {3}", capture.PageIndex, capture.LocalLineIndex, capture.Index, capture.Result);
                var candidateAdditional = capture.BoundingBox.ToString();

                var res2 = new SimpleMatch
                {
                    DisplayText = capture.Result,
                    Value = capture.Value,
                    RawText = capture.Result,
                    BoundingBox = capture.BoundingBox,
                    SheetIndex = capture.PageIndex,
                    FreetextLineIndex = capture.LocalLineIndex,
                    StartsAtSegment = (capture).StartsAtSegment,
                    EndsAtSegment = (capture).EndsAtSegment,
                    CharIndex = (capture).CharIndex,
                    StrategyId = stack.StrategyIndex,
                    RowId = capture.Index,
                    Index = 0
                };
                // Every later capture goes into RawText and the trace text without a key check,
                // unlike the simple mapping.
                for (int i = 1; i < stack.Captures.Count; i++)
                {
                    var c = stack.Captures[i];
                    description += " " + c.Result;

                    res2.RawText += " " + c.Result;

                    // When the first capture's box sits at the origin (0,0), the next located
                    // capture's box replaces it whole; that capture's text then reaches RawText
                    // but not DisplayText.
                    if (res2.BoundingBox.Location.IsEmpty && !c.BoundingBox.Location.IsEmpty)
                    {
                        res2.BoundingBox = c.BoundingBox;
                    }
                    else
                    {
                        // Boxes grow by 100 sideways and 50 up and down, so fragments join across
                        // horizontal gaps under 200 and vertical gaps under 100.
                        Rectangle r1 = Rectangle.Inflate(res2.BoundingBox, 100, 50);
                        Rectangle r2 = Rectangle.Inflate(c.BoundingBox, 100, 50);
                        if (r1.IntersectsWith(r2))
                        {
                            // Keeps the display text in left-to-right order: a fragment further
                            // right is appended, and one at the same X or to the left is
                            // prepended. For example, "12" at X=300 followed by "AB" at X=100
                            // gives "AB 12".
                            if (c.BoundingBox.X > res2.BoundingBox.X)
                            {
                                res2.DisplayText += " " + c.Result;
                            }
                            else
                            {
                                res2.DisplayText = c.Result + " " + res2.DisplayText;
                            }
                            res2.BoundingBox = Rectangle.Union(res2.BoundingBox, c.BoundingBox);
                        }
                    }
                    candidateAdditional += c.BoundingBox.ToString();
                }

                // The key includes the capture object's string form and the final display text, so
                // stacks at the same page, line and row still differ when their merged text
                // differs.
                string desc = string.Format("Page {0}, Line {1}, RowId {2}: {3} ({4}:{5})", capture.PageIndex, capture.LocalLineIndex, capture.Index, capture, capture.Deviation, res2.DisplayText);
                if (verbose)
                {
                    _t.trace("tableResultToLookupMatch", "candidate " + description + ", " + candidateAdditional);
                    if (!string.IsNullOrEmpty(resultTable))
                    {
                        var rowId = capture.Index;
                        // Row dumps go only to the trace and skip row 0; each cell of the row is
                        // cast to string and joined with semicolons.
                        if (rowId > 0)
                        {
                            var valrow = resultTable + "[row " + rowId + "]: ";
                            foreach (var col in _catdb.Tables[resultTable].Columns)
                            {
                                var val = _catdb.Tables[resultTable].Rows[rowId][col.Name];
                                valrow += (string)val + ";";
                            }
                            _t.trace("tableResultToLookupMatch", valrow);
                        }
                    }
                }

                // A key already seen, compared ignoring case, drops the candidate after its trace
                // lines have been written.
                if (results.Contains(desc))
                {
                    if (verbose)
                    {
                        _t.trace("tableResultToLookupMatch", "... skip");
                    }
                    continue;
                }
                results.Add(desc);

                if (!string.IsNullOrEmpty(resultColumn))
                {
                    var rowId = capture.Index;
                    var val = _catdb.Tables[resultTable].Rows[rowId][resultColumn];
                    res2.Value = (string)val;
                    desc += " rowId=" + rowId + " '" + (string)val + "': " + res2.RawText;
                }
                if (verbose)
                {
                    _t.trace("tableResultToLookupMatch", desc);
                }
                doPostProcessing(postProcessingSettings, res2);

                if (oResult == null)
                {
                    oResult = new SearchResult
                    {
                        DisplayText = res2.DisplayText,
                        Value = res2.Value,
                        RawText = res2.RawText,
                        BoundingBox = res2.BoundingBox,
                        SheetIndex = res2.SheetIndex,
                        RowId = res2.RowId,
                        FreetextLineIndex = res2.FreetextLineIndex,
                        StartsAtSegment = res2.StartsAtSegment,
                        EndsAtSegment = res2.EndsAtSegment,
                        CharIndex = res2.CharIndex,
                        StrategyId = res2.StrategyId
                    };
                    oResult.Alternatives.Add(res2);
                    matches.Add(res2);
                }
                else
                {
                    // res2.Index is still 0 here, so only stored matches with Index 0 are
                    // compared, which is just the first one. A candidate whose uninflated box
                    // intersects it is skipped, but its key stays in the set.
                    SimpleMatch existing = matches.Find(m => m.BoundingBox.IntersectsWith(res2.BoundingBox) && m.Index == res2.Index);
                    if (existing == null)
                    {
                        res2.Index = oResult.Alternatives.Count;
                        oResult.Alternatives.Add(res2);
                        matches.Add(res2);
                    }
                    else if (verbose) {
                        _t.trace("tableResultToLookupMatch", "... skip");
                    }
                }
            }
            return oResult;
        }

        /// <summary>
        /// Changes only res2.Value in place, so DisplayText and RawText keep their spaces and
        /// purged characters; null settings leave the match unchanged.
        /// </summary>
        private void doPostProcessing(PostProcessingConfig postProcessingSettings, SimpleMatch res2)
        {
            if (postProcessingSettings == null)
            {
                return;
            }

            // Only the space character is removed; for example, "12 34" becomes "1234".
            if (postProcessingSettings.RemoveBlanks)
            {
                if (!string.IsNullOrEmpty(res2.Value))
                {
                    res2.Value = res2.Value.Replace(" ", "");
                }
            }

            // Each character listed in PurgeChars is removed wherever it occurs, one character at
            // a time; for example, PurgeChars "-/" turns "12-34/5" into "12345".
            if (!string.IsNullOrEmpty(postProcessingSettings.PurgeChars))
            {
                foreach (var c in postProcessingSettings.PurgeChars)
                {
                    res2.Value = res2.Value.Replace(c.ToString(), "");
                }
            }
        }

        /// <summary>
        /// Holds only the delegate passed to the MatchMapper constructor.
        /// </summary>
        [ComVisible(false)]
        class TraceServiceFake
        {
            internal Action<string, string> trace;
        }
    }
}
