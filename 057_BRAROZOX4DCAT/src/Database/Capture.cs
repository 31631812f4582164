/*
 * A Capture is one located piece of a free text that matched a dictionary value: the base SubText
 * takes its span from the MatchInfo's Beg and End, while the Value and MatchInfo are kept for
 * Entry and Deviation.
 */
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT.Database
{
    /// <summary>Data.Capture
    /// </summary>
    public class Capture : FreeText.SubText
    {
		#region Internal
        #region Properties
        internal Value _oVal;
        internal MatchInfo _oMatchInfo;

        #endregion

        #region Construction

        internal Capture(FreeText.FreeText oFreeText, Value oVal, MatchInfo oMatchInfo)
            : base(oFreeText, oMatchInfo.Beg, oMatchInfo.End)
        {
            // Marks the whole source text as in use whenever a capture is made from it.
            oFreeText._bInUse = true;
            _oVal = oVal;
            _oMatchInfo = oMatchInfo;
        }
        #endregion

        #endregion

        #region Public interface
        #region Textual representation

        public override string ToString() { return ToString(true); }
        #endregion

        #region Capture properties
        public double Deviation { get { return _oMatchInfo.Deviation; } }
        public Value Entry { get { return _oVal; } }

        #endregion
        #endregion
    }
}
