using System;

namespace Zendelor.AddIn.DCAT
{
    /// <summary>
    /// Values for ELevenshteinFlag
    /// </summary>
    [Flags]
    public enum ELevenshteinFlag
    {
        /// <summary>
        /// comparison is case and accent sensitive
        /// </summary>
        Fuzzy = 0x00,

        /// <summary>
        /// comparison is case and accent sensitive, search value is not a string (don't remove blanks or conduct other search value related string operations)
        /// </summary>
        Exact = 0x01,

        /// <summary>
        /// comparison is case insensitive
        /// </summary>
        NoCase = 0x02,

        /// <summary>
        /// Left search mode, the search value corresponds to the left part of data values, of which the beginning is to be found
        /// </summary>
        LeftSearch = 0x04,

        /// <summary>
        /// Right search mode, the search value corresponds to the right part of data values, of which the end is to be found
        /// </summary>
        RightSearch = 0x08
    }
}
