/*
 * Defines a COM-visible interface exposing a progress bar's appearances, range, value, label and
 * percent format, orientation, border and style, format provider, segment width, UI roles and
 * resolution order. An extended interface adds percent settings, and the file also holds the
 * property identifiers and the style enum.
 */
using System;
using System.Runtime.InteropServices;
using Infragistics.Win.AppStyling;

namespace Infragistics.Win.UltraWinProgressBar
{
    [ComVisible(true)]
    public interface IProgressBarInfo
    {
        AppearanceBase Appearance { get; }

        AppearanceBase FillAppearance { get; }

        int Minimum { get; }

        int Maximum { get; }

        int Value { get; }

        string Label { get; }

        string PercentFormat { get; }

        bool ShowLabel { get; }

        System.Windows.Forms.Orientation Orientation { get; }

        UIElementBorderStyle BorderStyle { get; }

        ProgressBarStyle Style { get; }

        /// <summary>
        /// Both resolve methods take the appearance data and the requested property flags by ref,
        /// so an implementation can update the caller's variables in place.
        /// </summary>
        void ResolveAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);

        void ResolveFillAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps);

        IFormatProvider FormatInfo { get; }

        int SegmentWidth { get; }

        UIRole UIRole { get; }

        UIRole UIRoleFillArea { get; }

        ResolutionOrder ResolutionOrder { get; }
    }

    [ComVisible(true)]
    public interface IProgressBarInfoEx : IProgressBarInfo
    {
        PercentSettingsCollection PercentSettings { get; }
    }

    [ComVisible(true)]
    public enum ProgressBarPropertyIds : int
    {
        BorderStyle = 0,
        TextVisible = 1,
        Orientation = 2,
        Minimum = 3,
        Maximum = 4,
        Value = 5,
        Appearance = 6,
        FillAppearance = 7,
        Appearances = 8,
        Text = 9,
        Step = 10,
        PercentFormat = 11,
        Style = 12,
        FormatInfo = 13,
        SegmentWidth = 14,
        PercentSetting = 15,
        Percent = 16,
        PercentSettings = 17,
    }

    [ComVisible(true)]
    public enum ProgressBarStyle : int
    {
        /// <summary>
        /// Default is -1, so the zero value of the type is Continuous rather than Default.
        /// </summary>
        Default = -1,
        Continuous = 0,
        Segmented = 1,
        SegmentedPartial = 2,
        Office2007Continuous = 3,
    }
}
