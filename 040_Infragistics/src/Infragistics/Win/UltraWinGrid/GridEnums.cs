/*
 * Enumerations for the grid: public, COM-visible ones for combinable state flags, update modes,
 * scroll-window use, band view style and visible-row relations, plus internal drawing flags and
 * row-dimension areas.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>
    /// Each state is a distinct power of two, so several fit in one int; for example Row |
    /// RowExpanded | RowFirst is 128 + 1024 + 2048 = 3200.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum UltraGridState : int
    {
        Cell = 1,
        CellFirst = 2,
        CellLast = 4,
        HasDropdown = 8,
        InEdit = 16,
        IsCheckbox = 32,
        IsDroppedDown = 64,
        Row = 128,
        RowChild = 256,
        RowExpandable = 512,
        RowExpanded = 1024,
        RowFirst = 2048,
        RowFirstChild = 4096,
        RowLast = 8192,
        RowLastChild = 16384,
        GroupByRow = 32768,
        RowDirty = 65536,
        SwapDroppedDown = 131072,
        FilterDroppedDown = 262144,
        FirstRowInGrid = 524288,
        LastRowInGrid = 1048576,
        FilterRow = 2097152,
        AddRow = 4194304,
        CanCopy = 8388608,
        CanCut = 16777216,
        CanDeleteCells = 33554432,
        CanPaste = 67108864,
        CanUndo = 134217728,
        CanRedo = 268435456,
        CellMultiline = 536870912,
        /// <summary>
        /// LastValue duplicates CellMultiline (536870912), the highest bit in use, and is hidden
        /// from property browsers, IntelliSense and designer serialization.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        LastValue = 536870912,
    }

    [ComVisible(true)]
    public enum UpdateMode : int
    {
        OnRowChangeOrLostFocus = 0,
        OnRowChange = 1,
        OnCellChangeOrLostFocus = 2,
        OnCellChange = 3,
        OnUpdate = 4,
    }

    [ComVisible(true)]
    public enum UseScrollWindow : int
    {
        None = 0,
        HorizontalOnly = 1,
        VerticalOnly = 2,
        Both = 3,
    }

    [ComVisible(true)]
    public enum ViewStyle : int
    {
        SingleBand = 0,
        MultiBand = 1,
    }

    [ComVisible(true)]
    public enum ViewStyleBand : int
    {
        Vertical = 0,
        Horizontal = 1,
        OutlookGroupBy = 2,
    }

    /// <summary>
    /// Internal flags; Last is 255, every one of the low eight bits, which covers the four named
    /// flags (1 + 2 + 4 + 8 = 15).
    /// </summary>
    [Flags]
    internal enum ViewStyleSpecialFlags : int
    {
        SkipTopBorder = 1,
        SkipTopLevelHierarchyLines = 2,
        DrawLongParentConnector = 4,
        DrawFocus = 8,
        Last = 255,
    }

    [ComVisible(true)]
    public enum VisibleRelation : int
    {
        First = 0,
        Last = 1,
        Next = 2,
        Previous = 3,
    }

    internal enum VisibleRowDimensions : int
    {
        HeaderArea = 0,
        OutsideRow = 1,
        InsideRowSelectors = 2,
        InsideRowBorders = 3,
    }
}
