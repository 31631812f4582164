/*
 * Declares the COM-visible enumerations and event-handler delegates of the Infragistics tab
 * control. Most events come in pairs, an -ing delegate and an -ed delegate, for the active tab,
 * the selected tab, moving, closing, actions and the new-tab button. UltraTabControlEventId
 * numbers these events in the same paired order. UltraTabControlAction lists the navigation,
 * selection and close commands, UltraTabControlPropertyId names the properties, and
 * UltraTabControlStates is a bit set of conditions.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTabControl
{
    [ComVisible(true)]
    public delegate void ActiveTabChangedEventHandler(object sender, ActiveTabChangedEventArgs e);

    [ComVisible(true)]
    public delegate void ActiveTabChangingEventHandler(object sender, ActiveTabChangingEventArgs e);

    [ComVisible(true)]
    public delegate void AfterNewTabButtonClickedEventHandler(object sender, TabEventArgs e);

    /// <summary>
    /// Unlike its After counterpart, which receives TabEventArgs, this handler receives
    /// CancelEventArgs, whose Cancel property a handler can set to true.
    /// </summary>
    [ComVisible(true)]
    public delegate void BeforeNewTabButtonClickedEventHandler(object sender, CancelEventArgs e);

    /// <summary>
    /// Default is 0, so a field of this type that is never set reads as Default.
    /// </summary>
    [ComVisible(true)]
    public enum NavigationStyle
    {
        Default = 0,
        Activate = 1,
        AutoSelect = 2
    }

    [ComVisible(true)]
    public delegate void PerformedActionEventHandler(object sender, PerformedActionEventArgs e);

    [ComVisible(true)]
    public delegate void PerformingActionEventHandler(object sender, PerformingActionEventArgs e);

    [ComVisible(true)]
    public delegate void SelectedTabChangedEventHandler(object sender, SelectedTabChangedEventArgs e);

    [ComVisible(true)]
    public delegate void SelectedTabChangingEventHandler(object sender, SelectedTabChangingEventArgs e);

    /// <summary>
    /// The values are 0 and 2, and no member has the value 1. Compare against the named members
    /// instead of treating this enum as a 0/1 value.
    /// </summary>
    [ComVisible(true)]
    public enum SortDirection
    {
        Ascending = 0,
        Descending = 2
    }

    [ComVisible(true)]
    public delegate void TabClosedEventHandler(object sender, TabClosedEventArgs e);

    [ComVisible(true)]
    public delegate void TabClosingEventHandler(object sender, TabClosingEventArgs e);

    [ComVisible(true)]
    public delegate void TabDataInitializedEventHandler(object sender, TabDataInitializedEventArgs e);

    [ComVisible(true)]
    public delegate void TabMovedEventHandler(object sender, TabMovedEventArgs e);

    [ComVisible(true)]
    public delegate void TabMovingEventHandler(object sender, TabMovingEventArgs e);

    [ComVisible(true)]
    public delegate void TabPageResizedEventHandler(object sender, TabPageResizedEventArgs e);

    /// <summary>
    /// Numbering starts at 1, so an unset field, which holds 0, matches no member. Activate
    /// commands (1 to 8) and Select commands (9 to 16) form parallel groups, followed by
    /// SelectActiveTab at 17, Navigate commands from 18 to 29, and CloseActiveTab at 30.
    /// </summary>
    [ComVisible(true)]
    public enum UltraTabControlAction
    {
        ActivateTabNextPage = 1,
        ActivateTabPreviousPage = 2,
        ActivateFirstTab = 3,
        ActivateLastTab = 4,
        ActivateNextTab = 5,
        ActivatePreviousTab = 6,
        ActivateTabNextRow = 7,
        ActivateTabPreviousRow = 8,
        SelectTabNextPage = 9,
        SelectTabPreviousPage = 10,
        SelectFirstTab = 11,
        SelectLastTab = 12,
        SelectNextTab = 13,
        SelectPreviousTab = 14,
        SelectTabNextRow = 15,
        SelectTabPreviousRow = 16,
        SelectActiveTab = 17,
        NavigateLeft = 18,
        NavigateRight = 19,
        NavigateUp = 20,
        NavigateDown = 21,
        NavigateToLastTab = 22,
        NavigateToFirstTab = 23,
        NavigatePageDown = 24,
        NavigatePageUp = 25,
        NavigateNextRow = 26,
        NavigatePreviousRow = 27,
        NavigateNextTab = 28,
        NavigatePreviousTab = 29,
        CloseActiveTab = 30
    }

    [ComVisible(true)]
    public enum UltraTabControlEventGroup
    {
        AllEvents = 0,
        BeforeEvents = 1,
        AfterEvents = 2
    }

    /// <summary>
    /// Ids 2 to 17 are the control's own events, numbered in before/after pairs such as TabClosing
    /// 14 and TabClosed 15. The first two ids cover the mouse entering and leaving an element.
    /// </summary>
    [ComVisible(true)]
    public enum UltraTabControlEventId
    {
        MouseEnterElement = 0,
        MouseLeaveElement = 1,
        SelectedTabChanging = 2,
        SelectedTabChanged = 3,
        TabDataInitialized = 4,
        TabMoving = 5,
        TabMoved = 6,
        TabPageResized = 7,
        TabScrolling = 8,
        TabScrolled = 9,
        PerformingAction = 10,
        PerformedAction = 11,
        ActiveTabChanging = 12,
        ActiveTabChanged = 13,
        TabClosing = 14,
        TabClosed = 15,
        BeforeNewTabButtonClicked = 16,
        AfterNewTabButtonClicked = 17,
        /// <summary>
        /// NextEventId is 18, one past the last real id, and EditorBrowsable(Never) hides it from
        /// code completion.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        NextEventId = 18
    }

    /// <summary>
    /// Numbering starts at 1 and runs without gaps to 82. Because 0 matches no member, an unset
    /// field of this type holds an unnamed value.
    /// </summary>
    [ComVisible(true)]
    public enum UltraTabControlPropertyId
    {
        AllowMoving = 1,
        AllowTabMoving = 2,
        Appearance = 3,
        Appearances = 4,
        DataMember = 5,
        DataSource = 6,
        Enabled = 7,
        ExcludedSharedControls = 8,
        HotTrack = 9,
        HotTrackAppearance = 10,
        Key = 11,
        ImageList = 12,
        ImageSize = 13,
        ImageTransparentColor = 14,
        MaxVisibleTabRows = 15,
        MultiRowSelectionStyle = 16,
        ScrollTrackExtent = 17,
        ScrollButtonTypes = 18,
        SelectedAppearance = 19,
        SelectedTabAppearance = 20,
        SharedControls = 21,
        ShowToolTips = 22,
        Style = 23,
        TabKeyMember = 24,
        TabLayoutStyle = 25,
        TabOrientation = 26,
        TabPadding = 27,
        TabPageMargins = 28,
        Tabs = 29,
        TabPageSize = 30,
        TabSize = 31,
        TabTextMember = 32,
        Text = 33,
        TextOrientation = 34,
        ToolTipText = 35,
        ToolTipTextMember = 36,
        UseMnemonics = 37,
        Visible = 38,
        SortDirection = 39,
        SortMember = 40,
        FixedWidth = 41,
        MaxTabWidth = 42,
        AutoSelect = 43,
        AutoSelectDelay = 44,
        ScrollButtons = 45,
        TabsPerRow = 46,
        InterRowSpacing = 47,
        InterTabSpacing = 48,
        ScaleImages = 49,
        ScrollButtonStyle = 50,
        ShowButtonSeparators = 51,
        TabButtonStyle = 52,
        NavigationStyle = 53,
        ActiveAppearance = 54,
        ActiveTabAppearance = 55,
        ScrollArrowStyle = 56,
        MinTabWidth = 57,
        ScrollButtonAppearance = 58,
        ScrollTrackAppearance = 59,
        TabHeaderAreaAppearance = 60,
        ClientAreaAppearance = 61,
        ViewStyle = 62,
        ShowPartialTabs = 63,
        ShowTabListButton = 64,
        TabListButtonAppearance = 65,
        SpaceAfterTabs = 66,
        SpaceBeforeTabs = 67,
        UseHotTracking = 68,
        AllowTabClosing = 69,
        TabCloseButtonAlignment = 70,
        CloseButtonAlignment = 71,
        CloseButtonLocation = 72,
        AllowClosing = 73,
        CloseButtonVisibility = 74,
        TabCloseButtonVisibility = 75,
        CloseButtonAppearance = 76,
        HotTrackCloseButtonAppearance = 77,
        PressedCloseButtonAppearance = 78,
        NewTabButtonLocation = 79,
        NewTabButtonAppearance = 80,
        PressedNewTabButtonAppearance = 81,
        HotTrackNewTabButtonAppearance = 82
    }

    /// <summary>
    /// Values are powers of two from 1 to 2048 and combine with bitwise OR. A state holding
    /// FirstTab, LastTab and TabsDisplayed is 1 + 2 + 256 = 259. No member is 0.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum UltraTabControlStates
    {
        FirstTab = 1,
        LastTab = 2,
        FirstTabRow = 4,
        LastTabRow = 8,
        IsMultiRow = 16,
        TabControl = 32,
        TabStripControl = 64,
        TabOrientationVertiical = 128,
        TabsDisplayed = 256,
        ActiveTabIsSelected = 512,
        ActiveTabCanBeClosed = 1024,
        WizardStyle = 2048
    }

    /// <summary>
    /// Many names match TabStyle in UltraWinTabs, but the numbers differ: Wizard is 8 here and 6
    /// there. A conversion between the two must therefore map by name, not cast by value.
    /// </summary>
    [ComVisible(true)]
    public enum UltraTabControlStyle
    {
        Default = 0,
        PropertyPage = 1,
        PropertyPageSelected = 2,
        PropertyPageFlat = 3,
        PropertyPage2003 = 4,
        StateButtons = 5,
        VisualStudio = 6,
        Flat = 7,
        Wizard = 8,
        Excel = 9,
        NotePage = 10,
        NotePageFlat = 11,
        VisualStudio2005 = 12,
        Office2007Ribbon = 13
    }

    /// <summary>
    /// It has the same members and values as the status bar's ViewStyle, yet it is a separate type
    /// in this namespace.
    /// </summary>
    [ComVisible(true)]
    public enum ViewStyle
    {
        Default = 0,
        Office2003 = 1,
        VisualStudio2005 = 2,
        Standard = 3,
        Office2007 = 4
    }
}
