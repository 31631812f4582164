/*
 * Holds one combination of captures for a row match, with one capture per matched column. The
 * constructor takes the match info, distance and quality from the selection the shared TabMatch
 * currently holds, so it must be built while that selection belongs to this combination. Captures
 * then turns each column's match info into a Capture over that row's value and its free text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.ObjectModel;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>Data.CaptureCombination
    /// </summary>
    public class CaptureCombination
    {
        #region Internal
        #region Properties
        internal int _iDist;
        internal int _iQual;
        internal MatchInfo[] _oMatchInfoArr;
        internal RowMatch _oRowMatch;

        #endregion

        #region Construction

        internal CaptureCombination(RowMatch oRowMatch)
        {
            _oRowMatch = oRowMatch;

            // One slot per column name of the row match; slot c keeps the selection info for
            // column c.
            _oMatchInfoArr = new MatchInfo[_oRowMatch._oColNames.Length];

            for (int c = 0; c < _oMatchInfoArr.Length; ++c)
                _oMatchInfoArr[c] = _oTabMatch.SelectionMatchInfo(c);

            _iDist = _oTabMatch.SelectionDist();
            _iQual = _oTabMatch.SelectionQual();
        }
        #endregion
        /// <summary>
        /// Builds a new list on every call. The free text id is parsed from the TabMatch column
        /// name: "Ftxt:12" gives 12, a name without the prefix is parsed whole, and a null or
        /// unparsable name leaves the id at 0.
        /// </summary>
        private ReadOnlyCollection<Capture> GetCaptures()
        {
            List<Capture> oCapList = new List<Capture>();
            for (int i = 0; i < _oMatchInfoArr.Length; ++i)
            {
                X4D.CAT.Database.Column oCol = _oTab[_oRowMatch._oColNames[i]];
                X4D.CAT.Database.Value oEntry = oCol[_oRowMatch._oRow];
                String sCol = _oTabMatch.MatchColFtxtName(i);
                int iFtxt = 0;
                String sPrefix = "Ftxt:";
                if (sCol != null && sCol.StartsWith(sPrefix)) sCol = sCol.Substring(sPrefix.Length);
                Int32.TryParse(sCol, out iFtxt);
                FreeText.FreeText oFtxt = _oLookup.GetFreeTextById(iFtxt);
                oCapList.Add(new Capture(oFtxt, oEntry, _oMatchInfoArr[i]));
            }
            return new ReadOnlyCollection<Capture>(oCapList);
        }

        #endregion

        #region Public interface

        public ReadOnlyCollection<Capture> Captures { get { return GetCaptures(); } }

        #endregion
        #region helpers
        internal BRAROZO.X4D.CAT.Database.Table _oTab { get { return _oLookup._oTab; } }
        internal Lookup _oLookup { get { return _oRowMatch._oLookup; } } 		
        internal TabMatch _oTabMatch { get { return _oLookup._oTabMatch; } }
		#endregion
    }
}
