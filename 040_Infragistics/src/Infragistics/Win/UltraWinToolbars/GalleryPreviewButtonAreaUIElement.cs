using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// <see cref="UIElement"/> that is the container for the scroll up, scroll down and drop down buttons of a <see cref="PopupGalleryTool"/> preview
    /// </summary>
    [ComVisible(true)]
    public class GalleryPreviewButtonAreaUIElement : UIElement
    {
        /// <summary>
        /// Initializes a new instance of <see cref="GalleryPreviewButtonAreaUIElement"/>
        /// </summary>
        /// <param name="parentElement">Parent element into which this element will be positioned</param>
        public GalleryPreviewButtonAreaUIElement(UIElement parentElement) : base(parentElement) { }

        /// <summary>
        /// Gets the sides of the UIElement that have a border
        /// </summary>
        public override Border3DSide BorderSides
        {
            // The left side is left out. In ScenicRibbon and Office2010, DrawBackColor paints a
            // shadow strip along that edge instead.
            get { return Border3DSide.Top | Border3DSide.Right | Border3DSide.Bottom; }
        }

        /// <summary>
        /// Returns the border style of the galleery preview button area UIElement.
        /// </summary>
        public override UIElementBorderStyle BorderStyle
        {
            get { return UIElementBorderStyle.Solid; }
        }

        /// <summary>
        /// Draws the thin shadow translucent black gradient that appears on the left edge the preview buttons area in the ScenicRibbon and Office2010 styles.
        /// </summary>
        /// <param name="drawParams">Draw parameters</param>
        protected override void DrawBackColor(ref UIElementDrawParams drawParams)
        {
            // The base back color is painted first, so the translucent strip below is drawn over
            // it and not covered.
            base.DrawBackColor(ref drawParams);

            UltraToolbarsManager toolbarsManager = this.ToolbarsManager;
            // Without a manager no style can be resolved, so only the base back color is drawn.
            if ( toolbarsManager == null )
                return;

            ToolbarStyle style = toolbarsManager.StyleResolved;
            if (style == ToolbarStyle.ScenicRibbon || style == ToolbarStyle.Office2010)
            {
                Rectangle rect = this.Rect;
                // The brush spans one pixel left of the fill and is one pixel wider. With rect.X =
                // 100, the gradient runs from x 99 to 103 while the fill covers x 100 to 102, so
                // the first painted column starts below the full alpha of 45.
                Rectangle gradientRect = new Rectangle(rect.X - 1, rect.Y, 4, rect.Height);

                // The using block disposes the GDI+ brush after each paint.
                using (LinearGradientBrush brush = new LinearGradientBrush(gradientRect, Color.FromArgb(45, Color.Black), Color.FromArgb(0, Color.Black), LinearGradientMode.Horizontal))
                {
                    Rectangle fillRect = new Rectangle(rect.X, rect.Y, 3, rect.Height);
                    drawParams.Graphics.FillRectangle(brush, fillRect);
                }
            }
        }

        /// <summary>
        /// Initializes the appearance for the element
        /// </summary>
        /// <param name="appearance">The appearance structure to be modified</param>
        /// <param name="requestedProps">Enumeration discribing which appearance properties to resolve to non-exceptionable values</param>
        protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            // With no manager, requestedProps is left untouched, so every requested property is
            // resolved elsewhere.
            UltraToolbarsManager toolbarsManager = this.ToolbarsManager;
            if (toolbarsManager == null)
                return;

            ToolbarStyle style = toolbarsManager.StyleResolved;
            
            switch (style)
            {
                case ToolbarStyle.ScenicRibbon:
                    // Each property set here has its bit cleared from requestedProps, so later
                    // resolution treats it as resolved and does not overwrite it.
                    if ((requestedProps & AppearancePropFlags.BackColor) != 0)
                    {
                        appearance.BackColor = ScenicRibbonColorTable.Colors.GalleryPreviewButtonAreaGradientLight;
                        requestedProps &= ~AppearancePropFlags.BackColor;
                    }

                    if ((requestedProps & AppearancePropFlags.BackColor2) != 0)
                    {
                        appearance.BackColor2 = ScenicRibbonColorTable.Colors.GalleryPreviewButtonAreaGradientDark;
                        requestedProps &= ~AppearancePropFlags.BackColor2;
                    }

                    if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0)
                    {
                        appearance.BackGradientStyle = GradientStyle.Vertical;
                        requestedProps &= ~AppearancePropFlags.BackGradientStyle;
                    }
                    break;
                case ToolbarStyle.Office2010:
                    if ((requestedProps & AppearancePropFlags.BackColor) != 0)
                    {
                        appearance.BackColor = Office2010ColorTable.Colors.GalleryPreviewButtonAreaGradientLight;
                        requestedProps &= ~AppearancePropFlags.BackColor;
                    }

                    if ((requestedProps & AppearancePropFlags.BackColor2) != 0)
                    {
                        appearance.BackColor2 = Office2010ColorTable.Colors.GalleryPreviewButtonAreaGradientDark;
                        requestedProps &= ~AppearancePropFlags.BackColor2;
                    }

                    if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0)
                    {
                        appearance.BackGradientStyle = GradientStyle.Vertical;
                        requestedProps &= ~AppearancePropFlags.BackGradientStyle;
                    }
                    break;
                // Office2013 sets a flat BackColor with no gradient. BackColor2 is not cleared and
                // stays requested.
                case ToolbarStyle.Office2013:
                    if ((requestedProps & AppearancePropFlags.BackColor) != 0)
                    {
                        appearance.BackColor = Office2013ColorTable.Colors.GalleryPreviewButtonAreaGradientLight;
                        requestedProps &= ~AppearancePropFlags.BackColor;
                    }

                    if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0)
                    {
                        appearance.BackGradientStyle = GradientStyle.None;
                        requestedProps &= ~AppearancePropFlags.BackGradientStyle;
                    }
                    break;
                // Styles not listed above get a transparent background with no gradient, so the
                // parent shows through.
                default:
                    if ((requestedProps & AppearancePropFlags.BackColor) != 0)
                    {
                        appearance.BackColor = Color.Transparent;
                        requestedProps &= ~AppearancePropFlags.BackColor;
                    }

                    if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0)
                    {
                        appearance.BackGradientStyle = GradientStyle.None;
                        requestedProps &= ~AppearancePropFlags.BackGradientStyle;
                    }
                    break;
            }
        }

        /// <summary>
        /// Positions the child <see cref="UIElement"/>s within the element and its children if needed.
        /// </summary>
        /// <remarks>This is called to position the child elements of an element and gives it a chance to properly size the child element prior to the <see cref="AfterRect"/> property being readonly.</remarks>
        protected override void PositionChildElements()
        {
            UIElementsCollection currentChildren = this.ChildElements;
            // The old children are kept in currentChildren. Each button is taken back from that
            // list by type when present, so existing elements are reused rather than rebuilt.
            this.childElementsCollection = null;

            bool bottomEntireHeight = false;
            // In these four styles the buttons fill the whole Rect, border included. Other styles
            // lay them out inside the borders.
            UltraToolbarsManager toolbarsManager = this.ToolbarsManager;
            if (toolbarsManager != null)
            switch(toolbarsManager.StyleResolved)
            {
                case ToolbarStyle.ScenicRibbon:
                case ToolbarStyle.Office2007:
                case ToolbarStyle.Office2010:
                case ToolbarStyle.Office2013:
                    bottomEntireHeight = true;
                    break;
            }

            Rectangle rect = bottomEntireHeight ? this.Rect : this.RectInsideBorders;
            // Integer division gives each scroll button a third of the height, rounded down. For a
            // height of 62, the buttons get 20, 20 and 22.
            int buttonHeight = rect.Height / 3;

            GalleryPreviewScrollUpButtonUIElement scrollUpButton = (GalleryPreviewScrollUpButtonUIElement)GalleryPreviewScrollUpButtonUIElement.ExtractExistingElement(currentChildren, typeof(GalleryPreviewScrollUpButtonUIElement), true);
            if (null == scrollUpButton)
                scrollUpButton = new GalleryPreviewScrollUpButtonUIElement(this);
            // The buttons are stacked top to bottom in this order. Each one's Top is the Bottom of
            // the one before.
            Rectangle scrollUpButtonRect = new Rectangle(rect.Left, rect.Top, rect.Width, buttonHeight);
            scrollUpButton.Rect = scrollUpButtonRect;
            this.ChildElements.Add(scrollUpButton);

            GalleryPreviewScrollDownButtonUIElement scrollDownButton = (GalleryPreviewScrollDownButtonUIElement)GalleryPreviewScrollDownButtonUIElement.ExtractExistingElement(currentChildren, typeof(GalleryPreviewScrollDownButtonUIElement), true);
            if (null == scrollDownButton)
                scrollDownButton = new GalleryPreviewScrollDownButtonUIElement(this);
            Rectangle scrollDownButtonRect = new Rectangle(rect.Left, scrollUpButtonRect.Bottom, rect.Width, buttonHeight);
            scrollDownButton.Rect = scrollDownButtonRect;
            this.ChildElements.Add(scrollDownButton);

            GalleryPreviewDropDownButtonUIElement dropDownButton = (GalleryPreviewDropDownButtonUIElement)GalleryPreviewDropDownButtonUIElement.ExtractExistingElement(currentChildren, typeof(GalleryPreviewDropDownButtonUIElement), true);
            if (null == dropDownButton)
                dropDownButton = new GalleryPreviewDropDownButtonUIElement(this);
            // The drop-down height is measured to rect.Bottom, so it takes the remainder of the
            // division and the three buttons always cover the full height.
            Rectangle dropDownButtonRect = new Rectangle(rect.Left, scrollDownButtonRect.Bottom, rect.Width, rect.Bottom - scrollDownButtonRect.Bottom);
            dropDownButton.Rect = dropDownButtonRect;
            this.ChildElements.Add(dropDownButton);
        }

        /// <summary>
        /// Null when the element's context is not a PopupGalleryTool.
        /// </summary>
        private PopupGalleryTool GalleryTool { get { return this.GetContext() as PopupGalleryTool; } }
        /// <summary>
        /// Yields null when there is no gallery tool. DrawBackColor, InitAppearance and
        /// PositionChildElements check for that null.
        /// </summary>
        private UltraToolbarsManager ToolbarsManager { get { PopupGalleryTool tool = this.GalleryTool; return tool == null ? null : tool.ToolbarsManager; } }
    }
}
