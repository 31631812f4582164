/*
 * A Match pairs one dictionary Value with the free text it was found in, and turns its MatchInfo
 * array into Capture objects on request, one per entry. CaptureCollection is the read-only list
 * type those captures are returned in.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using BRAROZO.X4D.CAT.FreeText;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>Data.Match
    /// </summary>
    public class Match : IIndexed
    {
        #region Internal
        #region Properties
        internal Value _oVal;
        internal MatchInfo[] _oMatchInfo;
        internal FreeText.FreeText _oFreeText;
        internal CaptureCollection _oCaptureCollection;

        #endregion        
        #region Construction

        /// <summary>
        /// The MatchInfo array starts as null and must be assigned before Captures is read, because
        /// GetCaptures iterates it.
        /// </summary>
        internal Match(Value oVal, FreeText.FreeText oFreeText)
        {
            _oVal = oVal;
            _oMatchInfo = null;
            _oCaptureCollection = null;
            _oFreeText = oFreeText;
        }
        #endregion

        #region Capture handling

        /// <summary>
        /// Builds a new collection on each call, one Capture per MatchInfo, all sharing this
        /// match's value and free text; each Capture also marks the free text as in use.
        /// </summary>
        internal CaptureCollection GetCaptures()
        {
            List<Capture> oList = new List<Capture>();
            foreach (MatchInfo oMatchInfo in _oMatchInfo)
            {
                oList.Add(new Capture(_oFreeText, _oVal, oMatchInfo));
            }
            return new CaptureCollection(oList);
        }

        #endregion
        #endregion

        #region Public interface

        #region Match properties

        public Value Entry { get { return _oVal; } }
        /// <summary>
        /// Index is the key number of the matched value, not a row or text position.
        /// </summary>
        public int Index { get { return _oVal.Index; } }
        #endregion

        #region Capture handling
        public CaptureCollection Captures { get { return GetCaptures(); } }

        #endregion
        #endregion

        #region Textual representation
        public override string ToString() { return Entry.ToString(); }

        public static implicit operator string(Match o) { return o.ToString(); }
        #endregion

    }

    #region Collection of Captures
    /// <summary>Collection of Captures
    /// <para>Read-only</para>
    /// </summary>
    public class CaptureCollection : ReadOnlyCollection<Capture>
    {
        internal CaptureCollection(IList<Capture> oList) : base(oList) { }
    }
	#endregion
}
