/*
 * Holds the candidate lines of one table hypothesis, keyed and sorted by line number, each as
 * TableItems. Init computes the union bounding box of all lines and resets the good-line count.
 * CheckArithmetics then runs the caller's constraint checks per table line, lowering goodlines for
 * each failing or incomplete line, adding up Guete and counting the distinct text lines used.
 * Clone copies every line for a new reference line and calls Init again.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;
using DContextEngine.Finders;

namespace DContextEngine.Finders
{
    [ComVisible(false)]
    public class ItemTable : SortedDictionary<int, TableItems>
    {
        #region internal Properties

        internal int UsedTextLines
        {
            get
            {
                return UsedText;
            }
        }
        #endregion

        #region public Properties
        public int GoodLines
        {
            get
            {
                return goodlines;
            }
        }

        public int LineDist
        {
            get
            {
                return linedist;
            }
        }
        #endregion

        #region methods
        public void Init()
        {
            // An empty table keeps its previous bounds and goodlines.
            if (Count == 0) return;
            int vKey;
            IEnumerator<int> vEnum = Keys.GetEnumerator();
            vEnum.MoveNext();
            vKey = vEnum.Current;
            // The bounds are seeded from the first line, the one with the smallest key, and then
            // widened to enclose every line.
            left = this[vKey].Left;
            top = this[vKey].Top;
            right = this[vKey].Right;
            bottom = this[vKey].Bottom;
            goodlines = 0;

            foreach (int vLine in Keys)
            {
                if (left > this[vLine].Left) left = this[vLine].Left;
                if (top > this[vLine].Top) top = this[vLine].Top;
                if (right < this[vLine].Right) right = this[vLine].Right;
                if (bottom < this[vLine].Bottom) bottom = this[vLine].Bottom;
            }
        }

        /// <summary>
        /// Each line is deep-copied through TableItems.Clone, and Init resets goodlines to 0 on the
        /// copy.
        /// </summary>
        public ItemTable Clone(int NewRefLine)
        {
            ItemTable vTl = new ItemTable();
            vTl.refline = NewRefLine;
            foreach (int vKey in Keys)
            {
                TableItems vL = this[vKey];
                vTl.Add(vKey, vL.Clone());
            }
            vTl.Init();
            return vTl;
        }

        #region Methods relating to table checks

        public int RefLine
        {
            get
            {
                return refline;
            }

            set
            {
                refline = value;
            }
        }

        public void ResetRefLine()
        {
            // -1 is the same value a new table starts with.
            refline = -1;
        }

        internal void Denounce()
        {
            // Sets goodlines to -1, the same mark as one failed line after Init.
            goodlines = -1;
        }

        /// <summary>
        /// Only lines flagged TableLine are checked; goodlines starts from Init's 0 and only
        /// decreases here, e.g. two failing lines give -2.
        /// </summary>
        internal void CheckArithmetics(TableFinder Caller, int SearchMode, ContextParameters cpTable)
        {
            modDebug.log_debug3("GenerateTable", "Check arithmetic matching of lines");
            TableItems vL;
            HashSet<int> vUsedLines = new HashSet<int>();
            foreach (int vLine in Keys)
            {
                vL = this[vLine];
                if (!vL.TableLine) continue;
                if (!Caller.CheckConstraints(vL, SearchMode))
                {
                    // A line failing the caller's constraints counts against goodlines and is
                    // skipped for field coverage.
                    goodlines--;
                    modDebug.log_debug3("GenerateTable", "Arithmetics failed for line " + vLine + ": " + vL.PrintLineContent(cpTable));
                    continue;
                }
                for (int n = 0; n <= vL.FieldCandIndex.Ubound; n++)
                {
                    int vIdx = vL.FieldCandIndex[n];
                    // Slots holding a valid index record the item's text line; negative slots or
                    // 9999 count as missing, and a missing required field counts against goodlines
                    // once and stops that line.
                    if (vIdx >= 0 && vIdx != 9999)
                        vUsedLines.Add(vL[vIdx].Line);
                    else if (cpTable.SearchFields[n].Required)
                    {
                        goodlines--;
                        modDebug.log_debug3("GenerateTable", "Field missing for line " + vLine + ": " + vL.PrintLineContent(cpTable));
                        break;
                    }
                    // Added once per slot processed, so a line with three slots checked adds its
                    // Guete three times.
                    guete += vL.Guete;
                }
                // Updated after each line, so it ends as the number of distinct text lines used by
                // all checked lines.
                UsedText = vUsedLines.Count;
            }
            modDebug.log_debug2("GenerateTable", "Good lines for ref line " + refline + ": " + goodlines.ToString());
        }
        #endregion

        #endregion

        #region internal vars
        internal int goodlines = 0;
        internal double guete = 0;
        #endregion

        #region private vars
        private int linedist=0;
        /// <summary>
        /// -1 marks a table with no reference line.
        /// </summary>
        private int refline = -1;
        private int top = 0;
        private int left = 0;
        private int bottom = 0;
        private int right = 0;

        private int UsedText = 0;
        #endregion
    }
}
