/*
 * COM-visible scroll bar enums for actions, arrow placement and display style, plus an internal
 * enum naming the scroll bar's parts.
 */
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinScrollBar
{
    [ComVisible(true)]
    public enum ScrollBarAction : int
    {
        First = 0,
        Last = 1,
        SmallIncrement = 2,
        SmallDecrement = 3,
        LargeIncrement = 4,
        LargeDecrement = 5,
    }

    [ComVisible(true)]
    public enum ScrollBarArrowStyle : int
    {
        Default = 0,
        /// <summary>
        /// Values are not in declaration order: OneAtEachEnd is 5 though listed second, and None is
        /// 4.
        /// </summary>
        OneAtEachEnd = 5,
        BothAtLeftTop = 1,
        BothAtRightBottom = 2,
        BothAtEachEnd = 3,
        None = 4,
    }

    [ComVisible(true)]
    public enum ScrollBarDisplayStyle : int
    {
        Automatic = 0,
        Always = 1,
        Never = 2,
    }

    internal enum ScrollBarItem : int
    {
        ScrollBar = 0,
        Thumb = 1,
        Track = 2,
        SubTrackUp = 3,
        SubTrackDown = 4,
        SubTrackLeft = 5,
        SubTrackRight = 6,
        ArrowUp = 7,
        ArrowDown = 8,
        ArrowLeft = 9,
        ArrowRight = 10,
        MinMaxUp = 11,
        MinMaxDown = 12,
        MinMaxLeft = 13,
        MinMaxRight = 14,
        ScrollBarButton = 15,
        /// <summary>
        /// Max aliases ScrollBarButton at 15, the highest part value.
        /// </summary>
        Max = 15,
    }
}
