using System;

namespace Zendelor.AddIn.DCAT
{
    /// <summary>
    /// Search mode for IDBAccessor.SearchEx
    /// </summary>
    [Flags]
    public enum EDBSearchMode
    {
        /// <summary>
        /// Comparison is case and accent sensitive
        /// </summary>
        Fuzzy = 0x00,

        /// <summary>
        /// Comparison is case and accent sensitive, search value is not a String (don't remove blanks or conduct other search value related string operations)
        /// </summary>
        Exact = 0x01,

        /// <summary>
        /// Comparison is case insensitive
        /// </summary>
        NoCase = 0x02,

        /// <summary>
        /// Completion mode, the search value is an initial part of data values
        /// </summary>
        Completion = 0x04,

        /// <summary>
        /// The search value is treated as a wildcard
        /// </summary>
        Globbing = 0x08,

        /// <summary>
        /// WordWise mode, search terms are separated by the default delimiter
        /// </summary>
        WordWise = 0x10,
        // 035's spellings
        EDBSearchIdentity = Exact, DBSearchEXACT_ABS = Exact, EXACT_MATCH = Exact, ExactMatch = Exact, eExact = Exact, emSME_FullMatch = Exact,
        DBContains = Globbing, cDBContains = Globbing, ede_EndsWithLinks = Globbing, ede_MatchCaseFree = NoCase, DBOr = Fuzzy,
    }
}
