/*
 * Orders and groups recognized amounts on a page. RecoString presents one recognized word as an
 * amount. AmountPosCompare sorts amounts by page, line and box edges, and CompAmountLines ranks
 * line groups by their bottom edge. AmountTable keeps per-line groups keyed in ascending order and
 * derives its bounds only when Init runs. It also holds a good-line count, which Denounce sets to
 * -1, and a reference line, which ResetRefLine sets back to -1.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Runtime.InteropServices;
using Zendelor.DContextEngine.Guard;
using Zendelor.DContextEngine.Tables;
using Zendelor.DRecoResult.Interop;
using Zendelor.DContext.Exceptions;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Only the base constructor gets the result; box and text come from word lookups with the
    /// given line index, which is also kept as TxtLine.
    /// </summary>
    class RecoString : RecoAmount // Dummy class to pass single words as amounts
    {
        private Box RecoBox;
        private string RecoText;
        private int PageNum;

        public RecoString(Pages RecoResult, int Page, int Line, int Word)
            : base(RecoResult, null)
        {
            RecoBox = Dft.GetWordBox(Page, Line, Word);
            RecoText = Dft.GetWordText(Page, Line, Word, 0);
            TxtLine = Line;
            PageNum = Page;
        }
        /// <summary>
        /// The page number is the one given to the constructor; the four edges below are read from
        /// the word box on every call.
        /// </summary>
        public override int PageNo { get { return PageNum; } }
        public override int Top { get { return RecoBox.GetTop() ; } }
        public override int Left { get { return RecoBox.GetLeft(); } }
        public override int Bottom { get { return RecoBox.GetBottom(); } }
        public override int Right { get { return RecoBox.GetRight(); } }
        public override string Value { get { return RecoText; } }
    }

    class AmountPosCompare : IComparer<RecoAmount>
    {
        public int Compare(RecoAmount Item1, RecoAmount Item2)
        {
            // Compares page, then line, then the top, bottom, left and right edges, each key only
            // breaking ties of the ones before it; 0 comes back only when all six values match.
            if (Item1.PageNo < Item2.PageNo)
                return -1;
            else if (Item1.PageNo > Item2.PageNo)
                return 1;
            else if (Item1.LineNo < Item2.LineNo)
                return -1;
            else if (Item1.LineNo > Item2.LineNo)
                return 1;
            else if (Item1.Top < Item2.Top)
                return -1;
            else if (Item1.Top > Item2.Top)
                return 1;
            else if (Item1.Bottom < Item2.Bottom)
                return -1;
            else if (Item1.Bottom > Item2.Bottom)
                return 1;
            else if (Item1.Left < Item2.Left)
                return -1;
            else if (Item1.Left > Item2.Left)
                return 1;
            else if (Item1.Right < Item2.Right)
                return -1;
            else if (Item1.Right > Item2.Right)
                return 1;
            else
                return 0;
        }
    }

    class CompAmountLines : ICompFunc<Amounts>
    {
        public int Compare(Amounts x, Amounts y)
        {
            // A lower bottom edge sorts first; on equal bottoms the group with more entries comes
            // first, e.g. bottoms 500 and 500 with counts 3 and 2 give -1.
            if (x.Bottom < y.Bottom)
                return -1;
            else if (x.Bottom > y.Bottom)
                return 1;
            else if (x.Count > y.Count)
                return -1;
            else if (x.Count < y.Count)
                return 1;
            else
                return 0;
        }
    }

    [ComVisible(false)]
    class AmountTable : SortedDictionary<int, TableAmounts>
    {
        private Box TableBox = new Box();
        public int GoodLines { get { return goodlines; } }
        public int LineDist { get { return linedist; } }
        internal int goodlines = 0;
        int linedist = 0;
        internal int refline = -1;	
		private int top = 0;
		private int left = 0;
		private int bottom = 0;
		private int right = 0;
        
        /// <summary>
        /// Builds the bounds as the union of all line boxes, starting from the first key's line and
        /// widening with each line, e.g. lines with Left 100 and 80 give left 80. An empty table
        /// returns before bounds or the good-line count are touched.
        /// </summary>
        public void Init() {
            if (this.Count == 0) return;
            int frstline = this.Keys.First();
            left = this[frstline].Left;
            top = this[frstline].Top;
            right = this[frstline].Right;
            bottom = this[frstline].Bottom;

            // Every non-empty Init clears the good-line count, including the -1 set by Denounce,
            // so a caller that needs it kept must restore it afterwards, as Clone does.
            goodlines = 0;

            foreach (int line in this.Keys) {
                if (left > this[line].Left) left = this[line].Left;
                if (top > this[line].Top) top = this[line].Top;
                if (right < this[line].Right) right = this[line].Right;
                if (bottom < this[line].Bottom) bottom = this[line].Bottom;

            }

        }

        public AmountTable Clone()
        {
            AmountTable copyTable = new AmountTable();
            foreach (int line in this.Keys)
                copyTable.Add(line, this[line].Clone());
            // Recomputes bounds from the copied lines and keeps the good-line count (or the
            // rejection mark); refline is not copied and stays -1.
            copyTable.Init();
            // Must come after Init, which would otherwise leave the copy's count at 0.
            copyTable.goodlines = goodlines;
            return copyTable;
        }
		
		// -----------------------------------
		// property RefLine
		// -----------------------------------
		public int  RefLine
		{ get { return this.refline; } }
		
		// -----------------------------------
		// Methode ResetRefLine()
		// -----------------------------------
		public void  ResetRefLine()
		{
			this.refline = -1;
		}
		
		// -----------------------------------
		// Methode Denounce()
		// -----------------------------------
		           internal void  Denounce()
		{
			// GoodLines then reports -1; the mark stays until Init or a direct write to goodlines
			// replaces it.
			this.goodlines = - 1;
		}
    }
}
