/*
 * Defines the enumerations and event-handler delegates shared by the toolbars and ribbon code.
 * Public members are marked ComVisible so COM clients can use them, and internal ones are visible
 * only inside the assembly. Most enums number their members from zero in declaration order. The
 * Flags enums instead give each option its own bit so options combine, and a few use special
 * values such as -1 for All or a repeated last value. Every delegate takes a sender and its own
 * EventArgs type.
 */
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    internal enum RibbonItemType
    {
        TabItem = 0,
        TabItemToolbarTool = 1,
        QatTool = 2,
        ApplicationMenu = 3,
        SystemMenu = 4,
        RibbonTool = 5,
        RibbonGroupDialogBoxLauncher = 6,
        RibbonGroupDropDownButton = 7,
    }

    internal enum RibbonLayoutItemDirection
    {
        Above = 0,
        Below = 1,
        Left = 2,
        Right = 3,
    }

    /// <summary>
    /// Phases run from MinimumSize (0) to MaximumSize (11), with PreferredSize (9) between the
    /// shrinking phases below it and IncreasingPreviewItems above it.
    /// CollapsingExpandingLargeTools2 is 3 and comes before CollapsingExpandingLargeTools at 5, so
    /// numeric order follows the declaration, not the name suffix.
    /// </summary>
    internal enum RibbonLayoutPhase
    {
        MinimumSize = 0,
        CollapseRibbonGroup = 1,
        RemovingToolCaptions = 2,
        CollapsingExpandingLargeTools2 = 3,
        CollapsingExpandingGallery = 4,
        CollapsingExpandingLargeTools = 5,
        RemoveSeparators = 6,
        ReduceRowCount = 7,
        ReducingPreviewItems = 8,
        PreferredSize = 9,
        IncreasingPreviewItems = 10,
        MaximumSize = 11,
    }

    /// <summary>
    /// Office2013 is 3 here but 6 in ToolbarFormBorderStyle and 9 in ToolbarStyle, so these style
    /// enums cannot be converted into each other by a numeric cast; map them by name.
    /// </summary>
    internal enum RibbonStyle
    {
        Fluent = 0,
        Scenic = 1,
        Office2010 = 2,
        Office2013 = 3,
    }

    /// <summary>
    /// ComVisible(true) exposes the type to COM callers; the other public types below carry the
    /// same attribute.
    /// </summary>
    [ComVisible(true)]
    public delegate void RibbonTabEventHandler(object sender, RibbonTabEventArgs e);

    [ComVisible(true)]
    public enum RibbonToolSize
    {
        /// <summary>
        /// Default is 0, so an unassigned field of this type holds Default rather than a concrete
        /// size.
        /// </summary>
        Default = 0,
        ImageOnly = 1,
        Normal = 2,
        Large = 3,
    }

    /// <summary>
    /// Each option is one bit, so options combine with |; AllowCustomizeDialog |
    /// AllowToolbarLocking is 1 + 4 = 5. All is -1, which in two's complement sets every bit, so a
    /// test of any flag against All succeeds, including bits not named here.
    /// </summary>
    [System.Flags]
    [ComVisible(true)]
    public enum RuntimeCustomizationOptions
    {
        None = 0,
        AllowCustomizeDialog = 1,
        AllowAltClickToolDragging = 2,
        AllowToolbarLocking = 4,
        AllowImageEditing = 8,
        All = -1,
    }

    internal enum ScrollDirection
    {
        ScrollNone = 0,
        ScrollUp = 1,
        ScrollDown = 2,
    }

    [ComVisible(true)]
    public enum SelectionDisplayStyle
    {
        Default = 0,
        None = 1,
        HighlightImageOnly = 2,
        HighlightEntireItem = 3,
    }

    [ComVisible(true)]
    public enum ShowGalleryItemText
    {
        Default = 0,
        Always = 1,
        OnlyInDropDown = 2,
        Never = 3,
    }

    [ComVisible(true)]
    public enum StateButtonMenuDisplayStyle
    {
        DisplayToolImage = 0,
        DisplayCheckmark = 1,
    }

    [ComVisible(true)]
    public enum StateButtonToolbarDisplayStyle
    {
        Button = 0,
        Glyph = 1,
    }

    /// <summary>
    /// Close, Minimize, Restore, Maximize and ContextHelp have large values and are not in
    /// ascending order. RibbonDisplayOptions is 1, far apart from them, so all six values stay
    /// distinct.
    /// </summary>
    internal enum SystemButtonId
    {
        Close = 61536,
        Minimize = 61472,
        Restore = 61728,
        Maximize = 61488,
        ContextHelp = 61824,
        RibbonDisplayOptions = 1,
    }

    internal enum SystemMenuSource
    {
        ActiveMdiChild = 0,
        DockWithinContainerForm = 1,
    }

    [ComVisible(true)]
    public enum TabItemAreaDisplayStyle
    {
        Visible = 0,
        HideTabs = 1,
        Hidden = 2,
    }

    /// <summary>
    /// IgnoreTaskPaneInfo is 0, so it is the value held by an unassigned field or by
    /// default(TaskPaneFilterMode).
    /// </summary>
    internal enum TaskPaneFilterMode
    {
        IgnoreTaskPaneInfo = 0,
        OnlyIncludeTaskPaneTools = 1,
        OnlyIncludeNonTaskPaneTools = 2,
    }

    internal enum TaskPaneNavigationToolType
    {
        Home = 0,
        Back = 1,
        Forward = 2,
    }

    [ComVisible(true)]
    public delegate void TaskPaneToolResizeEventHandler(object sender, TaskPaneToolResizeEventArgs e);

    [ComVisible(true)]
    public enum TaskPaneToolResizeMode
    {
        Default = 0,
        AutoSizeBothDimensions = 1,
        AutoSizeNonScrollingDimension = 2,
    }

    [ComVisible(true)]
    public delegate void TaskPaneToolbarEventHandler(object sender, TaskPaneToolbarEventArgs e);

    [ComVisible(true)]
    public delegate void TearawayToolbarCreatedEventHandler(object sender, TearawayToolbarCreatedEventArgs e);

    [ComVisible(true)]
    public delegate void ToolClickEventHandler(object sender, ToolClickEventArgs e);

    [ComVisible(true)]
    public enum ToolDisplayStyle
    {
        Default = 0,
        DefaultForToolType = 1,
        TextOnlyAlways = 2,
        TextOnlyInMenus = 3,
        ImageAndText = 4,
        ImageOnlyOnToolbars = 5,
    }

    [ComVisible(true)]
    public enum ToolDragAction
    {
        Move = 0,
        Copy = 1,
        Remove = 2,
    }

    [ComVisible(true)]
    public delegate void ToolDropdownEventHandler(object sender, ToolDropdownEventArgs e);

    [ComVisible(true)]
    public delegate void ToolEditErrorEventHandler(object sender, ToolEditErrorEventArgs e);

    [ComVisible(true)]
    public delegate void ToolEventHandler(object sender, ToolEventArgs e);

    [ComVisible(true)]
    public delegate void ToolKeyEventHandler(object sender, ToolKeyEventArgs e);

    [ComVisible(true)]
    public delegate void ToolKeyPressEventHandler(object sender, ToolKeyPressEventArgs e);

    [ComVisible(true)]
    public enum ToolOrientation
    {
        Default = 0,
        BaseOnToolbarOrientation = 1,
        Horizontal = 2,
        Vertical = 3,
    }

    /// <summary>
    /// Stored as a byte, so every member must fit in 0 to 255; the values here run 0 to 12.
    /// Converting to or from int needs an explicit cast.
    /// </summary>
    internal enum ToolOwnerType : byte
    {
        None = 0,
        ApplicationMenuFooterToolbar = 1,
        ApplicationMenuLeftArea = 2,
        ApplicationMenuRightArea = 3,
        MiniToolbar = 4,
        NavigationToolbar = 5,
        PopupMenu = 6,
        QuickAccessToolbar = 7,
        RibbonGroup = 8,
        RibbonTabItemToolbar = 9,
        Toolbar = 10,
        ToolbarsManager = 11,
        ApplicationMenu2010NavigationMenu = 12,
    }

    /// <summary>
    /// Each edge is a separate bit, so a corner is a combination; Bottom | Right is 2 + 8 = 10.
    /// Undefined (0) means no edge, and HasFlag(Undefined) is true for any value, so test for it
    /// with equality.
    /// </summary>
    [System.Flags]
    internal enum ToolResizeEdges
    {
        Undefined = 0,
        Top = 1,
        Bottom = 2,
        Left = 4,
        Right = 8,
    }

    [ComVisible(true)]
    public enum ToolSortingPrecedence
    {
        UsageDataBeforePriority = 0,
        PriorityBeforeUsageData = 1,
        PriorityOnly = 2,
    }

    [ComVisible(true)]
    public enum ToolTipDisplayStyle
    {
        Formatted = 0,
        Standard = 1,
        None = 2,
    }

    [ComVisible(true)]
    public enum ToolbarChangeType
    {
        Created = 0,
        Destroyed = 1,
        Opened = 2,
        Closed = 3,
        Resized = 4,
        Docked = 5,
        Undocked = 6,
        StartDrag = 7,
        EndDrag = 8,
    }

    [ComVisible(true)]
    public delegate void ToolbarEventHandler(object sender, ToolbarEventArgs e);

    /// <summary>
    /// Ids run from 0 to 74 with no gaps, so each id can index an array of LastEventId + 1 = 75
    /// slots.
    /// </summary>
    [ComVisible(true)]
    public enum ToolbarEventIds
    {
        MouseEnterElement = 0,
        MouseLeaveElement = 1,
        AfterComponentReset = 2,
        AfterCustomizeDialogClosed = 3,
        AfterToolActivate = 4,
        AfterToolCloseup = 5,
        AfterToolDeactivate = 6,
        AfterToolbarReset = 7,
        BeforeComponentReset = 8,
        BeforeDisplayCustomizeDialog = 9,
        BeforeDisplayMoreItemsDialog = 10,
        BeforeToolActivate = 11,
        BeforeToolbarListDropdown = 12,
        BeforeToolbarReset = 13,
        BeforeToolDropdown = 14,
        AfterToolDropdown = 15,
        ToolbarModified = 16,
        ToolClick = 17,
        ToolDoubleClick = 18,
        ToolKeyDown = 19,
        ToolKeyPress = 20,
        ToolKeyUp = 21,
        ToolValueChanged = 22,
        TearawayToolbarCreated = 23,
        BeforeTaskPaneToolSelected = 24,
        AfterTaskPaneToolSelected = 25,
        TaskPaneToolResize = 26,
        BeforeToolDragBegin = 27,
        AfterToolDragEnd = 28,
        BeforeShortcutKeyProcessed = 29,
        BeforeToolEnterEditMode = 30,
        AfterToolEnterEditMode = 31,
        BeforeToolExitEditMode = 32,
        AfterToolExitEditMode = 33,
        ToolEditError = 34,
        BeforeRibbonTabSelected = 35,
        AfterRibbonTabSelected = 36,
        GalleryToolActiveItemChange = 37,
        GalleryToolFilterChange = 38,
        GalleryToolItemClick = 39,
        AfterApplicationMenuCloseUp = 40,
        AfterApplicationMenuDropDown = 41,
        BeforeApplicationMenuDropDown = 42,
        QuickAccessToolbarModified = 43,
        BeforeRibbonTabDropDown = 44,
        AfterRibbonTabDropDown = 45,
        AfterRibbonTabCloseUp = 46,
        BeforeRibbonGroupDropDown = 47,
        AfterRibbonGroupDropDown = 48,
        AfterRibbonGroupCloseUp = 49,
        AfterMiniToolbarHidden = 50,
        AfterMiniToolbarShown = 51,
        BeforeMiniToolbarShown = 52,
        AfterNavigation = 53,
        BeforeNavigation = 54,
        BeforeApplicationMenu2010Displayed = 55,
        AfterApplicationMenu2010Displayed = 56,
        AfterApplicationMenu2010Closed = 57,
        BeforeApplicationMenu2010Closed = 58,
        BeforeRibbonCustomizationDialogDisplayed = 59,
        AfterRibbonCustomizationDialogClosed = 60,
        Restored = 61,
        LoadHelperComplete = 62,
        BeforeAutoHideRibbonDropDown = 63,
        AfterAutoHideRibbonDropDown = 64,
        AfterAutoHideRibbonCloseUp = 65,
        GestureQueryStatus = 66,
        GestureStarting = 67,
        PanGesture = 68,
        ZoomGesture = 69,
        RotateGesture = 70,
        PressAndTapGesture = 71,
        TwoFingerTapGesture = 72,
        PressAndHoldGesture = 73,
        GestureCompleted = 74,
        /// <summary>
        /// Shares the value 74 with GestureCompleted, the highest id above, so 0 through
        /// LastEventId spans every event id. Because two names share 74, converting that value to
        /// text may give either name. The attribute hides this member from editor completion lists.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        LastEventId = 74,
    }

    /// <summary>
    /// Office2010 and Office2013 are 5 and 6 here but 8 and 9 in ToolbarStyle, so values match
    /// between the two enums by name, not by number.
    /// </summary>
    [ComVisible(true)]
    public enum ToolbarFormBorderStyle
    {
        None = 0,
        Office2007 = 1,
        Themed = 2,
        NonThemed = 3,
        ScenicRibbon = 4,
        Office2010 = 5,
        Office2013 = 6,
    }

    [ComVisible(true)]
    public delegate void ToolbarModifiedEventHandler(object sender, ToolbarModifiedEventArgs e);

    [ComVisible(true)]
    public enum ToolbarStyle
    {
        Default = 0,
        Office2000 = 1,
        Office2003 = 2,
        VisualStudio2005 = 3,
        OfficeXP = 4,
        Office2007 = 5,
        WindowsVista = 6,
        ScenicRibbon = 7,
        Office2010 = 8,
        Office2013 = 9,
    }

    /// <summary>
    /// Unlike the other flag enums here, Default is the bit 1 rather than zero, and None is 0.
    /// GalleryItems through MainMenuTools take the bits 2 to 64. MenuItems | Ribbon is 4 + 8 = 12,
    /// and All (-1) sets every bit, Default's included.
    /// </summary>
    [System.Flags]
    [ComVisible(true)]
    public enum ToolbarTransitionAreas
    {
        Default = 1,
        None = 0,
        GalleryItems = 2,
        MenuItems = 4,
        Ribbon = 8,
        RibbonTools = 16,
        ToolbarTools = 32,
        MainMenuTools = 64,
        All = -1,
    }

    /// <summary>
    /// Standard is 0, so an unassigned field of this type holds Standard; the eleven kinds run from
    /// 0 to 10.
    /// </summary>
    internal enum ToolbarType
    {
        Standard = 0,
        Popup = 1,
        Tearaway = 2,
        TaskPaneHeader = 3,
        QuickAccessToolbar = 4,
        ApplicationMenuFooterToolbar = 5,
        TabItemAreaToolbar = 6,
        MiniToolbar = 7,
        MdiParentMenuBar = 8,
        NavigationToolbar = 9,
        ControlContainerHostForPopupMenu = 10,
    }

    [ComVisible(true)]
    public enum VerticalDisplayStyle
    {
        ShowAsButton = 0,
        Hide = 1,
    }

    /// <summary>
    /// Each member is a single bit, so both together are 1 | 2 = 3 and None means neither is set.
    /// </summary>
    [System.Flags]
    internal enum WmPaintEvents
    {
        None = 0,
        WM_NCPAINT = 1,
        WM_ERASEBKGND = 2,
    }
}
