/*
 * Declares the COM-visible enumerations of the Infragistics scroll bar: identifiers for its
 * properties and events, the event groups, view styles, scroll and scroll-tip modes, and a
 * bit-flag state. Every member has an explicit value, so the numbers seen through COM or kept in
 * stored settings stay tied to the same names even if members are reordered.
 */
using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinScrollBar
{
    /// <summary>
    /// Ids run without gaps from 0 to 47. The appearance ids from 31 to 38 come in horizontal and
    /// vertical pairs for the bar, thumb, button and track.
    /// </summary>
    [ComVisible(true)]
    public enum ScrollBarPropertyIds
    {
        MinMaxButtonsVisible = 0,
        Orientation = 1,
        ScrollBarArrowStyle = 2,
        Minimum = 3,
        Maximum = 4,
        Value = 5,
        SmallChange = 6,
        LargeChange = 7,
        Appearance = 8,
        NonAutoSize = 9,
        AutoSize = 10,
        ThumbAppearance = 11,
        ButtonAppearance = 12,
        TrackAppearance = 13,
        ButtonStyle = 14,
        UseDefaultContextMenu = 15,
        Owner = 16,
        ScrollBarLook = 17,
        ScrollBarInfo = 18,
        ScrollButtonSize = 19,
        RightToLeft = 20,
        Appearances = 21,
        Enabled = 22,
        ShowsFocus = 23,
        Visible = 24,
        ThumbReposition = 25,
        AutoDisable = 26,
        CancelScroll = 27,
        AutoRepeatDelay = 28,
        PriorityScrolling = 29,
        ThumbRect = 30,
        AppearanceHorizontal = 31,
        AppearanceVertical = 32,
        ThumbAppearanceHorizontal = 33,
        ThumbAppearanceVertical = 34,
        ButtonAppearanceHorizontal = 35,
        ButtonAppearanceVertical = 36,
        TrackAppearanceHorizontal = 37,
        TrackAppearanceVertical = 38,
        ShowMinMaxButtons = 39,
        MinimumThumbWidth = 40,
        MinimumThumbHeight = 41,
        ViewStyle = 42,
        HorizontalScrollBarArrowWidth = 43,
        HorizontalScrollBarHeight = 44,
        VerticalScrollBarArrowHeight = 45,
        VerticalScrollBarWidth = 46,
        ScrollTipEnabled = 47
    }

    /// <summary>
    /// Values are powers of two, so states combine with bitwise OR. Dragging the thumb of a
    /// vertical bar gives ThumbDrag | Vertical = 1 + 2 = 3. No member is zero, so an empty state
    /// has no name.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum ScrollBarState
    {
        ThumbDrag = 1,
        Vertical = 2,
        Horizontal = 4
    }

    [ComVisible(true)]
    public enum ScrollBarViewStyle
    {
        Default = 0,
        Standard = 1,
        Office2007 = 2,
        Outlook2007 = 3,
        WindowsVista = 4,
        ScenicRibbon = 5,
        Office2010 = 6,
        Office2013 = 7,
        Windows8 = 8
    }

    /// <summary>
    /// Default is 0, so a field of this type that is never set reads as Default.
    /// </summary>
    [ComVisible(true)]
    public enum ScrollMode
    {
        Default = 0,
        Immediate = 1,
        Deferred = 2
    }

    [ComVisible(true)]
    public enum ScrollTipStyle
    {
        Default = 0,
        Show = 1,
        Hide = 2
    }

    /// <summary>
    /// AllEvents is 0, which is also the value of an unset field of this type.
    /// </summary>
    [ComVisible(true)]
    public enum UltraScrollBarEventGroups
    {
        AllEvents = 0,
        BeforeEvents = 1,
        AfterEvents = 2
    }

    [ComVisible(true)]
    public enum UltraScrollBarEventIds
    {
        MouseEnterElement = 0,
        MouseLeaveElement = 1,
        ValueChanged = 2,
        Scroll = 3,
        ScrollTipShown = 4
    }
}
