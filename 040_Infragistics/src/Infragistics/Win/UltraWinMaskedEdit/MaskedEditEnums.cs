/*
 * Public COM-visible enums for the masked editor: date and time auto-fill, display-character
 * inclusion, case filtering, mask output modes, select-all behavior, keyboard actions, state
 * flags, tab navigation, orientation, property ids and spin-button interval settings. Two internal
 * enums cover sign display and an editing state.
 */
using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinMaskedEdit
{
    [ComVisible(true)]
    public enum AutoFillDate : int
    {
        None = 0,
        Year = 1,
        MonthAndYear = 2,
    }

    [ComVisible(true)]
    public enum AutoFillTime : int
    {
        None = 0,
        CurrentTime = 1,
        Midnight = 2,
    }

    [ComVisible(true)]
    public enum DisplayCharIncludeMethod : int
    {
        Default = 0,
        Always = 1,
        Never = 2,
    }

    [ComVisible(true)]
    public enum FilterType : int
    {
        Unchanged = 0,
        LowerCase = 1,
        UpperCase = 2,
    }

    /// <summary>
    /// Raw is 0 and so the default; IncludeBoth (3) equals IncludeLiterals (1) | IncludePromptChars
    /// (2) numerically, though the enum is not marked [Flags].
    /// </summary>
    [ComVisible(true)]
    public enum MaskMode : int
    {
        Raw = 0,
        IncludeLiterals = 1,
        IncludePromptChars = 2,
        IncludeBoth = 3,
        IncludeLiteralsWithPadding = 4,
    }

    [ComVisible(true)]
    public enum MaskSelectAllBehavior : int
    {
        SelectAllCharacters = 0,
        SelectEnteredCharacters = 1,
    }

    /// <summary>
    /// Values start at 1, so the zero value an unset field holds matches no named action.
    /// </summary>
    [ComVisible(true)]
    public enum MaskedEditAction : int
    {
        NextCharacter = 1,
        PrevCharacter = 2,
        FirstCharacter = 3,
        AfterLastCharacter = 4,
        NextSection = 5,
        PrevSection = 6,
        Delete = 7,
        Backspace = 8,
        Copy = 9,
        Cut = 10,
        Paste = 11,
        ToggleInsertionMode = 12,
        SetPivot = 13,
        SelectSection = 14,
        UpKeyAction = 15,
        DownKeyAction = 16,
        NextControl = 17,
        PrevControl = 18,
    }

    /// <summary>
    /// Bit flags where each state is one power of two; 128 is not used, so the sequence jumps from
    /// LastCharacterInSection (64) to AfterLastCharacter (256). Example: FirstCharacter |
    /// FirstSection = 2 + 8 = 10.
    /// </summary>
    [Flags]
    [ComVisible(true)]
    public enum MaskedEditState : int
    {
        Character = 1,
        FirstCharacter = 2,
        LastCharacter = 4,
        FirstSection = 8,
        LastSection = 16,
        FirstCharacterInSection = 32,
        LastCharacterInSection = 64,
        AfterLastCharacter = 256,
        Selected = 512,
        UnInitialized = 1024,
        FirstEditSection = 2048,
        LastEditSection = 4096,
        NotInEditMode = 8192,
        TabBySections = 16384,
        NextSectionFraction = 32768,
    }

    [ComVisible(true)]
    public enum MaskedEditTabNavigation : int
    {
        NextControl = 0,
        NextSection = 1,
    }

    /// <summary>
    /// Shares its name with System.Windows.Forms.Orientation, so a file importing both namespaces
    /// must qualify which one it means.
    /// </summary>
    [ComVisible(true)]
    public enum Orientation : int
    {
        LeftToRight = 0,
        RightToLeft = 1,
    }

    /// <summary>
    /// Property identifiers run 1 to 43 with no gaps; there is no zero member.
    /// </summary>
    [ComVisible(true)]
    public enum PropertyIds : int
    {
        Appearance = 1,
        Appearances = 2,
        DisplayChar = 3,
        DisplayChars = 4,
        Section = 5,
        Sections = 6,
        PadChar = 7,
        PromptChar = 8,
        AutoSize = 9,
        InsertMode = 10,
        InputMask = 11,
        Nullable = 12,
        SelectedTextBackColor = 13,
        SelectedTextForeColor = 14,
        BorderStyle = 15,
        ClipMode = 16,
        DataMode = 17,
        DisplayMode = 18,
        EditAs = 19,
        Padding = 20,
        Text = 21,
        Value = 22,
        SelectedText = 23,
        SelectionStart = 24,
        SelectionLength = 25,
        MaskLiteralsAppearance = 26,
        PromptCharacterAppearance = 27,
        SpinButtonDisplayStyle = 28,
        SpinButtonStyle = 29,
        DisplayStyle = 30,
        MaxValue = 31,
        MinValue = 32,
        ReadOnly = 33,
        NullText = 34,
        ImageTransparentColor = 35,
        TabNavigation = 36,
        SpinWrap = 37,
        AllowShiftingAcrossSections = 38,
        FormatString = 39,
        SelectAllBehavior = 40,
        SpinIncrement = 41,
        NonAutoSizeHeight = 42,
        SpinButtonIntervalSettings = 43,
    }

    internal enum SignDisplayType : int
    {
        None = 0,
        ShowWhenNegative = 1,
        ShowAlways = 2,
    }

    [ComVisible(true)]
    public enum SpinButtonIntervalSettingsPropertyIds : int
    {
        AccelerationEnabled = 0,
        AcceleratedInterval = 1,
        AccelerationThreshold = 2,
        Interval = 3,
        InitialDelay = 4,
    }

    /// <summary>
    /// Internal; values 0 to 5, with Initial as the default.
    /// </summary>
    internal enum State : int
    {
        Initial = 0,
        LiteralEscape = 1,
        Date = 2,
        Time = 3,
        Number = 4,
        FractionPart = 5,
    }
}
