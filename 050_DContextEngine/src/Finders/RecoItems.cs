/*
 * Collects text items found by a pattern search over a CAT free-text document and keeps a bounding
 * box around them. The search constructor runs the pattern with segment-aware options. It filters
 * matches by page, top position and segment boundaries, and wraps each kept match as an item. Add
 * grows the top, left, bottom and right fields, while Remove rebuilds them from the remaining
 * items. Other members derive line numbers from the items, merge or clone lists, expand the
 * covered lines into one item per segment, and tag items with user names by their horizontal
 * overlap with a header box.
 */
using System.Collections.Generic;
using System;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.RegularExpressions;
using System.Drawing;
using DContextEngine.Finders;

namespace DContextEngine.Finders
{
  
    public class RecoItems : List<IRecoItem>
    {
        /// <summary>
        /// Cache for CompleteLine, filled on first read and never cleared, so items added or
        /// removed later do not show up in it.
        /// </summary>
        List<IRecoItem> pCompleteLine = null;
        CFreeText _RecoText;
        /// <summary>
        /// While true, AdjustLineNumbers returns at once and the line indices taken from the
        /// matches stay as they are.
        /// </summary>
        bool _LineNumbersByCAT = true;
        /// <summary>
        /// Recomputes each item's Line from the free text through LineNumber. A negative Page
        /// repeats this for every page of the document; otherwise only items on that page change.
        /// </summary>
        internal void AdjustLineNumbers(int Page)
        {
            if (_LineNumbersByCAT)
                return;
            if( Page<0 ) {
                for( int i=0;i<_RecoText.FreeText.Pages.Count;i++)
                    AdjustLineNumbers(i);
            }
            else {
                foreach( IRecoItem ri in this) {
                    if (ri.Page !=Page ) {
                        continue;
                    }
                    ri.Line = _RecoText.LineNumber(ri);
                }
            }
        }


        /// <summary>
        /// Sets each item's Line to the common line index of the first free-text segment inside its
        /// bounding box on its page. Items with no such segment keep their line, and nothing
        /// happens without a free text.
        /// </summary>
        internal void AdjustLineNumbersWithFreetext(int Page)
        {
            if (_RecoText == null)
                return;
            foreach (IRecoItem ri in this)
            {
                var objSegs = _RecoText.FreeText.Pages[ri.Page].GetSegments(ri.BoundingBox);
                if (objSegs == null)
                {
                    continue;
                }
                if (objSegs.Count == 0)
                {
                    continue;
                }
                ri.Line = objSegs[0].CommonLineIndex;
            }
        }


        protected CFreeText RecoText
        {
            get { return _RecoText; }
        }

        internal int Top { get { return top; } }
        internal int Left { get { return left; } }
        internal int Bottom { get { return bottom; } }
        internal int Right { get { return right; } }
        internal int Line
        {
            get
            {
                int iMin = 1000;
                if (this.Count == 0)
                    return -1; // Empty 
                foreach (IRecoItem ri in this)
                {
                    if(ri.Value.Length==0) { 
                        continue;
                    }
                    if (ri.BoundingBox.IsEmpty)
                    { 
                        continue;
                    }
                    iMin = Math.Min(iMin, ri.Line);
                }
                return iMin;
            }
        }
        /// <summary>
        /// The box starts inverted, with top and left at int.MaxValue and bottom and right at 0, so
        /// the first Add sets all four edges.
        /// </summary>
        protected int top = int.MaxValue;
        protected int left = int.MaxValue;
        protected int bottom = 0;
        protected int right = 0;

        internal RecoItems(CFreeText Ft)
        { _RecoText = Ft; }


        /// <summary>
        /// A PageNum below 0 keeps matches from every page and also skips the Top check; otherwise
        /// only matches on that page whose box starts at or below Top are kept.
        /// </summary>
        internal RecoItems(CFreeText Ft, int PageNum, int Top, string RegExp, bool IgnoreLeft, bool IgnoreRight, string ClassifierPrefix, bool WholeInput)
        {
            _RecoText = Ft;
            Options opt = null;
            Ft.SetRecoFromPrefix(ClassifierPrefix);

            // Line breaks are removed so that a pattern written over several lines is matched as
            // one expression.
            if (RegExp.Contains("\r\n"))
                RegExp = RegExp.Replace("\r\n", "");

            Regex rx = RegBase.CATRegEx;
            if (opt == null)
            {
                // Default options: input whitespace is ignored, matches cover whole segments, stay
                // within one line and allow a gap size of up to 300.
                opt = new Options();
                opt.IgnoreInputWhitespace = true;
                opt.Boundaries.WholeSegments = true;
                opt.WithinLine = true;
                opt.MaxGapSize = 300;
            }
            // Disabling a boundary lets a match begin or end inside a segment; the loop below then
            // also skips the matching StartsAtSegment or EndsAtSegment check.
            if (IgnoreLeft)
                opt.Boundaries.Start = BRAROZO.X4D.CAT.FreeText.Boundary.bDisabled;
            if (IgnoreRight)
                opt.Boundaries.Stop = BRAROZO.X4D.CAT.FreeText.Boundary.bDisabled;
            MatchCollection matches = rx.Matches(Ft.FreeText, RegExp, opt);
            foreach (Match m in matches)
            {
                if (PageNum >= 0)
                {
                    if (m.PageIndex != PageNum)
                    {
                        continue;
                    }
                    if (m.BoundingBox.Top < Top)
                    {
                        continue;
                    }
                }
                if (!IgnoreLeft)
                    if (m.StartsAtSegment == false)
                    {
                        continue;
                    }
                if (!IgnoreRight)
                    if (m.EndsAtSegment == false)
                    {
                        continue;
                    }
                // Matches whose Value differs from their string form are dropped.
                if (m.Value != m.ToString())
                {
                    continue;
                }
                // Start is the character offset of the match from the first segment of its line on
                // its page.
                int Start = m.CharIndex - Ft.Pages[m.PageIndex].Lines[m.LocalLineIndex].Segments[0].CharIndex;
                string sStringValue = m.Value ;
                // Only the first value loses its spaces; the other two keep the match text, so "12
                // 345" is stored as "12345" alongside "12 345".
                sStringValue = sStringValue.Replace(" ", "");
                IRecoItem ri = new RecoItemClass(sStringValue, m.Value, m.Value, m.PageIndex, m.CommonLineIndex,Start,m.StartsAtSegment,m.EndsAtSegment,m.BoundingBox,-1,m.Deviation);
                this.Add(ri);
            }
            this.AdjustLineNumbers(PageNum);
        }


        

        /// <summary>
        /// Deep copy: every item is cloned and the box edges are copied, but the CompleteLine cache
        /// is not.
        /// </summary>
        public RecoItems Clone()
        {
            RecoItems Clone = new RecoItems(this.RecoText);
            foreach (IRecoItem ri in this)
                Clone.Add(ri.Clone());
            Clone.top = this.top;
            Clone.bottom = this.bottom;
            Clone.right= this.right;
            Clone.left = this.left;
            return Clone;
        }

        /// <summary>
        /// Returns the first item that the search item regards as equal through EqualInReco, or
        /// null.
        /// </summary>
        IRecoItem MatchingItem(IRecoItem SearchItem)
        {
            foreach (IRecoItem ri in this)
                if (SearchItem.EqualInReco(ri))
                    return ri;
            return null;

        }
        /// <summary>
        /// Appends each item that has no match, then copies its users into the matching or newly
        /// added item. Because items added earlier in the same call can match later ones, equal
        /// items within AppendList collapse into one.
        /// </summary>
        public void Merge(List<IRecoItem> AppendList)
        {
            foreach (IRecoItem ri in AppendList)
            {
                IRecoItem mItem = this.MatchingItem(ri);
                if (mItem == null)
                {
                    mItem = ri;
                    Add(mItem);
                }
                foreach(string User in ri.Users )
                    mItem.Users.Add(User);
            }
        }

        /// <summary>
        /// Position of the first item with the same page, line and all four edges, or -1 for null
        /// or no match; values are not compared.
        /// </summary>
        public int Index(IRecoItem Item)
        {
            if (Item == null)
                return -1;
            for (int i = 0; i < this.Count; i++)
            {
                if (this[i].Page != Item.Page) continue;
                if (this[i].Line != Item.Line) continue;
                if (this[i].Left != Item.Left) continue;
                if (this[i].Top != Item.Top) continue;
                if (this[i].Right != Item.Right) continue;
                if (this[i].Bottom != Item.Bottom) continue;
                return i;
            }
            return -1;
        }
     
        /// <summary>
        /// This hides List.Add, so the box is updated only when Add is called through a RecoItems
        /// reference. For example, a first item with Top 10, Left 20, Bottom 30 and Right 40 sets
        /// exactly that box, and a second item with Top 5 only lowers top to 5.
        /// </summary>
        public void Add(IRecoItem Item)
        {
            base.Add(Item);
            if (Item.Top < top) top = Item.Top;
            if (Item.Left < left) left = Item.Left;
            if (Item.Bottom > bottom) bottom = Item.Bottom;
            if (Item.Right > right) right = Item.Right;
        }
        /// <summary>
        /// Rebuilds the box from scratch; an empty list gets the inverted starting values back.
        /// </summary>
        void InitBox()
        {
            top = int.MaxValue;
            left = int.MaxValue;
            bottom = 0;
            right = 0;
            foreach (IRecoItem Item in this)
            {
                if (Item.Top < top) top = Item.Top;
                if (Item.Left < left) left = Item.Left;
                if (Item.Bottom > bottom) bottom = Item.Bottom;
                if (Item.Right > right) right = Item.Right;
            }
        }
      
        /// <summary>
        /// A removal can shrink the box, which the growing-only update in Add cannot express, so
        /// the box is rebuilt.
        /// </summary>
        public void Remove(int Index)
        {
            RemoveAt(Index);
            InitBox();
        }
        /// <summary>
        /// Smallest Line of all items, empty ones included, or -1 for an empty list.
        /// </summary>
        private int TopLine
        {
            get
            {
                int Result = int.MaxValue;
                foreach (IRecoItem ri in this)
                    if (ri.Line < Result) Result = ri.Line;
                if (Result == int.MaxValue) Result = -1;
                return Result;
            }
        }

        /// <summary>
        /// Builds one item per segment on every line from TopLine up to the Line of the last item,
        /// all taken from the page of the first item. The result is built on the first read and
        /// then cached.
        /// </summary>
        internal List<IRecoItem> CompleteLine
        {
        get
        {
            if( pCompleteLine != null)
                return pCompleteLine;
            pCompleteLine = new List<IRecoItem>();

            if (this.Count < 1)
                return pCompleteLine;
            int iRecoLastLineNumber = this[this.Count - 1].Line;
            int firstLine= this.TopLine;
            int page = this[0].Page;
            int lineOffset = RecoText.Pages[page].Lines[0].Segments[0].CommonLineIndex;
            for (int i = firstLine; i <= iRecoLastLineNumber; i++)
            {
                BRAROZO.X4D.CAT.FreeText.Line line = RecoText.Pages[page].Lines[i - lineOffset];
                foreach (BRAROZO.X4D.CAT.FreeText.Segment s in line.Segments)
                {
                    int iStart = s.Index;
                    IRecoItem ri = new RecoItemClass(s.Value, s.Value, s.Value, page, i, iStart, s.StartsAtSegment, s.EndsAtSegment, s.BoundingBox,-1,-1);
                    pCompleteLine.Add(ri);
                }
            }
            return pCompleteLine;
        }
        }



        /// <summary>
        /// Asks the type handler of the region at QUIndex whether the item at FieldIndex matches
        /// it, and logs the accepted value.
        /// </summary>
        internal bool IsFieldQunatityUnit(VarArray<RegionDefinition> SearchFields, int FieldIndex, int QUIndex)
        {
            IRecoItem FieldText = this[FieldIndex];
            RegionDefinition rd = SearchFields[QUIndex];
            // Get the Quantity Unit Item from the line 
            if (rd.TypeHandler.MatchValue(rd, FieldText))
            {
                modDebug.log_debug3("IsFieldQuantityUnit", "Accept " + FieldText.Value + " for " + rd.Name);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Adds UserName to the items lying under the header column. A header box starting at
        /// position 0 is ignored, and then every item gets the user.
        /// </summary>
        public void AddUser(string UserName, Rectangle HeaderBox)
        {
            if (HeaderBox.Left == 0)
            {
                Logger.Log("Header not used for user " + UserName + " because box begins at position 0");
                foreach (IRecoItem ri in this)
                {
                    Logger.Log("Value " + ri.Value + " of Line " + ri.Line + " accepted for of column " + UserName + "");
                    ri.Users.Add(UserName);

                }
                return;
            }
            foreach (IRecoItem ri in this)
            {
                // Only horizontal overlap counts, since the test box takes the item's left and
                // right with the header's top and height. A header spanning 100 to 150 accepts an
                // item spanning 140 to 200, but an item starting at 150 only touches the header
                // and is rejected.
                Rectangle rc = new Rectangle(ri.Left, HeaderBox.Top, ri.Right - ri.Left, HeaderBox.Height);
                if (rc.IntersectsWith(HeaderBox))
                {
                    Logger.Log("Value " + ri.Value + " of Line " + ri.Line + " matches header of column " + UserName + "");
                    ri.Users.Add(UserName);
                }
                else
                    Logger.Log("Value " + ri.Value + " of Line " + ri.Line + " rejected by header of column " + UserName + "");
            }
        }
    }
}
