/*
 * Holds the outcome of one search: the hit itself (inherited from SimpleMatch), the name of the
 * search that produced it, and a list of alternative hits. A result is built either empty or from
 * an existing SimpleMatch whose fields are copied. Clone rebuilds a result through that copying
 * constructor and then clones each alternative. Emptiness, equality and the text form all take the
 * alternatives into account.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace BRAROZO.X4D.SearchField2.Interface
{
    /// <summary>
    /// Extends SimpleMatch with a collection of alternative matches.
    /// </summary>
    [Serializable]
    public class SearchResult : SimpleMatch, IEquatable<SearchResult>, ICloneable
    {
        #region Constructor

        public SearchResult()
        {
            this.SearchName = string.Empty;
            this.Alternatives = new List<SimpleMatch>();
        }

        /// <summary>
        /// match must not be null. SearchName is reset to empty, the alternatives start as a new
        /// empty list, and Index is set to 0 rather than copied from match.
        /// </summary>
        public SearchResult(SimpleMatch match)
        {
            this.SearchName = string.Empty;
            this.Alternatives = new List<SimpleMatch>();

            this.Value = match.Value;
            this.RawText = match.RawText;
            this.BoundingBox = match.BoundingBox;
            this.SheetIndex = match.SheetIndex;
            this.RowId = match.RowId;
            this.FreetextLineIndex = match.FreetextLineIndex;
            this.StartsAtSegment = match.StartsAtSegment;
            this.EndsAtSegment = match.EndsAtSegment;
            this.CharIndex = match.CharIndex;
            this.StrategyId = match.StrategyId;
            this.CommonLineIndex = match.CommonLineIndex;
            this.Deviation = match.Deviation;
            this.ValueType = match.ValueType;
            this.Best = match.Best;
            this.Index = 0;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Indicates that the match has no value, text or anything.
        /// </summary>
        public override bool IsEmpty
        {
            get
            {
                // A result counts as empty only when the inherited test holds (no Value and an
                // all-zero rectangle) and there are also no alternatives; a null list counts as
                // none.
                return ((string.IsNullOrEmpty(this.Value) && 
                         this.BoundingBox.IsEmpty) &&
                         (this.Alternatives == null || this.Alternatives.Count == 0));
            }
        }
        #endregion

        #region Fields

        public string SearchName { get; set; }
        public List<SimpleMatch> Alternatives { get; set; }
        #endregion

        #region Methods
        /// <summary>
        /// Make a deep clone of the instance
        /// </summary>
        /// <returns></returns>
        public new SearchResult Clone()
        {
            // The copying constructor carries over the scalar fields, and BoundingBox is a struct,
            // so it is copied by value. Each alternative is then cloned, so the new list and its
            // items are not shared with this instance. Alternatives must not be null here. Because
            // this method hides SimpleMatch.Clone rather than overriding it, calling Clone on a
            // variable typed SimpleMatch returns a plain SimpleMatch with no alternatives.
            return new SearchResult(this)
                       {
                           SearchName = this.SearchName,
                           Alternatives = this.Alternatives.ConvertAll<SimpleMatch>(a => a.Clone())
                       };
        }

        public override string ToString()
        {
            // For example, a SearchName of "Total" gives the prefix "Total: "; a null or empty
            // name is used unchanged, so it adds nothing.
            string v = (string.IsNullOrEmpty(this.SearchName) ? this.SearchName : this.SearchName + ": ");
            if (this.IsEmpty)            
                return v + "Empty match";

            v += base.ToString();
            // This could give, for example, "Total: 12.50 [{X=...}] alts { "12.50" "13,50" }",
            // which lists only the RawText of each alternative.
            if (this.Alternatives.Count > 0)
            {
                v += " alts {";
                foreach (SimpleMatch m in this.Alternatives)
                {
                    v += " \"" + m.RawText + "\"";
                }
                v += " }";
            }

            return v;
        }

        #endregion
        #region IEquatable<SearchResult> Members

        /// <summary>
        /// The inherited comparison must pass first; SimpleMatch.Equals reads other.Value, so other
        /// must not be null.
        /// </summary>
        public bool Equals(SearchResult other)
        {
            if (!base.Equals(other))
                return false;

            // A null list and an empty list both count as 0, so they compare as equal.
            int c  = (this.Alternatives == null ? 0 : this.Alternatives.Count);
            int c2 = (other.Alternatives == null ? 0 : other.Alternatives.Count);
            if (c != c2)
                return false;

            if (c == 0)
                return true;

            // The comparison follows list order, so alternatives [A, B] and [B, A] are not equal.
            for (int i = 0; i < this.Alternatives.Count;i++ )
            {
                if (!this.Alternatives[i].Equals(other.Alternatives[i]))
                    return false;
            }

            return true;
        }
        #endregion
        #region ICloneable Members

        object ICloneable.Clone()
        {
            return this.Clone();
        }

        #endregion
    }
}
