/*
 * Wraps a recognition free-text result to derive per-page baseline rows and to map boxes or points
 * to line numbers, character offsets and segments. It also defines a reco item record that scores
 * how well a recognized string matches a database string, and comparers that order such items by
 * position. Baselines are built from every recognizer's lines, switching the current recognizer
 * for each and restoring the name and alias found beforehand. ContextLineNumber then maps a box
 * bottom onto those sorted baselines. RecoItemClass derives its quality from a given deviation or
 * from a Levenshtein value over the longer of its two strings.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.FreeText;
using System.Drawing;
using Zendelor.DRecoResult.Interop;

namespace DContextEngine.Finders {
    using Line = BRAROZO.X4D.CAT.FreeText.Line;
    public class CFreeText : IDisposable {
        private FreeText X4DFreeText = null;
        private int X4DHash = 0;
        /// <summary>
        /// One list per page of distinct line-bottom y values, sorted ascending and thinned so
        /// close rows merge; filled by InitBaseLines.
        /// </summary>
        private List<List<int>> _BaseLines = null;

        /// <summary>
        /// The value's hash is stored next to the text; a new instance starts at 0, so a value
        /// whose hash is 0 returns before the text is stored. Baselines are built eagerly here when
        /// a text is present.
        /// </summary>
        internal CFreeText(FreeText Ft) {
            int hash = 0;
            hash = Ft.Value.GetHashCode();
            if (this.X4DHash == hash)
                return;

            this.X4DFreeText = Ft;
            this.X4DHash = hash;

            if (this.X4DFreeText == null)
                return;

            InitBaseLines();
        }


        internal FreeText FreeText { get { return this.X4DFreeText; } }

        public List<List<int>> BaseLines {
            get {
                // Built lazily on first read when the constructor did not build them.
                if (this._BaseLines == null)
                    InitBaseLines();
                return this._BaseLines;
            }
        }

        /// <summary>
        /// Collects line bottoms that carry at least one usable character, then merges bottoms
        /// lying closer than 40% of the page's average line height. A list that already has entries
        /// is kept as is; an empty one is rebuilt.
        /// </summary>
        void InitBaseLines() {
            if (this._BaseLines != null && this._BaseLines.Count > 0) return;
            this._BaseLines = new List<List<int>>();
            // Per page, the summed heights of every accepted line from every recognizer, used
            // below for the average line height.
            List<long> sumOfBaseLineHeight= new List<long>();
            for(int j = 0 ; j < this.X4DFreeText.Pages.Count ; ++j) {
                this._BaseLines.Add(new List<int>());
                sumOfBaseLineHeight.Add(0);
            }

            // Saved so the loop below, which switches recognizer names, can put the selection back
            // afterwards.
            string orgReco = this.X4DFreeText.CurrentRecoName;
            string aliasInProcess = this.CurrentRecoAlias;
            for(int i = 0 ; i < X4DFreeText.RecoNames.Count() ; ++i) {
                string RecoName = X4DFreeText.RecoNames[i];
                // Pages and lines are read while each recognizer name is current in turn, so
                // bottoms from all recognizers end up in one per-page list.
                if (RecoName != this.X4DFreeText.CurrentRecoName) this.X4DFreeText.CurrentRecoName = RecoName;
                for(int p = 0 ; p < this.X4DFreeText.Pages.Count ; ++p) {
                    // Characters whose right edge is past 99% of the page width are ignored; for a
                    // 2000-wide page the limit is 1980.
                    int lineThreshold = this.X4DFreeText.Pages[p].BoundingBox.Width * 99 / 100;
                    for(int l = 0 ; l < this.X4DFreeText.Pages[p].Lines.Count ; ++l) {
                        Line line = this.X4DFreeText.Pages[p].Lines[l];
                        // A single-segment, single-character line is skipped outright when that
                        // character is rejected, is one of the listed marks, or lies past the
                        // width limit.
                        if (line.Segments.Count == 1)
                            if(line.Value.Length ==1) {
                                int index = line.CharIndex;
                                FuzzyChar fc = this.X4DFreeText.GetFuzzyChar(index);
                                if(fc.IsRejected) continue;
                                if ("'ヽ｜,\t-".Contains(fc.Value)) continue;
                                if (fc.BoundingBox.Right > lineThreshold) continue;
                                if ("'".Contains(fc.Value)) continue;
                            }
                        bool foundValidBaseline = false;
                        // Any other line needs at least one character that is not rejected, not a
                        // listed mark and within the width limit; otherwise it adds no baseline.
                        for(int index = line.CharIndex; index < line.CharIndex + line.Length; ++index) {
                            FuzzyChar fc = this.X4DFreeText.GetFuzzyChar(index);
                            if(fc.IsRejected) continue;
                            if ("'ヽ｜,\t-".Contains(fc.Value)) continue;
                            if (fc.BoundingBox.Right > lineThreshold) continue;
                            foundValidBaseline = true;
                            break;
                        }
                        if(!foundValidBaseline) continue;
                        int line_bottom = line.BoundingBox.Bottom;
                        // Height is summed for every accepted line, but a bottom is stored only
                        // once per page, so repeated bottoms from several recognizers raise the
                        // average.
                        sumOfBaseLineHeight[p] += line.BoundingBox.Height;
                        if(!this._BaseLines[p].Contains(line_bottom))
                            this._BaseLines[p].Add(line_bottom);
                    }
                }
            }
            // Restores the recognizer name only when one was set and it changed, and re-applies
            // the saved alias when it was not null.
            string orgReco2 = this.X4DFreeText.CurrentRecoName;
            if(orgReco != null && orgReco2 != orgReco) this.X4DFreeText.CurrentRecoName = orgReco;
            if(aliasInProcess != null) this.X4DFreeText.CurrentRecoAlias = aliasInProcess;
            for(int p =0; p < this.X4DFreeText.Pages.Count ; ++p) {
                _BaseLines[p].Sort();
                int numBLines = _BaseLines[p].Count;
                long avgHeight = 0;
                if(numBLines > 0)
                    avgHeight = sumOfBaseLineHeight[p] / numBLines;
                // Repeatedly finds the smallest gap between neighbouring baselines and drops the
                // upper of the pair until that gap exceeds 40% of the average height. Example with
                // average 30 and bottoms 100,105,108,140: gaps seen are 32 and 3, so 105 is
                // removed; then the only gap is 32, and 320 > 120 ends the loop.
                while(true) {
                    int  minFound = 1000000;
                    int indexGap  = -1;
                    // The loop stops at i > 1, so the gap between the first two baselines is never
                    // measured; with fewer than three baselines minFound stays 1000000 and the
                    // loop ends at once.
                    for(int i= BaseLines[p].Count-1; i >1; --i) {
                        int lineGap = BaseLines[p][i] - BaseLines[p][i-1];
                        // Scanning from the bottom, a later equal gap does not replace an earlier
                        // one, so ties keep the lowest pair on the page.
                        if(lineGap >= minFound) continue;
                        minFound = lineGap;
                        indexGap  = i;
                    }
                    if(minFound*10 > avgHeight*4) {
                        break;
                    }
                    _BaseLines[p].RemoveAt(indexGap-1);
                }
            }
        }

        public string CurrentRecoName {
            get { return this.X4DFreeText.CurrentRecoName; }
            // With exactly one recognizer the value is ignored and that one is selected; otherwise
            // an unchanged name is a no-op and a name not in RecoNames throws.
            set {
                if (this.X4DFreeText.RecoNames.Count == 1) {
                    this.X4DFreeText.CurrentRecoName = this.X4DFreeText.RecoNames[0];
                    return;
                }
                if (value == this.X4DFreeText.CurrentRecoName)
                    return;

                if (this.X4DFreeText.RecoNames.Contains(value)) {
                    this.X4DFreeText.CurrentRecoName = value;
                } else
                    throw new Exception("Cannot switch to RecoName " + value + ". The name is not in the list of reco names for this freetext!");
            }
        }

        public string CurrentRecoAlias {
            get { return this.X4DFreeText.CurrentRecoAlias; }
        }

        /// <summary>
        /// An empty prefix falls back to the global classifier prefix. The first alias that starts
        /// with the prefix, compared in upper case, becomes the current alias; if none matches, the
        /// prefix is mapped to a classifier name and that name is selected when it is among
        /// RecoNames.
        /// </summary>
        public void SetRecoFromPrefix (string RecoPrefix) {
            if(string.IsNullOrEmpty(RecoPrefix))
                RecoPrefix = ContextGlobals.gClassifierPrefix;
            ReadOnlyCollection<string>  aliases = FreeText.GetRecoAliases();
            string bestAlias=null;
            if(!string.IsNullOrEmpty(RecoPrefix)) {
                foreach(string a in aliases) {
                    if(!a.ToUpper().StartsWith(RecoPrefix.ToUpper())) continue;
                    bestAlias = a;
                    break;
                }
            }
            if(!string.IsNullOrEmpty(bestAlias)) {
                if(bestAlias != FreeText.CurrentRecoAlias)
                    FreeText.CurrentRecoAlias = bestAlias;
                return;
            }
            string classifierName = Externals.GetClassifierFromPrefix(RecoPrefix);
            int numClassifiers = FreeText.RecoNames.Count;
            for(int i = 0 ; i < numClassifiers ; ++i) {
                string classifier = FreeText.RecoNames[i];
                if(classifier != classifierName) continue;
                // The name is not reassigned when the current alias already equals the classifier
                // name.
                if(this.FreeText.CurrentRecoAlias != classifierName)
                    FreeText.CurrentRecoName = classifierName;
                break;
            }
        }

        public ReadOnlyCollection<string> RecoNames {
            get { return this.X4DFreeText.RecoNames; }
        }

        internal PageCollection Pages { get { return this.X4DFreeText.Pages; } }

        internal FuzzyChar GetFuzzyChar(int Idx) {
            return this.X4DFreeText.GetFuzzyChar(Idx);
        }

        /// <summary>
        /// Returns the index of the first baseline at or below the box bottom, or the last index
        /// when the box lies below all of them. With baselines 100,150,200: bottom 160 gives 2,
        /// bottom 100 gives 0, bottom 250 gives 2. A text with one baseline list uses it for every
        /// page number; an empty list gives -1.
        /// </summary>
        internal int ContextLineNumber(int PageNumber, Rectangle BoundingBox) {
            if (this._BaseLines == null)
                InitBaseLines();
            List<int> lst = null;
            if (this._BaseLines.Count == 1)
                lst = this._BaseLines[0];
            else
                lst = this._BaseLines[PageNumber];

            int y = BoundingBox.Bottom;
            for (int i = 0; i < lst.Count; i++) {
                if (y > lst[i])
                    continue;
                return i;
            }
            return (lst.Count - 1);
        }

        /// <summary>
        /// Picks the line whose box overlaps the given box over the greatest height and returns its
        /// common line index; ties keep the earlier line. An out-of-range page or no overlap gives
        /// -1.
        /// </summary>
        internal int LineNumber(int PageNumber, System.Drawing.Rectangle BoundingBox) {
            if (PageNumber >= this.Pages.Count)
                return -1;
            if (PageNumber < 0)
                return -1;
            BRAROZO.X4D.CAT.FreeText.Page p = this.FreeText.Pages[PageNumber];
            int overlapY = 0;
            int lineNo = -1;
            foreach (Line l in p.Lines) {
                Rectangle overlap = Rectangle.Intersect(l.BoundingBox, BoundingBox);
                if (overlap.IsEmpty)
                    continue;
                if (overlap.Height > overlapY) {
                    overlapY = overlap.Height;
                    lineNo = l.CommonLineIndex;
                }
            }
            return lineNo;
        }

        /// <summary>
        /// Uses the item's own page and bounding box.
        /// </summary>
        internal int LineNumber(IRecoItem Item) {
            return this.LineNumber(Item.Page, Item.BoundingBox);
        }

        /// <summary>
        /// Searches every line with the given common line index for the first segment, then the
        /// first character, that intersects the box, and returns that character's offset from its
        /// line's first character. No hit or an out-of-range page gives -1.
        /// </summary>
        internal int IndexInLine(int PageNo, int LineNo, Rectangle Box) {
            if (PageNo >= this.Pages.Count)
                return -1;
            if (PageNo < 0)
                return -1;
            BRAROZO.X4D.CAT.FreeText.Page p = this.FreeText.Pages[PageNo];
            for (int i = 0; i < p.Lines.Count; ++i) {
                Line line = p.Lines[i];
                if (line.CommonLineIndex != LineNo)
                    continue;
                for (int j = 0; j < line.Segments.Count; ++j) {
                    Segment seg = line.Segments[j];
                    if (!Box.IntersectsWith(seg.BoundingBox))
                        continue;
                    for (int k = 0; k < seg.FuzzyChars.Count; ++k) {
                        FuzzyChar fc = seg.FuzzyChars[k];
                        if (!Box.IntersectsWith(fc.BoundingBox))
                            continue;
                        return (fc.CharIndex - line.CharIndex);
                    }
                }
            }
            return -1;
        }

        /// <summary>
        /// Hit test by point: returns every segment containing (x, y) inside every line that also
        /// contains it. An out-of-range page gives an empty list, never null.
        /// </summary>
        internal List<Segment> GetSegments(int Page, int x, int y) {
            List<Segment> lstRet = new List<Segment>();
            if (Page >= this.Pages.Count)
                return lstRet;
            if (Page < 0)
                return lstRet;
            var p = this.FreeText.Pages[Page];
            foreach (Line l in p.Lines) {
                if (!(l.BoundingBox.Contains(x, y)))
                    continue;
                foreach (Segment s in l.Segments) {
                    if (!(s.BoundingBox.Contains(x, y)))
                        continue;
                    lstRet.Add(s);
                }
            }
            return lstRet;
        }



        #region IDisposable Members
        /// <summary>
        /// Disposes the wrapped text and clears the reference and hash.
        /// </summary>
        public void Dispose() {
            this.X4DFreeText.Dispose();
            this.X4DFreeText = null;
            this.X4DHash = 0;
        }

        #endregion
    }

    partial class RecoItemClass: IRecoItemWithExtras {
        /// <summary>
        /// Leaves page, box and index without values and quality at 0; the Page, BoundingBox, edge
        /// and Index getters read .Value and throw until those fields are assigned.
        /// </summary>
        protected RecoItemClass() { 
            this._PageNo = null;
            this._Box = null;
            this._Value = null;
            this._RecoValue = null;
            this._Quality = 0;
        }

        /// <summary>
        /// Quality is 1 minus deviation per character over the longer of DBValue and RecoValue; a
        /// negative deviation means the Levenshtein value of the two strings is used instead.
        /// Example: lengths 5 and 4 with deviation 1 give (5 - 1) / 5 = 0.8. When both strings are
        /// null or empty the quality stays -1.
        /// </summary>
        public RecoItemClass(string Value, string DBValue, string RecoValue, int PageNo, int LineNo, int Index, bool IsSegmentStart, bool IsSegmentEnd, Rectangle BoundingBox, int Row, double Deviation, int Strategy) {
            this._Strategy = Strategy;
            this._Value = Value;
            this._DBValue = DBValue;
            this._RecoValue = RecoValue;
            this._PageNo = PageNo;
            this._Box = BoundingBox;
            this._LineNo = LineNo;
            this._Index = Index;
            this._Row = Row;
            this._IsSegmentStart = IsSegmentStart;
            this._IsSegmentEnd = IsSegmentEnd;
            this._Quality = -1;
            int length=0;
            if(DBValue != null) length = DBValue.Length;
            if(RecoValue != null) length = Math.Max(length, RecoValue.Length);
            if(length == 0)
                return;
            double l = (double)length;
            if (Deviation >= 0)
                this._Quality = (l - Deviation) / l;
            else
                this._Quality = (l - ContextGlobals.LevenshteinValue(DBValue, RecoValue)) / l;
        }

        /// <summary>
        /// Same as the constructor above except that Strategy keeps its default of -1.
        /// </summary>
        public RecoItemClass(string Value, string DBValue, string RecoValue, int PageNo, int LineNo, int Index, bool IsSegmentStart, bool IsSegmentEnd, Rectangle BoundingBox, int Row, double Deviation) {
            this._Value = Value;
            this._DBValue = DBValue;
            this._RecoValue = RecoValue;
            this._PageNo = PageNo;
            this._Box = BoundingBox;
            this._LineNo = LineNo;
            this._Index = Index;
            this._Row = Row;
            this._IsSegmentStart = IsSegmentStart;
            this._IsSegmentEnd = IsSegmentEnd;
            this._Quality = -1;
            int length=0;
            if(DBValue != null) length = DBValue.Length;
            if(RecoValue != null) length = Math.Max(length, RecoValue.Length);
            if(length == 0)
                return;
            double l = (double)length;
            if (Deviation >= 0)
                this._Quality = (l - Deviation) / l;
            else
                this._Quality = (l - ContextGlobals.LevenshteinValue(DBValue, RecoValue)) / l;
        }

        public double MatchQuality {
            get { return this._Quality; }
            set { this._Quality = value; }
        }

        public int Strategy { get { return this._Strategy; } }

        /// <summary>
        /// Converts a Box into a Rectangle from its left, top, width and height.
        /// </summary>
        public System.Drawing.Rectangle Rectangle(Box Input) {
            return new Rectangle(Input.GetLeft(), Input.GetTop(), Input.GetWidth(), Input.GetHeight());
        }

        #region IRecoItem Members

        public string Value { 
            get { return this._Value; } 
            internal set { this._Value=value; } 
        }
        public string DBValue { get { return this._DBValue; } }

        public string RecoValue { get { return this._RecoValue; } }

        public Rectangle BoundingBox { get { return this._Box.Value; } }

        public int Top { get { return this._Box.Value.Top; } }

        public int Left { get { return this._Box.Value.Left; } }

        public int Bottom { get { return this._Box.Value.Bottom; } }

        public int Right { get { return this._Box.Value.Right; } }

        public int Page { 
            get { return this._PageNo.Value; } 
            internal set { this._PageNo = value; } 
        }

        /// <summary>
        /// Public counterpart of the internal Page setter.
        /// </summary>
        public void SetPageNo(int NewNo) {
            this._PageNo = NewNo;
        }

        public int Line { 
            get { return this._LineNo;} 
            set { this._LineNo = value; } 
        }
        public int Index { get { return this._Index.Value; } }
        public bool IsSegmentStart { get { return this._IsSegmentStart; } }
        public bool IsSegmentEnd { get { return this._IsSegmentEnd; } }
        public int Row { get { return this._Row; } }
        /// <summary>
        /// Passes -1 as deviation, so the new item computes a Levenshtein quality that is then
        /// overwritten with this item's quality. The user region set is the same HashSet instance,
        /// not a copy, and Strategy is left at -1.
        /// </summary>
        public IRecoItem Clone() {
            RecoItemClass r = new RecoItemClass(this.Value, this._DBValue, this._RecoValue, this._PageNo.Value, this._LineNo, this._Index.Value, this._IsSegmentStart, this._IsSegmentEnd, this._Box.Value, this.Row, -1);
            r._Quality = this._Quality;
            r.UserRegionNames = this.Users;
            r.Page = this.Page;
            return r;
        }

        /// <summary>
        /// Box area per character; a 100 by 20 box holding 5 characters gives 400. An empty value
        /// gives 0 rather than dividing by zero.
        /// </summary>
        public int CharSize {
            get {
                int numChars = this.Value.Length;
                if (numChars == 0) return 0;
                int area = this._Box.Value.Width * this._Box.Value.Height;
                return area / numChars;
            }
        }

        /// <summary>
        /// Copies the edges, line and value into a new field, using the page as the sheet index and
        /// always the front sheet side.
        /// </summary>
        public @field AsFieldClone() {
            @field f = new @field();
            f.Top = this.Top;
            f.Left = this.Left;
            f.Bottom = this.Bottom;
            f.Right = this.Right;
            f.SheetIndex = this.Page;
            f.SheetSide = Zendelor.DRID.Interop.ESheetSide.eFront;
            f.LineNo = this.Line;
            f.value = this.Value;
            return f;
        }

        #endregion

        protected Int32? _PageNo = null;
        protected Rectangle? _Box = null;
        protected string _Value = null;
        protected string _RecoValue = null;
        protected string _DBValue = null;
        protected int _LineNo = -1;
        protected Int32? _Index = null;
        /// <summary>
        /// Both public constructors overwrite this default, to -1 or to a computed score.
        /// </summary>
        protected double _Quality = 1;
        protected int _Row = -1;
        protected bool _IsSegmentStart = false;
        protected bool _IsSegmentEnd = false;
        protected int _Strategy = -1;

        /// <summary>
        /// Shared by reference with clones made by Clone, so adding a name through one item shows
        /// in the other.
        /// </summary>
        protected HashSet<string> UserRegionNames = new HashSet<string>();
        public HashSet<string> Users { get { return this.UserRegionNames; } }


        /// <summary>
        /// Items match when Equals holds, or when value, page and line are equal and the bounding
        /// boxes are equal.
        /// </summary>
        public bool EqualInReco(IRecoItem ToCompare) {
            if(this.Equals(ToCompare)) return true;
            if(this.Value != ToCompare.Value) return false;
            if(this.Page != ToCompare.Page) return false;
            if(this.Line != ToCompare.Line) return false;
            if(this.BoundingBox == ToCompare.BoundingBox) return true;
            if(this.Left == ToCompare.Left)
            if(this.Right == ToCompare.Right)
            if(this.Top == ToCompare.Top)
            if(this.Bottom == ToCompare.Bottom)
            if(this.Page == ToCompare.Page)
                return true;
            return false;
        }

        /// <summary>
        /// Orders by page, then line, then left, right, top and bottom edges; returns 0 only when
        /// all six match.
        /// </summary>
        public static int ComparePosition(IRecoItem Item1, IRecoItem Item2) {
            if(Item1.Page < Item2.Page) return -1;
            if(Item1.Page > Item2.Page) return 1;
            if(Item1.Line < Item2.Line) return -1;
            if(Item1.Line > Item2.Line) return 1;
            if(Item1.Left < Item2.Left) return -1;
            if(Item1.Left > Item2.Left) return 1;
            if(Item1.Right < Item2.Right) return -1;
            if(Item1.Right > Item2.Right) return 1;
            if(Item1.Top < Item2.Top) return -1;
            if(Item1.Top > Item2.Top) return 1;
            if(Item1.Bottom < Item2.Bottom) return -1;
            if(Item1.Bottom > Item2.Bottom) return 1;
            return 0;
        }

    }
    /// <summary>
    /// Orders by page, then right edge, then left, top and bottom, so items ending further left
    /// come first; any exception is rethrown unchanged.
    /// </summary>
    public class CompFieldsRight : IComparer<IRecoItem> {
        public int Compare(IRecoItem x, IRecoItem y) {
            try {
                // Page, Right, Left, Top, Bottom
                if (x.Page < y.Page) return -1;
                if (x.Page > y.Page) return 1;
                if (x.Right < y.Right) return -1;
                if (x.Right > y.Right) return 1;
                if (x.Left < y.Left) return -1;
                if (x.Left > y.Left) return 1;
                if (x.Top < y.Top) return -1;
                if (x.Top > y.Top) return 1;
                if (x.Bottom < y.Bottom) return -1;
                if (x.Bottom > y.Bottom) return 1;
                return 0;
            } catch (Exception ex) {
                String n = ex.StackTrace;
                throw;
            }
        }
    }

    /// <summary>
    /// Orders by page, then left edge, then right, top and bottom, so items starting further left
    /// come first.
    /// </summary>
    public class CompFieldsLeft : IComparer<IRecoItem> {
        public int Compare(IRecoItem x, IRecoItem y) {
            try {
                // Page, Left, Right, Top, Bottom
                if (x.Page < y.Page) return -1;
                if (x.Page > y.Page) return 1;
                if (x.Left < y.Left) return -1;
                if (x.Left > y.Left) return 1;
                if (x.Right < y.Right) return -1;
                if (x.Right > y.Right) return 1;
                if (x.Top < y.Top) return -1;
                if (x.Top > y.Top) return 1;
                if (x.Bottom < y.Bottom) return -1;
                if (x.Bottom > y.Bottom) return 1;
                return 0;
            } catch (Exception ex) {
                String n = ex.StackTrace;
                throw;
            }
        }
    }

    /// <summary>
    /// Compares horizontal centres as Left + Right, twice the centre, avoiding division and
    /// rounding; boxes 10–30 and 0–40 both give 40 and fall through to top and bottom.
    /// </summary>
    public class CompFieldsCentered : IComparer<IRecoItem> {
        public int Compare(IRecoItem x, IRecoItem y) {
            try {
                if (x.Page < y.Page) return -1;
                if (x.Page > y.Page) return 1;
                int xc = (x.Left + x.Right);
                int yc = (y.Left + y.Right);
                if (xc < yc) return -1;
                if (xc > yc) return 1;
                if (x.Top < y.Top) return -1;
                if (x.Top > y.Top) return 1;
                if (x.Bottom < y.Bottom) return -1;
                if (x.Bottom > y.Bottom) return 1;
                return 0;
            } catch (Exception ex) {
                String n = ex.StackTrace;
                throw;
            }
        }
    }

    /// <summary>
    /// Reading order: page, then line number, then left, right, top and bottom edges.
    /// </summary>
    public class CompFieldsLine : IComparer<IRecoItem> {
        public int Compare(IRecoItem x, IRecoItem y) {
            try {
                if (x.Page < y.Page) return -1;
                if (x.Page > y.Page) return 1;
                if (x.Line < y.Line) return -1;
                if (x.Line > y.Line) return 1;
                if (x.Left < y.Left) return -1;
                if (x.Left > y.Left) return 1;
                if (x.Right < y.Right) return -1;
                if (x.Right > y.Right) return 1;
                if (x.Top < y.Top) return -1;
                if (x.Top > y.Top) return 1;
                if (x.Bottom < y.Bottom) return -1;
                if (x.Bottom > y.Bottom) return 1;
                return 0;
            } catch (Exception ex) {
                String n = ex.StackTrace;
                throw;
            }
        }
    }

    /// <summary>
    /// Orders groups by their lowest bottom edge, so a group reaching further down the page sorts
    /// later; with equal bottoms the larger group comes first, and an empty group counts as bottom
    /// -1 and sorts first.
    /// </summary>
    internal class CompRecoItems : ICompFunc<List<IRecoItem>> {
        public int Compare(List<IRecoItem> x, List<IRecoItem> y) {
            int maxX = -1;
            foreach (IRecoItem i in x)
                maxX = Math.Max(maxX, i.Bottom);
            int maxY = -1;
            foreach (IRecoItem i in y)
                maxY = Math.Max(maxY, i.Bottom);
            if (maxX < maxY) return -1;
            if (maxX > maxY) return 1;
            if (x.Count > y.Count) return -1;
            if (x.Count < y.Count) return 1;
            return 0;
        }
    }
}
