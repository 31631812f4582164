/*
 * COM interface of matching settings. It covers a regular expression with case handling, a table
 * and column lookup with optional filter column and field, and a match mode. It also covers
 * preformatting by expression or function, a result column, and leading-zero, trim, split, merge
 * and field-exclusion options. Clone returns the concrete CMatchParams type.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("741B5C8C-504F-4566-8F9F-37F9D11BC1AC")]
    public interface _CMatchParams
    {
        [DispId(1)]
        CMatchParams Clone();

        /// <summary>
        /// Typed object and set-only, so a COM client can pass any callable object but cannot read
        /// it back.
        /// </summary>
        [DispId(2)]
        object CandidateCheckFunc { set; }

        [DispId(3)]
        string RegExp { get; set; }
        [DispId(4)]
        bool bNoCase { get; set; }
        [DispId(5)]
        string Table { get; set; }
        [DispId(6)]
        string Column { get; set; }
        [DispId(7)]
        string ColumnNList { get; set; }
        [DispId(8)]
        string FilterColumn { get; set; }
        [DispId(9)]
        string FilterField { get; set; }

        [DispId(10)]
        int MatchMode { get; set; }

        [DispId(11)]
        string PreFormatExp { get; set; }

        /// <summary>
        /// Unlike PreFormatExp beside it, this function is set-only and cannot be read back.
        /// </summary>
        [DispId(12)]
        object PreFormatFunc { set; }

        [DispId(13)]
        string ResultColumn { get; set; }

        [DispId(14)]
        bool bIgnoreLeadingZeros { get; set; }

        [DispId(15)] 
        string TrimChars { get; set; }
        [DispId(16)] 
        bool bTrimLeft { get; set; }
        [DispId(17)]
        bool bTrimRight { get; set; }
        [DispId(18)]
        bool bTrimOnMerge { get; set; }

        [DispId(19)]
        string SplitChars { get; set; }

        /// <summary>
        /// Merge settings: an integer length, a character string and a flag for far segments.
        /// </summary>
        [DispId(20)]
        int MergeLength { get; set; }
        [DispId(21)]
        string MergeChar { get; set; }
        [DispId(22)]
        bool bMergeFarSegments { get; set; }

        [DispId(23)]
        string ExcludeFields { get; set; }
    }
}
