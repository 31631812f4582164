/*
 * Gathers RangeEntry objects in one list; Add appends another result's entries in their order, and
 * Count reports the total.
 */
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT.Search
{
    internal class RangeResult
    {
        internal List<RangeEntry> _oEntries = new List<RangeEntry>();

        internal void Add(RangeResult oSearchResult)
        {
            // A null result is ignored; entries are appended by reference and not copied, so both
            // results share them.
            if (oSearchResult == null)
                return;

            foreach (var oItem in oSearchResult._oEntries)
            {
                _oEntries.Add(oItem);
            }
        }

        internal int Count
        {
            get
            {
                return _oEntries.Count;
            }
        }
    }
}
