/*
 * Declares the shared tab-strip contracts and enumerations of the Infragistics tabs layer.
 * ITabProvider supplies the strip-wide settings, the tab list and appearance resolution for the
 * client area, defaults and scroll parts. ITabItem supplies per-tab values and resolves its own
 * appearance for a given TabState. ICustomMdiTab and ITabbedMdiManager describe tabs and a manager
 * for MDI child forms. The enumerations set orientation, layout, sizing, scrolling, close buttons,
 * style and state, and TabPropertyIds names the tab properties. ITabItem and ITabProvider are
 * marked not visible to COM, unlike the other types here.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTabs
{
    /// <summary>
    /// It has the same member names and values as TextOrientation in this namespace, but it is a
    /// distinct type, so values move between the two only with a cast.
    /// </summary>
    [ComVisible(true)]
    public enum CaptionOrientation
    {
        Default = 0,
        Horizontal = 1,
        HorizontalPlus90 = 2,
        HorizontalPlus180 = 3,
        HorizontalPlus270 = 4,
        DefaultPlus90 = 5,
        DefaultPlus180 = 6,
        DefaultPlus270 = 7
    }

    /// <summary>
    /// None is 0, so a field of this type that is never set reads as None.
    /// </summary>
    [ComVisible(true)]
    public enum DragScrollDirection
    {
        None = 0,
        Previous = 1,
        Next = 2
    }

    [ComVisible(true)]
    public interface ICustomMdiTab
    {
        void InitializeMenu(ContextMenu menu);
        bool AllowClose { get; }
        void Close();
        DefaultableBoolean HotTrack { get; }
        object UniqueId { get; }
        string Text { get; }
        string ToolTip { get; }
        /// <summary>
        /// appearance and requestedProps are passed by ref, so the implementation writes into the
        /// caller's variables. The role and resolution order are passed by value.
        /// </summary>
        void ResolveAppearance(TabState tabState, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, Infragistics.Win.AppStyling.UIRole role, Infragistics.Win.AppStyling.ResolutionOrder resolutionOrder);
        int TabWidth { get; }
        bool IsMdiTab { get; set; }
        bool HasTabImage { get; }
        ImageList ImageList { get; }
        Color ImageTransparentColor { get; }
    }

    /// <summary>
    /// ComVisible(false) keeps this interface out of the COM type library, even though the
    /// neighbouring types are exported.
    /// </summary>
    [ComVisible(false)]
    public interface ITabItem
    {
        bool AllowMoving { get; }
        bool Enabled { get; }
        int FixedWidth { get; }
        bool HotTrack { get; }
        Size ImageSize { get; }
        int Index { get; }
        object Tag { get; set; }
        string Text { get; }
        string ToolTipText { get; }
        bool Visible { get; }
        /// <summary>
        /// The state argument is a flag set, so a tab that is both selected and hot arrives as
        /// Selected | Hot = 1 + 2 = 3.
        /// </summary>
        void ResolveAppearance(TabState state, ref AppearanceData appearance, ref AppearancePropFlags requestedProps);
        AccessibleObject AccessibilityObject { get; }
    }

    [ComVisible(false)]
    public interface ITabProvider
    {
        bool AllowTabMoving { get; }
        bool AutoSelect { get; }
        int AutoSelectDelay { get; }
        HotkeyPrefix HotkeyPrefix { get; }
        bool HotTrack { get; }
        ImageList ImageList { get; }
        Size ImageSize { get; }
        Color ImageTransparentColor { get; }
        DefaultableInteger InterRowSpacing { get; }
        DefaultableInteger InterTabSpacing { get; }
        Size MaxAvailableTabAreaSize { get; }
        int MaxTabWidth { get; }
        int MaxVisibleTabRows { get; }
        int MinTabWidth { get; }
        MultiRowSelectionStyle MultiRowSelectionStyle { get; }
        ScaleImage ScaleImages { get; }
        ScrollArrowStyle ScrollArrowStyle { get; }
        TabScrollButtons ScrollButtons { get; }
        UIElementButtonStyle ScrollButtonStyle { get; }
        ScrollButtonTypes ScrollButtonTypes { get; }
        int ScrollTrackExtent { get; }
        bool ShowButtonSeparators { get; }
        bool ShowCloseButton { get; }
        bool ShowFocus { get; }
        bool ShowToolTips { get; }
        TabStyle Style { get; }
        UIElementButtonStyle TabButtonStyle { get; }
        TabLayoutStyle TabLayoutStyle { get; }
        TabOrientation TabOrientation { get; }
        Size TabPadding { get; }
        /// <summary>
        /// Tabs is a non-generic IList, so its items come back as object and must be cast before
        /// use.
        /// </summary>
        IList Tabs { get; }
        Size TabSize { get; }
        int TabsPerRow { get; }
        TextOrientation TextOrientation { get; }
        int VisibleTabsCount { get; }
        Font CreateMetricsFont();
        TabState GetTabItemState(ITabItem tab);
        void ResolveClientAreaAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);
        void ResolveDefaultAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);
        void ResolveScrollButtonAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);
        void ResolveScrollTrackAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);
        AccessibleObject GetTabParentAccessibleObject();
        Control GetMarshallingControl();
    }

    /// <summary>
    /// The settable Enabled property is declared alongside the EnabledChanging and EnabledChanged
    /// events.
    /// </summary>
    [ComVisible(true)]
    public interface ITabbedMdiManager
    {
        bool Enabled { get; set; }
        Form MdiParent { get; }
        Image GetFormImage(Form mdiChildForm);
        string GetFormText(Form mdiChildForm);
        string GetFormToolTipText(Form mdiChildForm);
        Infragistics.Win.UltraWinToolbars.IToolbarsManager ToolbarsManager { get; set; }
        event EventHandler EnabledChanging;
        event EventHandler EnabledChanged;
    }

    /// <summary>
    /// DefaultForStyle is 0, so a field of this type that is never set reads as DefaultForStyle.
    /// </summary>
    [ComVisible(true)]
    public enum MultiRowSelectionStyle
    {
        DefaultForStyle = 0,
        SwapRow = 1,
        HighlightTab = 2,
        ScrollRow = 3,
        ScrollRowWrap = 4
    }

    [ComVisible(true)]
    public enum NewTabButtonLocation
    {
        None = 0,
        End = 1,
        Start = 2,
        AfterTabs = 3
    }

    [ComVisible(true)]
    public enum ScrollArrowStyle
    {
        Default = 0,
        Standard = 1,
        VisualStudio = 2,
        WindowsXP = 3
    }

    /// <summary>
    /// The Editor attribute makes the designer edit values of this type through
    /// ScrollButtonTypesUITypeEditor. Values combine with OR, so NextPrevious | FirstLast is 2 + 8
    /// = 10. None is 0 and Default has a bit of its own (1), so Default can also be combined with
    /// other bits.
    /// </summary>
    [Flags]
    [Editor(typeof(Infragistics.Win.UltraWinTabs.Design.ScrollButtonTypesUITypeEditor), typeof(UITypeEditor))]
    [ComVisible(true)]
    public enum ScrollButtonTypes
    {
        None = 0,
        Default = 1,
        NextPrevious = 2,
        NextPagePreviousPage = 4,
        FirstLast = 8,
        Thumb = 16
    }

    [ComVisible(true)]
    public enum ScrollType
    {
        Next = 0,
        Previous = 1,
        NextPage = 2,
        PreviousPage = 3,
        First = 4,
        Last = 5,
        Other = 6
    }

    [ComVisible(true)]
    public enum SelectTabDirection
    {
        FirstVisibleTab = 0,
        NextVisibleTab = 1,
        PreviousVisibleTab = 2,
        LastVisibleTab = 3
    }

    [ComVisible(true)]
    public enum TabCloseButtonAlignment
    {
        Default = 0,
        AfterContent = 1,
        BeforeContent = 2
    }

    /// <summary>
    /// Default is 0 and None is 1, so an unset value reads as Default rather than None.
    /// </summary>
    [ComVisible(true)]
    public enum TabCloseButtonLocation
    {
        Default = 0,
        None = 1,
        HeaderArea = 2,
        Tab = 3
    }

    /// <summary>
    /// Default is 0 and Never is 4, so an unset value reads as Default rather than Never.
    /// </summary>
    [ComVisible(true)]
    public enum TabCloseButtonVisibility
    {
        Default = 0,
        Always = 1,
        WhenSelected = 2,
        WhenSelectedOrHotTracked = 3,
        Never = 4
    }

    [ComVisible(true)]
    public enum TabCloseReason
    {
        CloseButton = 0,
        CloseMethod = 1,
        MiddleMouseButton = 2
    }

    /// <summary>
    /// Single-row layouts take 0 to 5 and multi-row layouts 6 to 9, so every MultiRow member is
    /// greater than every SingleRow member. The multi-row group has no Justified or Compressed
    /// variant.
    /// </summary>
    [ComVisible(true)]
    public enum TabLayoutStyle
    {
        SingleRowAutoSize = 0,
        SingleRowFixed = 1,
        SingleRowSizeToFit = 2,
        SingleRowJustified = 3,
        SingleRowCompressed = 4,
        SingleRowTabsPerRow = 5,
        MultiRowAutoSize = 6,
        MultiRowFixed = 7,
        MultiRowSizeToFit = 8,
        MultiRowTabsPerRow = 9
    }

    [ComVisible(true)]
    public enum TabLineType
    {
        BeforeSelectedTab = 0,
        AfterSelectedTab = 1,
        Complete = 2
    }

    [ComVisible(true)]
    public enum TabLocation
    {
        Top = 0,
        Bottom = 1,
        Left = 2,
        Right = 3
    }

    /// <summary>
    /// Each member after Default names a side and then an end, so TopLeft (1) and LeftTop (5) are
    /// different orientations.
    /// </summary>
    [ComVisible(true)]
    public enum TabOrientation
    {
        Default = 0,
        TopLeft = 1,
        TopRight = 2,
        BottomLeft = 3,
        BottomRight = 4,
        LeftTop = 5,
        LeftBottom = 6,
        RightTop = 7,
        RightBottom = 8
    }

    /// <summary>
    /// Ids run without gaps from 0 to 44.
    /// </summary>
    [ComVisible(true)]
    public enum TabPropertyIds
    {
        TabItem = 0,
        Text = 1,
        Enabled = 2,
        ToolTip = 3,
        Appearance = 4,
        HotTrackAppearance = 5,
        SelectedAppearance = 6,
        TabWidth = 7,
        Appearances = 8,
        HotTracking = 9,
        TabAreaAppearance = 10,
        TabSizing = 11,
        SelectedTabIndex = 12,
        FirstDisplayedTabIndex = 13,
        FirstDisplayedTab = 14,
        SelectedTab = 15,
        Visible = 16,
        Settings = 17,
        Tabs = 18,
        TabInfo = 19,
        TabButtonStyle = 20,
        TabStyle = 21,
        ShowToolTips = 22,
        AutoSelect = 23,
        AutoSelectDelay = 24,
        SelectedTabAppearance = 25,
        HotTrackTabAppearance = 26,
        TabAppearance = 27,
        TabLocation = 28,
        ShowCloseButton = 29,
        ScrollButtons = 30,
        ShowButtonSeparators = 31,
        InterTabSpacing = 32,
        CaptionOrientation = 33,
        ButtonStyle = 34,
        TabItemSize = 35,
        TabHeight = 36,
        ImageSize = 37,
        ScaleImages = 38,
        HotkeyPrefix = 39,
        ImageList = 40,
        ScrollArrowStyle = 41,
        Padding = 42,
        TabsPerRow = 43,
        MaxTabWidth = 44
    }

    [ComVisible(true)]
    public enum TabScrollButtons
    {
        None = 0,
        Always = 1,
        Automatic = 2
    }

    [ComVisible(true)]
    public delegate void TabScrolledEventHandler(object sender, TabScrolledEventArgs e);

    [ComVisible(true)]
    public delegate void TabScrollingEventHandler(object sender, TabScrollingEventArgs e);

    /// <summary>
    /// The names echo the endings of TabLayoutStyle but not its numbers. Fixed is 1 here, and so is
    /// SingleRowFixed, but AutoSize is 3 here against 0 for SingleRowAutoSize.
    /// </summary>
    [ComVisible(true)]
    public enum TabSizing
    {
        Default = 0,
        Fixed = 1,
        Justified = 2,
        AutoSize = 3,
        Compressed = 4,
        TabsPerRow = 5,
        SizeToFit = 6
    }

    /// <summary>
    /// Normal is 0, so (state &amp; TabState.Normal) != 0 is never true; compare the whole value
    /// with Normal instead. A tab that is selected and active is 1 | 4 = 5.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum TabState
    {
        Normal = 0,
        Selected = 1,
        Hot = 2,
        Active = 4
    }

    /// <summary>
    /// The numbers differ from UltraTabControlStyle for the shared names, and only this type has
    /// Office2010Ribbon, at 12.
    /// </summary>
    [ComVisible(true)]
    public enum TabStyle
    {
        Default = 0,
        PropertyPage = 1,
        PropertyPageSelected = 2,
        StateButtons = 3,
        VisualStudio = 4,
        Flat = 5,
        Wizard = 6,
        Excel = 7,
        PropertyPageFlat = 8,
        PropertyPage2003 = 9,
        VisualStudio2005 = 10,
        Office2007Ribbon = 11,
        Office2010Ribbon = 12
    }

    [ComVisible(true)]
    public enum TextOrientation
    {
        Default = 0,
        Horizontal = 1,
        HorizontalPlus90 = 2,
        HorizontalPlus180 = 3,
        HorizontalPlus270 = 4,
        DefaultPlus90 = 5,
        DefaultPlus180 = 6,
        DefaultPlus270 = 7
    }
}
