/*
 * Declares the COM-visible enumerations and delegates of the Infragistics status bar. They cover
 * panel styles and sizing modes, marquee style and direction, key-state display, resize style,
 * view style, property and event ids, and handler types for panel, click and cancelable panel
 * events. Members carry explicit values, so they keep the same numbers wherever they are stored or
 * passed through COM.
 */
using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinStatusBar
{
    /// <summary>
    /// Unlike PanelEventHandler, handlers of this type receive CancelablePanelEventArgs.
    /// </summary>
    [ComVisible(true)]
    public delegate void CancelablePanelEventHandler(object sender, CancelablePanelEventArgs e);

    [ComVisible(true)]
    public enum Direction
    {
        LeftToRight = 0,
        RightToLeft = 1,
        TopToBottom = 2,
        BottomToTop = 3
    }

    /// <summary>
    /// The values are not a 0-based sequence and have gaps, so they cannot serve as array indexes
    /// or be walked as a range. Compare them only against the named members.
    /// </summary>
    [ComVisible(true)]
    public enum KeyState
    {
        NumLock = 144,
        CapsLock = 20,
        ScrollLock = 145,
        InsertMode = 45,
        Kana = 21
    }

    /// <summary>
    /// This delegate is internal and has no ComVisible attribute, so only code in this assembly can
    /// use this handler type.
    /// </summary>
    internal delegate void KeyStateChangedEventHandler(object sender, KeyStateChangedEventArgs e);

    [ComVisible(true)]
    public enum KeyStateDisplayStyle
    {
        Dim = 0,
        ChangeText = 1
    }

    [ComVisible(true)]
    public enum MarqueeStyle
    {
        Scrolling = 0,
        Sliding = 1,
        Bouncing = 2,
        Typing = 3,
        Flashing = 4
    }

    [ComVisible(true)]
    public delegate void PanelClickEventHandler(object sender, PanelClickEventArgs e);

    [ComVisible(true)]
    public delegate void PanelEventHandler(object sender, PanelEventArgs e);

    /// <summary>
    /// Fixed is 0, so a field of this type that is never set reads as Fixed.
    /// </summary>
    [ComVisible(true)]
    public enum PanelSizingMode
    {
        Fixed = 0,
        Automatic = 1,
        Adjustable = 2,
        Spring = 3
    }

    /// <summary>
    /// AutoStatusText is 0, so a panel style that is never set reads as AutoStatusText.
    /// </summary>
    [ComVisible(true)]
    public enum PanelStyle
    {
        AutoStatusText = 0,
        Button = 1,
        CharacterPosition = 2,
        CursorPosition = 3,
        ControlContainer = 4,
        Date = 5,
        KeyState = 6,
        Marquee = 7,
        MDIList = 8,
        Progress = 9,
        StateButton = 10,
        Text = 11,
        Time = 12
    }

    [ComVisible(true)]
    public enum ResizeStyle
    {
        None = 0,
        Immediate = 1,
        Deferred = 2
    }

    [ComVisible(true)]
    public enum StatusBarEventGroups
    {
        AllEvents = 0,
        BeforeEvents = 1,
        AfterEvents = 2
    }

    /// <summary>
    /// Before and After ids come in pairs for auto-sizing, the character-position dialog and
    /// drag-resizing. In the drag-resize pair, After (8) is numbered ahead of Before (9).
    /// </summary>
    [ComVisible(true)]
    public enum StatusBarEventIds
    {
        MouseEnterElement = 0,
        MouseLeaveElement = 1,
        BeforeAutoSizePanel = 2,
        AfterAutoSizePanel = 3,
        BeforeDisplayCharacterPositionDialog = 4,
        AfterDisplayCharacterPositionDialog = 5,
        PanelDoubleClick = 6,
        ButtonClick = 7,
        AfterDragResize = 8,
        BeforeDragResize = 9,
        BeforeDragSizeGrip = 10,
        PanelClick = 11
    }

    /// <summary>
    /// Ids run without gaps from 0 to 51.
    /// </summary>
    [ComVisible(true)]
    public enum StatusBarPropertyIds
    {
        Appearance = 0,
        BorderStyle = 1,
        BorderStylePanel = 2,
        Text = 3,
        PanelAppearance = 4,
        ResizeStyle = 5,
        PanelsVisible = 6,
        SizeGripVisible = 7,
        ButtonStyle = 8,
        Panels = 9,
        Panel = 10,
        Width = 11,
        MinWidth = 12,
        ToolTipText = 13,
        Style = 14,
        Control = 15,
        Enabled = 16,
        Visible = 17,
        SizingMode = 18,
        ImageList = 19,
        DateTimeFormat = 20,
        ScaleImages = 21,
        MarqueeStyle = 22,
        Direction = 23,
        ScrollAmount = 24,
        Delay = 25,
        InterPanelSpacing = 26,
        ScaledImageSize = 27,
        ProgressBarInfo = 28,
        CursorPositionFormat = 29,
        CharacterPositionFormat = 30,
        Left = 31,
        Right = 32,
        Top = 33,
        Bottom = 34,
        Padding = 35,
        Key = 36,
        OnText = 37,
        OffText = 38,
        DisplayStyle = 39,
        KeyStateInfo = 40,
        ShowToolTips = 41,
        Index = 42,
        Checked = 43,
        KeyStateToggled = 44,
        Appearances = 45,
        ImageTransparentColor = 46,
        UseMnemonic = 47,
        WrapText = 48,
        FormatInfo = 49,
        MarqueeInfo = 50,
        ViewStyle = 51
    }

    /// <summary>
    /// It has the same names and values as the tab control's ViewStyle but is a distinct type, so
    /// moving a value between the two needs an explicit cast.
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
