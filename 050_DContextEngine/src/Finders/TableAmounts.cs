/*
 * Specializes Amounts for table layouts. The copy constructors carry over the items and, for a
 * TableAmounts source, its bounds. MergeLines appends the items of one line taken from another
 * table to a clone of the first table.
 */
using System;
using System.Linq;
using Zendelor.DRecoResult.Interop;
using Zendelor.LibDGraph2.Interop;
namespace DContextEngine.Finders
{
    /// <summary>
    /// Description of TableAmounts.
    /// </summary>
    internal class TableAmounts : Amounts
    {
        public TableAmounts(CFreeText Ft) : base(Ft)
        {
        }

        /// <summary>
        /// Adds the same item objects as Base, not copies of them.
        /// </summary>
        private TableAmounts(CFreeText Ft, Amounts Base)
            : base(Ft)
        {
            foreach (IRecoItem I in Base)
                this.Add(I);
        }

        /// <summary>
        /// Also copies the top, left, bottom and right bounds, which Clone relies on.
        /// </summary>
        private TableAmounts(CFreeText Ft, TableAmounts Base)
            : base(Ft)
        {
            this.top = Base.top;
            this.left = Base.left;
            this.bottom = Base.bottom;
            this.right = Base.right;
            foreach (IRecoItem I in Base)
                this.Add(I);
        }

        public TableAmounts Clone()
        {
            return new TableAmounts(this.RecoText, this);
        }

        /// <summary>
        /// Clones every item of Line2 from the first index to the last index with Line == LineNr,
        /// including any items in between from other lines, and appends them to a clone of Line1.
        /// For example, lines [3,4,4,5,4] with LineNr 4 copy indices 1 to 4. If no item is on
        /// LineNr, the method returns null and Line1 is not changed.
        /// </summary>
        public static TableItems MergeLines(CFreeText Ft, TableItems Line1, TableItems Line2, int LineNr)
        {
            try
            {
                IRecoItem Match;
                int k;
                int Count;
                int MinY;
                int MaxY;
                TableItems Result = Line1.Clone();
                Count = 0;
                MinY = 9999;
                MaxY = -1;
                for (k = 0; k <= Line2.Count - 1; k++)
                {
                    if (Line2[k].Line == LineNr)
                    {
                        Count++;
                        MinY = Math.Min(MinY, k);
                        MaxY = Math.Max(MaxY, k);
                    }//end if;
                }//next Match;

                if (Count == 0) return null;

                int LineNumber = -1;
                for (k = 0; k <= Line1.Count - 1; k++)
                    LineNumber = Math.Max(LineNumber, Line1[k].Line);

                for (k = MinY; k <= MaxY; k++)
                {
                    Match = Line2[k].Clone();
                    Result.Add(Match);
                }//next Match;
                return Result;
            }//end try;
            catch (Exception E)
            {
                String ErrMsg = E.Message;
                throw;
            }//end catch;
        }//end  MergeLines();
    }//end TableAmounts;
}
