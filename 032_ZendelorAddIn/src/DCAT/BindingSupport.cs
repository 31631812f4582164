/*
 * Two bit-flag sets for search calls. Members combine with |, and Fuzzy, being zero, means that no
 * flag is set.
 */
using System;

namespace Zendelor.AddIn.DCAT
{
    [Flags]
    public enum EDBSearchMode
    {
        Fuzzy = 0x0000,
        Exact = 0x0001,
        NoCase = 0x0002,
        Completion = 0x0004,
        Globbing = 0x0008,
        WordWise = 0x0010
    }

    [Flags]
    public enum ELevenshteinFlag
    {
        Fuzzy = 0x0000,
        Exact = 0x0001,
        NoCase = 0x0002,
        LeftSearch = 0x0004,
        RightSearch = 0x0008
    }
}
