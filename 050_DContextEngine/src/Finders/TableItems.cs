/*
 * Represents one candidate table line as a RecoItems collection plus a per-search-field index into
 * its items. FieldCandIndex maps slot n to an item position, and negative values or 9999 are
 * treated as empty by the code that reads it; CFieldCand resolves a slot to the item itself.
 * TableLine, Guete and _Rule carry the line's status, score and rule name for ItemTable and the
 * finders. Clone and AsLineClone copy items, bounds and index, the latter into a Line object.
 */
using System.Collections.Generic;

using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;

namespace DContextEngine.Finders
{
    public class TableItems : RecoItems
    {
        #region Properties
        public bool IsTableLine
        {
            get
            {
                return TableLine;
            }
        }

        public CFieldCand ItemCandidate
        {
            get
            {
                return fieldcand;
            }
        }

        public double Guete{
            get
            {
                return guete;
            }
            set
            {
                guete = value;
            }
        }
        #endregion
        
        #region generic helper functions
        internal TableItems Clone()
        {
            // Items are cloned one by one with the same text; TableLine and _Rule are not copied
            // and start at their defaults in the clone.
            TableItems vO = new TableItems(RecoText);
            foreach (IRecoItem vItem in this)
                vO.Add(vItem.Clone());
            vO.top = top;
            vO.bottom = bottom;
            vO.right = right;
            vO.left = left;
            // The index is cloned as well, so changing a slot in the copy leaves the original
            // untouched.
            vO.FieldCandIndex = fieldcandindex.Clone();
            vO.Guete = Guete;

            return vO;
        }
        #endregion

        #region internal properties
        internal CFieldCandIndex FieldCandIndex
        {
            get
            {
                return fieldcandindex;
            }
            set
            {
                fieldcandindex = value;
            }
        }

        internal CFieldCand FieldCand
        {
            get
            {
                return fieldcand;
            }
        }
        #endregion

        #region private vars
        CFieldCandIndex fieldcandindex = null;
        CFieldCand fieldcand = null;
        private double guete = 0;
        internal string _Rule = null;
        #endregion

        #region internal vars
        internal bool TableLine = false;
        #endregion

        #region constructors
        //for "normal" lines
        internal TableItems(CFreeText Ft) : base(Ft)
        {
            // Both constructors create the index and the slot accessor, so neither is null on a
            // new line.
            fieldcandindex = new CFieldCandIndex();
            fieldcand = new CFieldCand(this);
        }

        //for by-searchfields-defined lines
        internal TableItems(CFreeText Ft, string Prefix, string RegExp, bool IgnoreLeft, bool IgnoreRight) 
            : base(Ft, -1, 0, RegExp, IgnoreLeft, IgnoreRight, Prefix, true)
        {
            fieldcandindex = new CFieldCandIndex();
            fieldcand = new CFieldCand(this);
        }

        #endregion

        #region more functions
        internal void NormFieldIndex()
        {
            // Turns every 9999 slot into -1, so later readers see one value for an empty slot.
            for (int i = 0; i <= fieldcandindex.Ubound; i++) if (FieldCandIndex[i] == 9999) FieldCandIndex[i] = -1; 
        }

        internal Line AsLineClone(RID Result)
        {
            Line vL = new Line();
            foreach (IRecoItem vIt in this)
                vL.fields.Add(vIt.AsFieldClone());
            vL.Left = left;
            vL.Top = top;
            vL.Right = right;
            vL.Bottom = bottom;
            // The loop runs through Ubound, so every search-field slot is carried into the
            // Line.
            for (int n=0; n <= FieldCandIndex.Ubound; n++) vL.FieldCandIndex[n] = FieldCandIndex[n];
            return vL;
        }

        internal string PrintLineContent(ContextParameters cpTable)
        {
            // The accessor is recreated before use, so it always reads this line's current index.
            fieldcand = new CFieldCand(this);
            string vO = "";
            for (int n= 0; n <= cpTable.SearchFields.Count - 1; n++)
            {
                int n2 = FieldCandIndex[n];
                if (n2 < 0) continue;
                if (n2 >= Count) continue;
                // Only slots pointing at an existing item are printed, e.g. "Net=10.00, Tax=1.90";
                // the trailing ", " is removed below and an empty result stays "".
                vO += cpTable.SearchFields[n].Name + "=" + fieldcand[n].Value + ", ";
            }
            if (vO.Length == 0) return vO;
            else
            {
                vO = vO.Remove(vO.Length - 2);
            }
            return vO;
        }

        #endregion

        #region Rule Property
        public string Rule
        {
            get
            {
                return _Rule;
            }
        }
        #endregion
    }
}
