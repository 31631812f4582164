/*
 * Defines a UI element that shows the notch of an active popup as a triangle cut from its bounding
 * rectangle. The apex is at the left edge's midpoint and the base runs along the right edge. The
 * constructor stores the application menu and the popup tool. Appearance is taken entirely from
 * the application menu's content area. The element's Region is rebuilt from its current Rect on
 * every read, so the triangle follows any resize.
 */
using System.Drawing;

using Infragistics.Win;
using Infragistics.Win.Layout;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Specialized element for drawing the notch of an active popup
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ActivePopupNotchUIElement : UIElement
    {
        /// <summary>
        /// The default size of the notch on the navigation menu.
        /// </summary>
        internal static Size DefaultSizeOnNavigationMenu = new Size( 8, 16 );

        /// <summary>
        /// The default size of the notch on the content area.
        /// </summary>
        internal static Size DefaultSizeOnContentArea = new Size( 6, 14 );

        #region Instance Vars

        /// <summary>
        /// Must be non-null before appearance is resolved, because InitAppearance dereferences it
        /// without a check.
        /// </summary>
        private ApplicationMenu2010 applicationMenu = null;
        private PopupToolBase owningTool = null;

        #endregion Instance Vars

        #region Constructor

        internal ActivePopupNotchUIElement( UIElement parentElement, ApplicationMenu2010 backStage, PopupToolBase tool )
            : base( parentElement )
        {
            this.applicationMenu = backStage;
            this.owningTool = tool;
        }

        #endregion Constructor

        #region Protected/Public Properties/Methods
        /// <summary>
        /// Returning true asks the base element to clip this element's drawing.
        /// </summary>
        protected override bool ClipSelf
        {
            get
            {
                return true;
            }
        }

        #region InitAppearance
        /// <summary>
        /// Function called to initialize the appearance.
        /// </summary>
        protected override void InitAppearance( ref AppearanceData appearance, ref AppearancePropFlags requestedProps )
        {
            // Resolving through the content area gives the notch the same colors as the content
            // area it points into.
            this.applicationMenu.ContentArea.ResolveAppearance( ref appearance, ref requestedProps );
        }
        #endregion InitAppearance

        public override Region Region
        {
            get
            {
                // A new Region is built on each get, so no cached shape goes stale when Rect
                // changes.
                return this.CreateRegion( this.Rect );
            }
        }
        #endregion Protected/Public Properties/Methods

        #region Internal Methods

        #region CreatePointsArray
        /// <summary>
        /// For a rect at (0,0) of size 8x16, the points are (8,0), (0,8), (8,16) and (8,0). Odd
        /// heights round down, so a height of 14 puts the apex 7 pixels below the top.
        /// </summary>
        internal Point[] CreatePointsArray( Rectangle rect )
        {
            Point[] points = new Point[ 4 ];

            // Upper Left.
            //
            points[ 0 ] = new Point( rect.Right, rect.Top );

            // Middle.
            //
            points[ 1 ] = new Point( rect.Left, rect.Top + rect.Height / 2 );

            // Lower Left.
            //
            points[ 2 ] = new Point( rect.Right, rect.Bottom );

            // Closing value.
            //
            points[ 3 ] = new Point( rect.Right, rect.Top );

            return points;
        }
        #endregion CreatePointsArray
        #endregion Internal Methods

        #region Private Methods
        private Region CreateRegion( Rectangle rect )
        {
            Point[] points = this.CreatePointsArray( rect );

            // Create a byte array of path types.
            //
            byte[] types = { ( byte )System.Drawing.Drawing2D.PathPointType.Line,
							   ( byte )System.Drawing.Drawing2D.PathPointType.Line, 
							   ( byte )System.Drawing.Drawing2D.PathPointType.Line, 
							   ( byte )System.Drawing.Drawing2D.PathPointType.Line };

            // Every point is a line segment, and the last point equals the first, so the path
            // forms a closed triangle.
            return new Region( new System.Drawing.Drawing2D.GraphicsPath( points, types ) );
        }
        #endregion Private Methods
    }
}
