using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    /// <summary>
    /// Wraps the "EDIT" theme class: draws themed edit boxes and reports their fill and text colors
    /// from system colors.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ThemedEdit : ThemeItemBase
    {
        #region Constructors

        /// <summary>
        /// Internal, so only this assembly can create instances; "EDIT" is the theme class name
        /// passed to ThemeItemBase.
        /// </summary>
        internal ThemedEdit() : base("EDIT")
        { }

        #endregion //Constructors

        #region DrawEditArea

        /// <summary>
        /// Draws an Edit's background and border.
        /// </summary>
        /// <param name="editState">The state of the edit.</param>
        /// <param name="drawParams">The UI element draw parameters to use when drawing the edit's background and border.</param>
        /// <param name="rect">The rectangle occupied by the edit's background and border.</param>
        /// <param name="clipRect">That rectangle to which the drawing should be clipped.</param>
        /// <returns>If true, the area was drawn; otherwise, there is no Theme corresponding to the specified conditions and you should use the system algorithm.</returns>
        public bool DrawEditArea(EditState editState,
            ref UIElementDrawParams drawParams,
            Rectangle rect, Rectangle clipRect)
        {
            // The EditState value is cast straight to the theme state id, so the enum numbers must
            // match the theme's state ids.
            const int EP_EDITTEXT = 1;
            int editStyle = (int)editState;

            // fill with the back color before drawing the themed edit
            drawParams.DrawBackColor(rect);

            // On a false return the back color has already been filled, so a caller's fallback
            // drawing starts over a filled rectangle.
            return base.DrawThemeBackground(ref drawParams, EP_EDITTEXT, editStyle, rect, clipRect, true);
        }

        #endregion // DrawEditArea

        #region EditFillColor

        /// <summary>
        /// Gets the fill color of an edit in the 'normal' or 'disabled' states.
        /// </summary>
        public Color EditFillColor
        {
            get
            {
                // Window follows the user's color scheme, so this changes with system settings
                // rather than with the visual theme.
                return SystemColors.Window;
            }
        }

        #endregion // EditFillColor

        #region EditFillColorReadOnly

        /// <summary>
        /// Gets the fill color of an edit in the 'read only' state.
        /// </summary>
        public Color EditFillColorReadOnly
        {
            get
            {
                // Read-only edits take the Control color, so they look different from editable
                // ones.
                return SystemColors.Control;
            }
        }

        #endregion // EditFillColorReadOnly

        #region EditTextColor

        /// <summary>
        /// Gets the text color of an edit in the 'normal' or 'disabled' states.
        /// </summary>
        public Color EditTextColor
        {
            get
            {
                return SystemColors.WindowText;
            }
        }

        #endregion // EditTextColor

        #region EditTextColorReadOnly

        /// <summary>
        /// Gets the text color of an edit in the 'read only' state.
        /// </summary>
        public Color EditTextColorReadOnly
        {
            get
            {
                // Read-only text is the same as normal text, so changing EditTextColor changes
                // both.
                return this.EditTextColor;
            }
        }

        #endregion // EditTextColorReadOnly

        #region EditState

        /// <summary>
        /// The Edit States
        /// </summary>
        public enum EditState
        {
            /// <summary>
            /// These numbers are passed unchanged as theme state ids, so do not renumber them;
            /// default(EditState) is 0, which names no state.
            /// </summary>
            Normal = 1,
            Hot = 2,
            Selected = 3,
            Disabled = 4,
            Focused = 5,
            ReadOnly = 6,
            Assist = 7
        };

        #endregion // EditState
    }

    /// <summary>
    /// Wraps the "TOOLBAR" theme class and picks a theme part and state for a toolbar button.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ThemedToolbar : ThemeItemBase
    {
        #region Theme parts and states

        /// <summary>
        /// Part ids passed to DrawThemeBackground; the split and drop-down flags choose between
        /// them.
        /// </summary>
        private const int TP_BUTTON = 1;
        private const int TP_DROPDOWNBUTTON = 2;
        private const int TP_SPLITBUTTON = 3;
        private const int TP_SPLITBUTTONDROPDOWN = 4;

        /// <summary>
        /// State ids for the toolbar parts; the value passed is always one of these six.
        /// </summary>
        private const int TS_NORMAL = 1;
        private const int TS_HOT = 2;
        private const int TS_PRESSED = 3;
        private const int TS_DISABLED = 4;
        private const int TS_CHECKED = 5;
        private const int TS_HOTCHECKED = 6;

        #endregion // Theme parts and states

        #region Constructors

        internal ThemedToolbar() : base("TOOLBAR")
        { }

        #endregion //Constructors

        #region DrawToolbarButton

        /// <summary>
        /// Draws the background of a toolbar button. 
        /// </summary>
        /// <param name="splitButton">Whether or not the button is split.</param>
        /// <param name="dropDownButton">Whether or not the button has a drop down.</param>
        /// <param name="buttonState">The state of the button.</param>
        /// <param name="drawParams">The parameters that indicate where and how the button should be drawn.</param>
        /// <param name="rect">The button's rect.</param>
        /// <param name="clipRect">The clipping rect that the button should be clipped to.</param>
        /// <returns>If true, the area was drawn; otherwise, there is no Theme corresponding to the specified conditions and you should use the system algorithm.</returns>
        public bool DrawToolbarButton(
            bool splitButton, bool dropDownButton, UIElementButtonState buttonState,
            ref UIElementDrawParams drawParams,
            Rectangle rect, Rectangle clipRect)
        {
            // determine the EP
            int EP;
            // Both flags set selects the split drop-down part; neither set gives the plain button
            // part.
            if (splitButton && dropDownButton)
            {
                EP = TP_SPLITBUTTONDROPDOWN;
            }
            else if (splitButton && !dropDownButton) 
            {
                EP = TP_SPLITBUTTON;
            }
            else if (!splitButton && dropDownButton)
            {
                EP = TP_DROPDOWNBUTTON;
            }
            else
            {
                EP = TP_BUTTON;
            }

            // determine the state
            bool down = (buttonState & UIElementButtonState.StateButtonDown) != 0;
            // Active means the Inactive flag is clear.
            bool active = (buttonState & UIElementButtonState.Inactive) == 0;
            bool hot = (buttonState & UIElementButtonState.MouseOver) != 0;
            bool mouseDown = (buttonState & UIElementButtonState.MouseDown) != 0;

            int state = TS_NORMAL; // default is normal 
            // Order matters: an inactive button that is down draws as checked, not disabled, and
            // pressed is shown only while the mouse is also over the button. For example,
            // MouseDown without MouseOver falls through to checked or normal.
            if (active == false && down == true)
            {
                state = TS_CHECKED;
            }
            else if (active == false)
            {
                state = TS_DISABLED;
            }
            else if (mouseDown && hot)
            {
                state = TS_PRESSED;
            }
            else if (down && hot)
            {
                state = TS_HOTCHECKED;
            }
            else if (down && ! hot)
            {
                state = TS_CHECKED;
            }
            else if (hot)
            {
                state = TS_HOT;
            }
            else
            {
                state = TS_NORMAL;
            }

            // the themes API doesn't handle right-to-left coordinates correctly,
            // so the drawing is mirrored while the theme is rendered
            bool bMirrored = drawParams.RightToLeft;
            // Begin is only called when right-to-left is set, and the finally block uses the same
            // flag to decide on End, so the two calls stay paired.
            if (bMirrored)
                drawParams.BeginMirroringThemes();

            bool bSuccess;
        
            // The finally block ends mirroring even if drawing throws, so the mirrored state does
            // not leak into later drawing.
            try 
            { 
                bSuccess = base.DrawThemeBackground(ref drawParams, EP, state, rect, clipRect);
            } 
            finally 
            { 
                if (bMirrored)
                    drawParams.EndMirroringThemes();
            }
            
            return bSuccess;
        }

        #endregion // DrawToolbarButton
    }

    /// <summary>
    /// Wraps the "LISTVIEW" theme class; it only supplies a group header line color chosen by theme
    /// name.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ThemedListView : ThemeItemBase
    {
        #region Constructors

        internal ThemedListView() : base("LISTVIEW")
        { }

        #endregion //Constructors

        #region GroupHeaderLineColor

        /// <summary>
        /// Gets the color of the group header line
        /// </summary>
        public Color GroupHeaderLineColor
        {
            get
            {
                // The color depends on the theme name, not on the theme's own data.
                string themeName = XPThemes.CurrentMsThemeName;

                switch (themeName)
                {
                    case "NormalColor":
                        // 0x3d, 0x95, 0xff is 61, 149, 255.
                        return Color.FromArgb(0x3d, 0x95, 0xff);

                    case "HomeStead":
                        return Color.FromArgb(198, 210, 162);

                    case "Metallic":
                        return Color.FromArgb(200, 200, 200);

                    // Any other name, including null, falls to default and gets the Royale color.
                    default:
                    case "Royale":
                        return Color.FromArgb(166, 202, 240);
                }
            }
        }

        #endregion // GroupHeaderLineColor
    }

    /// <summary>
    /// Wraps the "TRACKBAR" theme class and draws the thumb and track of a track bar.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(true)]
    public class ThemedTrackBar : ThemeItemBase
    {
        #region Theme parts and states

        /// <summary>
        /// Horizontal bars use the bottom-pointing thumb part and vertical bars the right-pointing
        /// one.
        /// </summary>
        private const int TKP_TRACK = 1;
        private const int TKP_TRACKVERT = 2;
        private const int TKP_THUMBBOTTOM = 4;
        private const int TKP_THUMBRIGHT = 8;

        private const int TUS_NORMAL = 1;
        private const int TUS_HOT = 2;
        private const int TUS_PRESSED = 3;
        /// <summary>
        /// Disabled is 5 here; no state 4 is used.
        /// </summary>
        private const int TUS_DISABLED = 5;

        #endregion // Theme parts and states

        #region Constructors

        internal ThemedTrackBar() : base("TRACKBAR")
        { }

        #endregion //Constructors

        #region DrawThumb

        /// <summary>
        /// Draws the thumb of a track bar.
        /// </summary>
        /// <param name="orientation">The orientation of the track bar (e.g. vertical or horizontal).</param>
        /// <param name="drawParams">The parameters that indicate where and how the element should be drawn.</param>
        /// <param name="rect">The thumb's rect.</param>
        /// <param name="clipRect">The clipping rect that the element should be clipped to.</param>
        /// <param name="buttonState">The state of the button. Only the MouseOver, MouseDown, and Inactive states are supported.</param>
        /// <returns>If true, the thumb was drawn.</returns>
        public bool DrawThumb(
            Orientation orientation,
            ref UIElementDrawParams drawParams,
            Rectangle rect, Rectangle clipRect,
            UIElementButtonState buttonState)
        {
            bool hot = (buttonState & UIElementButtonState.MouseOver) == UIElementButtonState.MouseOver;
            bool mouseDown = (buttonState & UIElementButtonState.MouseDown) == UIElementButtonState.MouseDown;
            bool inactive = (buttonState & UIElementButtonState.Inactive) == UIElementButtonState.Inactive;

            int state;

            // Inactive wins over pressed, and pressed wins over hot. Unlike the toolbar, pressed
            // does not need the mouse to be over the thumb.
            if (inactive == true)
                state = TUS_DISABLED;
            else if (mouseDown == true)
                state = TUS_PRESSED;
            else if (hot == true)
                state = TUS_HOT;
            else
                state = TUS_NORMAL;

            int part;

            // Any orientation other than Horizontal gets the right-pointing thumb.
            if (orientation == Orientation.Horizontal)
                part = TKP_THUMBBOTTOM;
            else
                part = TKP_THUMBRIGHT;

            // the themes API doesn't handle right-to-left coordinates correctly,
            // so the drawing is mirrored while the theme is rendered
            bool bMirrored = drawParams.RightToLeft && 
                orientation == Orientation.Vertical;

            bool bSuccess;
        
            // Only vertical bars are mirrored in right-to-left mode; horizontal thumbs are drawn
            // as they are.
            if (bMirrored)
                drawParams.BeginMirroringThemes();

            // The finally block ends mirroring even if drawing throws.
            try 
            { 
                bSuccess = base.DrawThemeBackground(ref drawParams, part, state, rect, clipRect);
            } 
            finally 
            { 
                if (bMirrored)
                    drawParams.EndMirroringThemes();
            }
            
            return bSuccess;
        }

        #endregion // DrawThumb

        #region DrawTrack

        /// <summary>
        /// Draws the track of a track bar.
        /// </summary>
        /// <param name="orientation">The orientation of the track bar (e.g. vertical or horizontal).</param>
        /// <param name="drawParams">The parameters that indicate where and how the element should be drawn.</param>
        /// <param name="rect">The track's rect.</param>
        /// <param name="clipRect">The clipping rect that the element should be clipped to.</param>
        /// <returns>If true, the track was drawn.</returns>
        public bool DrawTrack(Orientation orientation, ref UIElementDrawParams drawParams,
            Rectangle rect, Rectangle clipRect)
        {
            int part;

            // Any orientation other than Horizontal gets the vertical track part.
            if (orientation == Orientation.Horizontal)
                part = TKP_TRACK;
            else
                part = TKP_TRACKVERT;

            // The track always uses state 1, whatever the enabled or hover state of the bar.
            int state = 1;

            return base.DrawThemeBackground(ref drawParams, part, state, rect, clipRect);
        }

        #endregion //DrawTrack
    }
}
