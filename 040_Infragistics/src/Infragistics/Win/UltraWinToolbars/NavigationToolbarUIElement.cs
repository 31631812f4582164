/*
 * Lays out and paints the toolbar element of a NavigationToolbar. When that toolbar sits on the
 * glass area, it supplies a transparent back color and no gradient for any requested property that
 * has not already been set. The remaining resolution is then left to the base toolbar element.
 */
using System.Drawing;

using Infragistics.Win;
using Infragistics.Win.UltraWinToolbars;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// This ui element is used to reposition the elements on the collapsed navigation bar toolbar
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class NavigationToolbarUIElement : ToolbarUIElement
    {
        #region Constructors

        

        internal NavigationToolbarUIElement( UIElement parent, NavigationToolbar toolbar, UltraToolbarsDockArea dockArea )
            : base( parent, toolbar, dockArea )
        {
        }

        #endregion

        #region Properties

        private NavigationToolbar NavigationToolbar
        {
            get
            {
                // Yields null when the primary context is not a NavigationToolbar, which
                // InitAppearance checks before use.
                return this.PrimaryContext as NavigationToolbar;
            }
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Overridden. Makes the background transparent when the toolbar is on the glass area, then calls base.
        /// </summary>
        protected override void InitAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
        {
            if ( null != this.NavigationToolbar && this.NavigationToolbar.IsOnGlassArea )
            {
                if ( 0 != (AppearancePropFlags.BackColor & requestedProps) &&
                    ! appearance.HasPropertyBeenSet( AppearancePropFlags.BackColor ) )
                {
                    appearance.BackColor = Color.Transparent;
                    // XOR clears the flag here because the condition proved it was set. Clearing
                    // it tells later resolution steps that BackColor is already decided.
                    requestedProps = requestedProps ^ AppearancePropFlags.BackColor;
                }

                if ( 0 != ( AppearancePropFlags.BackGradientStyle & requestedProps) &&
                    ! appearance.HasPropertyBeenSet( AppearancePropFlags.BackGradientStyle ) )
                {
                    // Turns off the gradient so that no gradient is painted over the transparent
                    // background.
                    appearance.BackGradientStyle = GradientStyle.None;
                    requestedProps = requestedProps ^ AppearancePropFlags.BackGradientStyle;
                }
            }

            base.InitAppearance( ref appearance, ref requestedProps );
        }

        #endregion //Overrides
    }
}
