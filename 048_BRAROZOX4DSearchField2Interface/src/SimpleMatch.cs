/*
 * Represents one search hit: the extracted value, its normalized raw text, and where it lies
 * (sheet, row, line and character indices plus a bounding rectangle), along with scoring data such
 * as Deviation and Best. Equality compares the text fields without regard to case and checks only
 * part of the position data. ToString prints only the parts that are set.
 */
using System;
using System.Linq;
using System.Drawing;

namespace BRAROZO.X4D.SearchField2.Interface
{
    /// <summary>
    /// Serializable easy type of match. The result of a search. Holds the value, where the value can be found in normalized raw text and geometrically.
    /// </summary>
    [Serializable]
    public class SimpleMatch : IEquatable<SimpleMatch>, ICloneable
    {
        #region Constructor

        public SimpleMatch()
        {
            // The value -1 marks a row or common line as absent; ToString prints RowId only when
            // it is 0 or more.
            this.RowId = -1;
            this.CommonLineIndex = -1;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Indicates that the match has no value, text or anything.
        /// </summary>
        public virtual bool IsEmpty
        {
            get
            {
                // Only a missing Value together with an all-zero rectangle counts as empty.
                // RawText is ignored, so a match that has only raw text still reports empty.
                return string.IsNullOrEmpty(this.Value) ? this.BoundingBox.IsEmpty : false;
            }
        }
        #endregion

        #region Fields

        public string RawText { get; set; }
        public string Value { get; set; }
        public int SheetIndex { get; set; }
        public int RowId { get; set; }
        public int FreetextLineIndex;
        public int CommonLineIndex { get; set; }
        public Rectangle BoundingBox { get; set; }
        public bool StartsAtSegment { get; set; }
        public bool EndsAtSegment { get; set; }
        public int CharIndex;
        public int StrategyId { get; set; }
        public int Index { get; set; }
        public double Deviation { get; set; }
        public bool Best { get; set; }
        public string ValueType { get; set; }
        
        #endregion

        #region Methods
        /// <summary>
        /// Make a deep clone of the instance
        /// </summary>
        /// <returns></returns>
        public SimpleMatch Clone()
        {
            return new SimpleMatch 
                { 
                       Value = this.Value,
                       RawText = this.RawText,
                       BoundingBox = this.BoundingBox,
                       SheetIndex = this.SheetIndex,
                       RowId = this.RowId,
                       FreetextLineIndex = this.FreetextLineIndex,
                       StartsAtSegment = this.StartsAtSegment,
                       EndsAtSegment = this.EndsAtSegment,
                       CharIndex = this.CharIndex,
                       StrategyId = this.StrategyId,
                       ValueType = this.ValueType,
                       Best = this.Best,
                       Index = 0
                };
        }

        public override string ToString()
        {
            if (this.IsEmpty)
                return "Empty match";

            string val = this.RawText;
            // Sheet 0 is not printed, but a positive SheetIndex is. For example, RawText "12.50"
            // with SheetIndex 2 and RowId -1 gives "12.50 {SheetIndex=2}", plus the rectangle if
            // one is set.
            if (this.SheetIndex > 0)
                val += " {SheetIndex=" + this.SheetIndex + "}";
            if (!this.BoundingBox.IsEmpty)
                val += " [" + this.BoundingBox.ToString() + "]";
            if (this.RowId >= 0)
                val += " {RowId=" + this.RowId + "}";
            return val;
        }

        private bool textIsEqual(string t1, string t2)
        {
            // Null and empty count as the same text. Otherwise, for example, "abc" and "ABC"
            // compare as equal because the comparison is ordinal and ignores case.
            if (string.IsNullOrEmpty(t1) && string.IsNullOrEmpty(t2))
                return true;
            if (string.IsNullOrEmpty(t1) && !string.IsNullOrEmpty(t2))
                return false;
            if (!string.IsNullOrEmpty(t1) && string.IsNullOrEmpty(t2))
                return false;
            return t1.Equals(t2, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// This compares Value, RawText, ValueType, SheetIndex, Index and BoundingBox. RowId, the
        /// line and character indices, segment flags, StrategyId, Deviation and Best do not affect
        /// the result.
        /// </summary>
        public virtual bool Equals(SimpleMatch other)
        {
            if (!this.textIsEqual(this.Value, other.Value))
                return false;
            if (!this.textIsEqual(this.RawText, other.RawText))
                return false;
            if (!this.textIsEqual(this.ValueType, other.ValueType))
                return false;
            if (this.SheetIndex != other.SheetIndex)
                return false;
            if (this.Index != other.Index)
                return false;

            // Rectangle's string form contains X, Y, Width and Height, so two rectangles match
            // exactly when all four values are equal.
            if (this.BoundingBox.ToString() != other.BoundingBox.ToString())
                return false;

            return true;
        }
        #endregion
        #region ICloneable Members

        /// <summary>
        /// The explicit interface member returns the typed copy, so callers holding an ICloneable
        /// get the same result as Clone.
        /// </summary>
        object ICloneable.Clone()
        {
            return this.Clone();
        }

        #endregion
    }
}
