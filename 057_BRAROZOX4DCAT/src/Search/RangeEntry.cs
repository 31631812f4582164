/*
 * Holds one entry in a chain linked through _oParent; Prt walks that chain from the root down.
 */
namespace BRAROZO.X4D.CAT.Search
{
    internal class RangeEntry
    {
        internal int _iDist;
        internal int Idx { get; set; }
        internal Capture _oEntry = null;
        internal RangeEntry _oParent = null;

        internal void Prt()
        {
            // Recursing first runs every ancestor's Prt before this entry's own Capture.
            if (_oParent != null)
                _oParent.Prt();

            if (_oEntry != null)
                _oEntry.Prt();
        }
    }
}
