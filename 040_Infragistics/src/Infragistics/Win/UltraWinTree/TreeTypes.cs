/*
 * Declares the delegates, enumerations and two internal interfaces used by the tree control.
 * Public ComVisible delegates cover before and after events for cells, columns, nodes, clipboard
 * actions, sorting and data population. Public enums hold appearance and behavior options, while
 * internal enums and interfaces stay inside the assembly. The node update, change and
 * cancel-update events pair up by argument type: the Before delegates take CancelableNodeEventArgs
 * and the After ones take NodeEventArgs. IAdjustableLayoutItem describes an item adjusted from
 * mouse points and deltas, and IScrollableControl a control queried and notified per scroll bar.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// ComVisible(true) makes the delegate type visible to COM; every public type below carries the
    /// same attribute.
    /// </summary>
    [ComVisible(true)]
    public delegate void AfterCellEnterEditModeEventHandler(object sender, AfterCellEnterEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterCellExitEditModeEventHandler(object sender, AfterCellExitEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterColumnMovedEventHandler(object sender, AfterColumnMovedEventArgs e);

    [ComVisible(true)]
    public delegate void AfterCopyEventHandler(object sender, AfterCopyEventArgs e);

    [ComVisible(true)]
    public delegate void AfterCutEventHandler(object sender, AfterCutEventArgs e);

    [ComVisible(true)]
    public delegate void AfterDataNodesCollectionPopulatedEventHandler(object sender, AfterDataNodesCollectionPopulatedEventArgs e);

    /// <summary>
    /// Three After node delegates share NodeEventArgs, so one handler method with that signature
    /// can serve all of them.
    /// </summary>
    [ComVisible(true)]
    public delegate void AfterNodeCancelUpdateEventHandler(object sender, NodeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterNodeChangedEventHandler(object sender, NodeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterNodeLayoutItemResizeEventHandler(object sender, AfterNodeLayoutItemResizeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterNodeLayoutItemSpanResizeEventHandler(object sender, AfterNodeLayoutItemSpanResizeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterNodeSelectEventHandler(object sender, SelectEventArgs e);

    [ComVisible(true)]
    public delegate void AfterNodeUpdateEventHandler(object sender, NodeEventArgs e);

    [ComVisible(true)]
    public delegate void AfterPasteEventHandler(object sender, AfterPasteEventArgs e);

    [ComVisible(true)]
    public delegate void AfterSortChangeEventHandler(object sender, AfterSortChangeEventArgs e);

    /// <summary>
    /// Default is 0, so an unset field holds it. ExpandOnDragHoverWhenExpansionIndicatorVisible is
    /// 3, after Never (2), so the numeric order does not keep the two expand options next to each
    /// other.
    /// </summary>
    [ComVisible(true)]
    public enum AllowAutoDragExpand
    {
        Default = 0,
        ExpandOnDragHover = 1,
        Never = 2,
        ExpandOnDragHoverWhenExpansionIndicatorVisible = 3,
    }

    [ComVisible(true)]
    public enum AllowCellEdit
    {
        Default = 0,
        ActivateOnly = 1,
        Disabled = 2,
        ReadOnly = 3,
        Full = 4,
    }

    [ComVisible(true)]
    public enum AutoFitColumns
    {
        None = 0,
        ResizeAllColumns = 1,
    }

    [ComVisible(true)]
    public delegate void BeforeCellActivateEventHandler(object sender, BeforeCellActivateEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeCellDeactivateEventHandler(object sender, BeforeCellDeactivateEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeCellEnterEditModeEventHandler(object sender, BeforeCellEnterEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeCellExitEditModeEventHandler(object sender, BeforeCellExitEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeCheckEventHandler(object sender, BeforeCheckEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeColumnMovedEventHandler(object sender, BeforeColumnMovedEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeCopyEventHandler(object sender, BeforeCopyEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeCutEventHandler(object sender, BeforeCutEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeDataNodesCollectionPopulatedEventHandler(object sender, BeforeDataNodesCollectionPopulatedEventArgs e);

    /// <summary>
    /// BeforeNodeCancelUpdate, BeforeNodeChanged and BeforeNodeUpdate all take
    /// CancelableNodeEventArgs, so one method with that signature can handle each.
    /// </summary>
    [ComVisible(true)]
    public delegate void BeforeNodeCancelUpdateEventHandler(object sender, CancelableNodeEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeNodeChangedEventHandler(object sender, CancelableNodeEventArgs e);

    /// <summary>
    /// Takes BeforeNodesDeletedEventArgs, so handlers written for the other Before node delegates
    /// do not match it.
    /// </summary>
    [ComVisible(true)]
    public delegate void BeforeNodeDeleteChangedEventHandler(object sender, BeforeNodesDeletedEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeNodeLayoutItemResizeEventHandler(object sender, BeforeNodeLayoutItemResizeEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeNodeLayoutItemSpanResizeEventHandler(object sender, BeforeNodeLayoutItemSpanResizeEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeNodeSelectEventHandler(object sender, BeforeSelectEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeNodeUpdateEventHandler(object sender, CancelableNodeEventArgs e);

    [ComVisible(true)]
    public delegate void BeforePasteEventHandler(object sender, BeforePasteEventArgs e);

    [ComVisible(true)]
    public delegate void BeforeSortChangeEventHandler(object sender, BeforeSortChangeEventArgs e);

    [ComVisible(true)]
    public enum ButtonDisplayStyle
    {
        Always = 0,
        OnMouseEnter = 1,
        OnCellActivate = 2,
        OnNodeActivate = 3,
    }

    /// <summary>
    /// Values 0 to 3 name four images, and NextIndex is 4, one past the last image, so it equals
    /// the number of image entries.
    /// </summary>
    internal enum CachedBitmapIndex
    {
        WindowsVistaExpansionIndicatorCollapsed = 0,
        WindowsVistaExpansionIndicatorCollapsedHotTracked = 1,
        WindowsVistaExpansionIndicatorExpanded = 2,
        WindowsVistaExpansionIndicatorExpandedHotTracked = 3,
        NextIndex = 4,
    }

    [ComVisible(true)]
    public enum CellClickAction
    {
        Default = 0,
        EditCell = 1,
        EditCellSelectText = 2,
        ActivateCell = 3,
        SelectNodeOnly = 4,
    }

    /// <summary>
    /// The values are distinct bits and can be combined with |. For example, InFirstLogicalColumn |
    /// OnLastLogicalRow is 1 + 8 = 9, a cell in the first column on the last row.
    /// </summary>
    internal enum CellPosition
    {
        Undefined = 0,
        InFirstLogicalColumn = 1,
        InLastLogicalColumn = 2,
        OnFirstLogicalRow = 4,
        OnLastLogicalRow = 8,
    }

    [ComVisible(true)]
    public delegate void CellValidationErrorEventHandler(object sender, CellValidationErrorEventArgs e);

    [ComVisible(true)]
    public delegate void CellValueChangedEventHandler(object sender, CellValueChangedEventArgs e);

    internal enum CellValueCommittedEventType
    {
        None = 0,
        CellDeactivated = 1,
        NodeDeactivated = 2,
        LostFocus = 3,
    }

    /// <summary>
    /// Carries plain EventArgs with no extra data; any method taking an object and EventArgs fits.
    /// </summary>
    [ComVisible(true)]
    public delegate void ChangedEventHandler(object sender, EventArgs e);

    /// <summary>
    /// Default (0) and None (1) are separate values; an unset field holds Default, not None.
    /// </summary>
    [ComVisible(true)]
    public enum ColumnAutoSizeMode
    {
        Default = 0,
        None = 1,
        VisibleNodes = 2,
        AllNodes = 3,
        AllNodesWithDescendants = 4,
    }

    [ComVisible(true)]
    public delegate void ColumnSetGeneratedEventHandler(object sender, ColumnSetGeneratedEventArgs e);

    [ComVisible(true)]
    public delegate void DataErrorEventHandler(object sender, DataErrorEventArgs e);

    /// <summary>
    /// All is 7, the union OnNode | AboveNode | BelowNode (1 + 2 + 4), so masking any combination
    /// with All leaves it unchanged.
    /// </summary>
    [Flags]
    internal enum DropLinePositionEnum
    {
        None = 0,
        OnNode = 1,
        AboveNode = 2,
        BelowNode = 4,
        All = 7,
    }

    [ComVisible(true)]
    public enum EventGroups
    {
        AllEvents = 0,
        BeforeEvents = 1,
        AfterEvents = 2,
    }

    [ComVisible(true)]
    public enum ExpandAllType
    {
        Always = 0,
        OnlyNodesWithChildren = 1,
    }

    [ComVisible(true)]
    public enum HideExpansionIndicators
    {
        Default = 0,
        Never = 1,
        OnLostFocus = 2,
        OnMouseLeave = 3,
        OnLostFocusAndNotMouseOver = 4,
    }

    /// <summary>
    /// Contract for a layout item adjusted from mouse points. Implementers report whether
    /// left-right or up-down adjustment is possible at a point, and supply the allowed range and
    /// the cursor. They receive the change through ApplyAdjustment as a Point delta or through the
    /// per-axis OnNewDeltaX and OnNewDeltaY calls.
    /// </summary>
    internal interface IAdjustableLayoutItem
    {
        bool SupportsLeftRightAdjustmentsFromPoint(Point point, bool header);

        bool SupportsUpDownAdjustmentsFromPoint(Point point, bool header);

        void ApplyAdjustment(Point delta, UIElement dragElement);

        /// <summary>
        /// Returns the range through an out parameter, so every implementation must assign it
        /// before returning.
        /// </summary>
        void GetAdjustmentRange(Point point, out UIElementAdjustmentRangeParams range, UIElement element, LayoutItemResizeDirection resizeDirection);

        bool CanStartAdjustment(MouseEventArgs e, bool allowSpanResizing, Orientation resizeDirection, UIElement element);

        void OnNewDeltaX(int newDeltaX, UIElement element);

        void OnNewDeltaY(int newDeltaX, UIElement element);

        Cursor GetAdjustableCursor(Point point, bool allowSpanResizing, LayoutItemResizeDirection resizeDirection);

        void OnElementAdjustmentAborted();
    }

    /// <summary>
    /// Each sizing query takes a ScrollBarType, so one implementation answers separately for each
    /// scroll bar.
    /// </summary>
    internal interface IScrollableControl
    {
        void DirtyControl();

        bool IsScrollShown(ScrollBarType scrollBarType);

        Rectangle RectInsideBorders { get; }

        Control Control { get; }

        int MaxSize(ScrollBarType scrollBarType);

        int MinSize(ScrollBarType scrollBarType);

        /// <summary>
        /// newPostion is passed by ref, so the implementation can read the proposed position and
        /// replace it, and the caller sees the new value after the call.
        /// </summary>
        void OnScroll(ScrollBarType scrollBarType, ScrollEventArgs arg, ref int newPostion);

        int LargeChange(ScrollBarType scrollBarType);
    }

    [ComVisible(true)]
    public delegate void InitializeDataNodeEventHandler(object sender, InitializeDataNodeEventArgs e);

    /// <summary>
    /// Flags in two groups: KeyDown, KeyPress and KeyUp use the low bits 1, 2 and 4, while Node
    /// (4096) and Cell (8192) use high bits. A target and a key kind therefore combine without
    /// overlap; for example, Cell | KeyDown is 8193.
    /// </summary>
    [Flags]
    internal enum KeyMessageType
    {
        None = 0,
        Node = 4096,
        Cell = 8192,
        KeyDown = 1,
        KeyPress = 2,
        KeyUp = 4,
    }

    internal enum LayoutItemResizeDirection
    {
        Horizontal = 0,
        Vertical = 1,
        Diagnonal = 2,
    }

    internal enum LayoutItemType
    {
        Header = 0,
        Cell = 1,
    }

    [ComVisible(true)]
    public enum LayoutSizing
    {
        Default = 0,
        None = 1,
        Horizontal = 2,
        Vertical = 3,
        Both = 4,
    }

    internal enum NavigationDirection
    {
        None = 0,
        Next = 1,
        Previous = 2,
        Above = 3,
        Below = 4,
        First = 5,
        Last = 6,
    }

    internal enum NodeColumnRelationship
    {
        Display = 0,
        Data = 1,
    }

    [ComVisible(true)]
    public enum NodeConnectorStyle
    {
        Default = 0,
        None = 1,
        Dotted = 2,
        Dashed = 3,
        Solid = 4,
        Inset = 5,
        Raised = 6,
    }

    /// <summary>
    /// ToggleExpansionWhenExpansionIndicatorVisible is 3, after None (2), so the numeric order does
    /// not group the two toggle options.
    /// </summary>
    [ComVisible(true)]
    public enum NodeDoubleClickAction
    {
        Default = 0,
        ToggleExpansion = 1,
        None = 2,
        ToggleExpansionWhenExpansionIndicatorVisible = 3,
    }

    [ComVisible(true)]
    public enum NodeLayoutLabelPosition
    {
        Default = 0,
        None = 1,
        Left = 2,
        Top = 3,
        Right = 4,
        Bottom = 5,
        LabelOnly = 6,
    }

    [ComVisible(true)]
    public enum NodeLayoutLabelStyle
    {
        Default = 0,
        Separate = 1,
        WithCellData = 2,
    }

    [ComVisible(true)]
    public enum NodePosition
    {
        First = 0,
        Last = 1,
        Previous = 2,
        Next = 3,
    }

    [ComVisible(true)]
    public enum NodeStyle
    {
        Default = 0,
        CheckBox = 1,
        CheckBoxTriState = 2,
        OptionButton = 3,
        Standard = 4,
        SynchronizedCheckBox = 5,
    }

    /// <summary>
    /// Declared in Infragistics.Win.UltraWinTree, so inside this namespace the plain name Nullable
    /// resolves to this enum before System.Nullable. The T? syntax and the generic
    /// Nullable&lt;T&gt; are not affected.
    /// </summary>
    [ComVisible(true)]
    public enum Nullable
    {
        Automatic = 0,
        DbNull = 1,
        EmptyString = 2,
        Nothing = 3,
        Disallow = 4,
    }

    [ComVisible(true)]
    public delegate void PasteErrorEventHandler(object sender, PasteErrorEventArgs e);
}
