/*
 * COM interface for one search field: target field and document search mode, a vertical search
 * area given by start and end doubles plus an integer distance, key search options, separate key
 * and value match parameters, value formatting and a default value.
 */
using System.Runtime.InteropServices;
namespace DContextEngine
{
    [Guid("3D97D329-0774-42e6-9085-B45C3AA9059A")]
    public interface _CSearchField
    {
        [DispId(1)]
        CSearchField Clone();

        [DispId(2)]
        string TargetField { get; set; }

        /// <summary>
        /// Both mode enums are nested in CSearchField, so COM clients see them through that class's
        /// type.
        /// </summary>
        [DispId(3)]
        CSearchField.EDocSearchMode DocSearchMode { get; set; }

        [DispId(4)]
        double VerticalSearchAreaStart { get; set; }
        [DispId(5)]
        double VerticalSearchAreaEnd { get; set; }
        [DispId(6)]
        int VerticalSearchDist { get; set; }
        [DispId(7)]
        bool bKeySearchOnly { get; set; }
        [DispId(8)]
        CSearchField.EKeySearchMode KeySearchMode { get; set; }
        [DispId(9)]
        int PositionSearchMode { get; set; }

        /// <summary>
        /// Keys and values each get their own CMatchParams, so they can be configured
        /// independently.
        /// </summary>
        [DispId(10)]
        CMatchParams KeyMatchParams { get; set; }

        [DispId(11)]
        CMatchParams ValueMatchParams { get; set; }

        /// <summary>
        /// Set-only like the function properties of CMatchParams; ValueFormatExp below can be read
        /// back.
        /// </summary>
        [DispId(12)]
        object ValueFormatFunc { set; }

        [DispId(13)]
        string ValueFormatExp { get; set; }

        [DispId(14)]
        bool bValueFormatNoCase { get; set; }

        [DispId(15)]
        string DefaultValue { get; set; }
    }
}
