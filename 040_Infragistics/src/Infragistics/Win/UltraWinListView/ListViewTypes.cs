/*
 * Declares the list view's shared types: public COM-visible enums for column sizing, check boxes,
 * selection, sorting, tooltips, alignment, keyboard actions, event ids and control states, and
 * COM-visible event-handler delegates for column, item, edit-error and tooltip events. Internal
 * enums track drag direction, edit-mode phase, item states, appearance-resolution steps,
 * navigation and application-styling roles. Most enums count up from zero in declaration order;
 * the [Flags] ones use powers of two so that values combine bitwise.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinListView
{
    /// <summary>
    /// Default is 0, so a field of this type that is never set reads as Default rather than None.
    /// </summary>
    [ComVisible(true)]
    public enum AutoFitColumns : int
    {
        Default = 0,
        None = 1,
        ResizeAllColumns = 2,
    }

    [ComVisible(true)]
    public enum CheckBoxStyle : int
    {
        None = 0,
        CheckBox = 1,
        TriState = 2,
    }

    /// <summary>
    /// Bit flags: Header, VisibleItems and AllItems are the single bits 2, 4 and 8, and the two
    /// combined members are their ORs. Default is 0 and carries no bits, while None is the bit 1,
    /// so HasFlag(None) is false for Default.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum ColumnAutoSizeMode : int
    {
        Default = 0,
        None = 1,
        Header = 2,
        VisibleItems = 4,
        AllItems = 8,
        /// <summary>
        /// Header (2) | VisibleItems (4) = 6.
        /// </summary>
        VisibleItemsAndHeader = 6,
        /// <summary>
        /// Header (2) | AllItems (8) = 10; VisibleItems and AllItems are separate bits, so 4 | 8 =
        /// 12 is also representable but has no name.
        /// </summary>
        AllItemsAndHeader = 10,
    }

    /// <summary>
    /// None is 0 and thus the default; Before and After are the only other values.
    /// </summary>
    internal enum ColumnDragDirection : int
    {
        None = 0,
        Before = 1,
        After = 2,
    }

    /// <summary>
    /// Like every delegate in this namespace block, it has the (object sender, typed args e) shape
    /// and is marked ComVisible for COM clients.
    /// </summary>
    [ComVisible(true)]
    public delegate void ColumnMovedEventHandler(object sender, ColumnMovedEventArgs e);

    [ComVisible(true)]
    public delegate void ColumnMovingEventHandler(object sender, ColumnMovingEventArgs e);

    [ComVisible(true)]
    public delegate void ColumnResizedEventHandler(object sender, ColumnResizedEventArgs e);

    [ComVisible(true)]
    public delegate void ColumnResizingEventHandler(object sender, ColumnResizingEventArgs e);

    /// <summary>
    /// None is 0; the two other values tell a drag of the adjustable area apart from a double-click
    /// on it.
    /// </summary>
    [ComVisible(true)]
    public enum ColumnResizingUIAction : int
    {
        None = 0,
        AdjustableAreaDrag = 1,
        AdjustableAreaDoubleClick = 2,
    }

    [ComVisible(true)]
    public delegate void ColumnSortedEventHandler(object sender, ColumnSortedEventArgs e);

    [ComVisible(true)]
    public delegate void ColumnSortingEventHandler(object sender, ColumnSortingEventArgs e);

    [ComVisible(true)]
    public delegate void EditErrorEventHandler(object sender, EditErrorEventArgs e);

    /// <summary>
    /// Internal edit-mode phases numbered 0 to 3 in the order not in, entering, in, exiting.
    /// </summary>
    internal enum EditModePhase : int
    {
        NotInEditMode = 0,
        EnteringEditMode = 1,
        InEditMode = 2,
        ExitingEditMode = 3,
    }

    [ComVisible(true)]
    public enum EventGroups : int
    {
        AllEvents = 0,
        BeforeEvents = 1,
        AfterEvents = 2,
    }

    [ComVisible(true)]
    public delegate void ItemActivatedEventHandler(object sender, ItemActivatedEventArgs e);

    [ComVisible(true)]
    public delegate void ItemActivatingEventHandler(object sender, ItemActivatingEventArgs e);

    [ComVisible(true)]
    public enum ItemAlignment : int
    {
        LeftToRight = 0,
        TopToBottom = 1,
    }

    /// <summary>
    /// Internal; names which part of an item (whole area, text, embedded editor or image) an
    /// appearance is resolved for.
    /// </summary>
    internal enum ItemAppearanceResolutionContext : int
    {
        ItemArea = 0,
        TextArea = 1,
        EmbeddableEditor = 2,
        Image = 3,
    }

    /// <summary>
    /// Values are explicit, so reordering lines would not change them; they run from EditMode 0 to
    /// Final 8 with no gaps.
    /// </summary>
    internal enum ItemAppearanceResolutionPhase : int
    {
        EditMode = 0,
        HotTracking = 1,
        Active = 2,
        Selected = 3,
        ItemIndividual = 4,
        MainColumn = 5,
        ItemGeneral = 6,
        Control = 7,
        Final = 8,
    }

    [ComVisible(true)]
    public delegate void ItemCheckStateChangedEventHandler(object sender, ItemCheckStateChangedEventArgs e);

    [ComVisible(true)]
    public delegate void ItemCheckStateChangingEventHandler(object sender, ItemCheckStateChangingEventArgs e);

    [ComVisible(true)]
    public delegate void ItemDoubleClickEventHandler(object sender, ItemDoubleClickEventArgs e);

    [ComVisible(true)]
    public delegate void ItemEnteredEditModeEventHandler(object sender, ItemEnteredEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void ItemEnteringEditModeEventHandler(object sender, ItemEnteringEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void ItemExitedEditModeEventHandler(object sender, ItemExitedEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void ItemExitingEditModeEventHandler(object sender, ItemExitingEditModeEventArgs e);

    [ComVisible(true)]
    public delegate void ItemSelectionChangedEventHandler(object sender, ItemSelectionChangedEventArgs e);

    [ComVisible(true)]
    public delegate void ItemSelectionChangingEventHandler(object sender, ItemSelectionChangingEventArgs e);

    /// <summary>
    /// Internal item states using the distinct bits 1, 2, 4 and 8 so they can be OR-ed, e.g. Active
    /// | Selected = 12; without [Flags], ToString on such a combination yields the number "12"
    /// rather than names.
    /// </summary>
    internal enum ItemStates : int
    {
        None = 0,
        InEditMode = 1,
        HotTracking = 2,
        Active = 4,
        Selected = 8,
    }

    [ComVisible(true)]
    public enum ItemTipStyle : int
    {
        Automatic = 0,
        Hide = 1,
        ShowIfNeeded = 2,
        ShowAlways = 3,
    }

    /// <summary>
    /// LeftAndRightMouseButtons is LeftMouseButton (1) | RightMouseButton (2) = 3; None (0) means
    /// neither bit is set.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum LassoSelectMode : int
    {
        None = 0,
        LeftMouseButton = 1,
        RightMouseButton = 2,
        LeftAndRightMouseButtons = 3,
    }

    /// <summary>
    /// Internal; None is 0, the four directional values are 1 to 4, and First and Last are 5 and 6.
    /// </summary>
    internal enum NavigationDirection : int
    {
        None = 0,
        Right = 1,
        Left = 2,
        Above = 3,
        Below = 4,
        First = 5,
        Last = 6,
    }

    /// <summary>
    /// Identifiers for list view properties: Unused (0) is hidden from browsers and IntelliSense,
    /// and the visible members run 1 to 105 with no gaps and no repeats.
    /// </summary>
    [ComVisible(true)]
    public enum PropertyIds : int
    {
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        Unused = 0,
        Appearance = 1,
        Visible = 2,
        Items = 3,
        Value = 4,
        SubItems = 5,
        Enabled = 6,
        MaxLines = 7,
        AllowMoving = 8,
        AllowSizing = 9,
        AllowSorting = 10,
        DataType = 11,
        Editor = 12,
        EditorControl = 13,
        Format = 14,
        FormatProvider = 15,
        HeaderAppearance = 16,
        NullText = 17,
        ShowSortIndicators = 18,
        SortComparer = 19,
        Sorting = 20,
        ItemAppearance = 21,
        SubItemAppearance = 22,
        SubItemTipStyle = 23,
        Text = 24,
        ValueList = 25,
        VisibleInDetailsView = 26,
        VisiblePositionInDetailsView = 27,
        VisiblePositionInTilesView = 28,
        VisibleInTilesView = 29,
        Width = 30,
        SubItemColumns = 31,
        ActiveAppearance = 32,
        Alignment = 33,
        AllowEdit = 34,
        DefaultImage = 35,
        HideSelection = 36,
        HotTrackingAppearance = 37,
        SelectedAppearance = 38,
        SelectionType = 39,
        TipStyle = 40,
        ImageList = 41,
        ImageSize = 42,
        ItemSize = 43,
        Spacing = 44,
        CheckBoxStyle = 45,
        MultiColumn = 46,
        SubItemsVisibleByDefault = 47,
        AllowColumnMoving = 48,
        AllowColumnSizing = 49,
        AllowColumnSorting = 50,
        ColumnHeaderAppearance = 51,
        ColumnHeaderImageList = 52,
        ColumnHeaderImageSize = 53,
        ColumnHeaderStyle = 54,
        ColumnsShowSortIndicators = 55,
        SubItemColumnsVisibleByDefault = 56,
        FullRowSelect = 57,
        Group = 58,
        Groups = 59,
        View = 60,
        CheckState = 61,
        ActiveItem = 62,
        BorderStyle = 63,
        GroupAppearance = 64,
        ShowGroups = 65,
        ItemSettings = 66,
        ViewSettingsDetails = 67,
        ViewSettingsIcons = 68,
        ViewSettingsList = 69,
        ViewSettingsTiles = 70,
        ViewSettingsThumbnails = 71,
        MainColumn = 72,
        ItemAdded = 73,
        ItemRemoved = 74,
        ItemsCollectionCleared = 75,
        SubItemColumnAdded = 76,
        SubItemColumnRemoved = 77,
        SubItemColumnsCollectionCleared = 78,
        TextAreaAlignment = 79,
        ImageTransparentColor = 80,
        HotTracking = 81,
        GroupAdded = 82,
        GroupRemoved = 83,
        GroupsCollectionCleared = 84,
        ColumnWidth = 85,
        SelectedItems = 86,
        ItemSelectionStrategyFilter = 87,
        ColumnHeaderBorderStyle = 88,
        VisibleInToolTip = 89,
        VisiblePositionInToolTip = 90,
        SubItemsVisibleInToolTipByDefault = 91,
        AutoKeyboardSearch = 92,
        ScrollbarSmallChangeVertical = 93,
        ScrollbarSmallChangeHorizontal = 94,
        ScrollBarLook = 95,
        HeaderVisible = 96,
        HeaderMargins = 97,
        GroupHeadersVisible = 98,
        GroupHeaderMargins = 99,
        AutoFitColumns = 100,
        ColumnAutoSizeMode = 101,
        AutoSizeMode = 102,
        LassoSelectMode = 103,
        EditorComponent = 104,
        GesturesEnabled = 105,
    }

    /// <summary>
    /// Default (0) is hidden from browsing, so None, Single and Extended (1 to 3) are the values
    /// offered; an unset field still reads as Default.
    /// </summary>
    [ComVisible(true)]
    public enum SelectionType : int
    {
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        Default = 0,
        None = 1,
        Single = 2,
        Extended = 3,
    }

    /// <summary>
    /// None is 0, so unsorted is the default value of the type.
    /// </summary>
    [ComVisible(true)]
    public enum Sorting : int
    {
        None = 0,
        Ascending = 1,
        Descending = 2,
    }

    [ComVisible(true)]
    public enum SubItemTipStyle : int
    {
        Default = 0,
        Hide = 1,
        ShowIfNeeded = 2,
        ShowAlways = 3,
    }

    /// <summary>
    /// Default is 0; the four explicit sides are 1 to 4, and None comes last at 5.
    /// </summary>
    [ComVisible(true)]
    public enum TextAreaAlignment : int
    {
        Default = 0,
        Left = 1,
        Right = 2,
        Top = 3,
        Bottom = 4,
        None = 5,
    }

    /// <summary>
    /// Delegate for the tooltip-displaying event, with the same sender-and-args shape as the other
    /// delegates here.
    /// </summary>
    [ComVisible(true)]
    public delegate void ToolTipDisplayingEventHandler(object sender, ToolTipDisplayingEventArgs e);

    /// <summary>
    /// Keyboard and command actions numbered 0 to 42: activation moves in plain, NoSelect and
    /// RangeSelect variants, paging, edit-mode entry and exit, selection and check-state changes,
    /// and scrolling by small or large steps.
    /// </summary>
    [ComVisible(true)]
    public enum UltraListViewAction : int
    {
        ActivateFirst = 0,
        ActivateLast = 1,
        ActivateFirstNoSelect = 2,
        ActivateLastNoSelect = 3,
        ActivateFirstRangeSelect = 4,
        ActivateLastRangeSelect = 5,
        ActivateNext = 6,
        ActivatePrevious = 7,
        ActivateNextNoSelect = 8,
        ActivatePreviousNoSelect = 9,
        ActivateNextRangeSelect = 10,
        ActivatePreviousRangeSelect = 11,
        ActivateAbove = 12,
        ActivateBelow = 13,
        ActivateAboveNoSelect = 14,
        ActivateBelowNoSelect = 15,
        ActivateAboveRangeSelect = 16,
        ActivateBelowRangeSelect = 17,
        ActivateFirstInIconRow = 18,
        ActivateLastInIconRow = 19,
        ActivateFirstInIconColumn = 20,
        ActivateLastInIconColumn = 21,
        PageUp = 22,
        PageDown = 23,
        PageUpNoSelect = 24,
        PageDownNoSelect = 25,
        PageUpRangeSelect = 26,
        PageDownRangeSelect = 27,
        EnterEditMode = 28,
        ExitEditModeSaveChanges = 29,
        ExitEditModeDiscardChanges = 30,
        SelectItem = 31,
        SelectAllItems = 32,
        ToggleItemSelectedState = 33,
        SetNextCheckStateForSelectedItems = 34,
        ScrollVerticalBySmallDecrement = 35,
        ScrollVerticalBySmallIncrement = 36,
        ScrollVerticalByLargeDecrement = 37,
        ScrollVerticalByLargeIncrement = 38,
        ScrollHorizontalBySmallDecrement = 39,
        ScrollHorizontalBySmallIncrement = 40,
        ScrollHorizontalByLargeDecrement = 41,
        ScrollHorizontalByLargeIncrement = 42,
    }

    internal enum UltraListViewApplicationStylingCustomProperty : int
    {
        DefaultImage = 0,
        ImageTransparentColor = 1,
    }

    /// <summary>
    /// Internal roles for application styling, numbered 0 to 7 with no gaps.
    /// </summary>
    internal enum UltraListViewApplicationStylingRole : int
    {
        ListViewItem = 0,
        ListViewSubItem = 1,
        ListViewColumnHeader = 2,
        ListViewGroupHeader = 3,
        ListViewGroupItemArea = 4,
        ListViewControlArea = 5,
        ListViewLassoSelectionRectangle = 6,
        ListViewGroupHeaderLine = 7,
    }

    /// <summary>
    /// Event identifiers 0 to 30; LastEventId is hidden and equals GestureCompleted, so LastEventId
    /// + 1 = 31 is the number of distinct ids.
    /// </summary>
    [ComVisible(true)]
    public enum UltraListViewEventIds : int
    {
        MouseEnterElement = 0,
        MouseLeaveElement = 1,
        ItemActivated = 2,
        ItemActivating = 3,
        ItemSelectionChanging = 4,
        ItemSelectionChanged = 5,
        ItemDoubleClick = 6,
        ItemEnteredEditMode = 7,
        ItemEnteringEditMode = 8,
        ItemExitedEditMode = 9,
        ItemExitingEditMode = 10,
        ItemCheckStateChanged = 11,
        ItemCheckStateChanging = 12,
        ToolTipDisplaying = 13,
        ViewChanged = 14,
        ColumnMoving = 15,
        ColumnMoved = 16,
        ColumnResizing = 17,
        ColumnResized = 18,
        EditError = 19,
        ColumnSorting = 20,
        ColumnSorted = 21,
        GestureQueryStatus = 22,
        GestureStarting = 23,
        PanGesture = 24,
        ZoomGesture = 25,
        RotateGesture = 26,
        PressAndTapGesture = 27,
        TwoFingerTapGesture = 28,
        PressAndHoldGesture = 29,
        GestureCompleted = 30,
        [EditorBrowsable(EditorBrowsableState.Never)]
        LastEventId = 30,
    }

    /// <summary>
    /// Flags backed by long rather than int, with each state a single bit from 1 to 256; for
    /// example ItemActive | HasCheckboxes | SupportsSelection = 2 + 4 + 8 = 14, and None (0) means
    /// no state is set.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum UltraListViewStates : long
    {
        None = 0L,
        ItemInEditMode = 1L,
        ItemActive = 2L,
        HasCheckboxes = 4L,
        SupportsSelection = 8L,
        SupportsExtendedSelection = 16L,
        NeedsHorizontalScrollbar = 32L,
        NeedsVerticalScrollbar = 64L,
        SupportsHorizontalItemNavigation = 128L,
        LassoSelectionInProgress = 256L,
    }

    /// <summary>
    /// Details is 0 and so the default value of the type.
    /// </summary>
    [ComVisible(true)]
    public enum UltraListViewStyle : int
    {
        Details = 0,
        Icons = 1,
        List = 2,
        Tiles = 3,
        Thumbnails = 4,
    }
}
