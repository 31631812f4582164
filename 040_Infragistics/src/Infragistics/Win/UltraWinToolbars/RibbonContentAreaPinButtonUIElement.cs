/*
 * Implements the ribbon's pin button: a click flips the ribbon's DisplayMode between Full and
 * TabsOnly depending on IsMinimized_Legacy, and hovering shows a tooltip describing that action.
 * Appearance is resolved in layers: the app-style role first, then fixed Office 2013 defaults for
 * the image, colours and alignment, and finally the base class. The resolved image has its magenta
 * pixels replaced by the resolved fore colour, and that result is cached per colour and source
 * image. Layout reruns InitAppearance to learn whether an image exists before adding the image
 * child. The Ribbon comes from the element context and the toolbars manager through it.
 */
using System;
using System.Collections;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;

namespace Infragistics.Win.UltraWinToolbars
{
    #region RibbonPinButtonUIElement

    /// <summary>
    /// UIElement for the Pin Button at the top-right of the Ribbon just above the content area.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class RibbonContentAreaPinButtonUIElement : ButtonUIElementBase
    {
        #region Member Variables

        /// <summary>
        /// Child element that draws the recoloured image; created on first use by the ImageElement
        /// getter.
        /// </summary>
        private ImageUIElement imageElement;
        /// <summary>
        /// Starts as Color.Empty, so the first pass that resolves a real fore colour differs from
        /// it and triggers a recolour.
        /// </summary>
        private Color cachedImageForeColor = Color.Empty;
        /// <summary>
        /// The source image that was last recoloured.
        /// </summary>
        private Image cachedSourceImage;
        #endregion Member Variables
        #region Constructor

        /// <summary>
        /// No child is created here; the image element is built lazily once an image has been
        /// recoloured.
        /// </summary>
        internal RibbonContentAreaPinButtonUIElement(UIElement parent)
            : base(parent)
        {
        }
        #endregion Constructor

        #region Overrides

        #region ButtonClick

        /// <summary>
        /// Invoked when the button is clicked
        /// </summary>
        protected override bool ButtonClick()
        {
            // When clicked, switch between Minimized and Expanded display mode.
            Ribbon ribbon = this.Ribbon;

            // Minimized goes to Full, otherwise to TabsOnly; with no Ribbon in context the click
            // does nothing.
            if (null != ribbon)
                ribbon.DisplayMode = ribbon.IsMinimized_Legacy ? RibbonDisplayMode.Full : RibbonDisplayMode.TabsOnly;

            // The result is false whether or not the display mode was changed.
            return false;
        }

        #endregion ButtonClick

        #region ButtonStyle

        /// <summary>
        /// Returns the Borderless Style.
        /// </summary>
        public override UIElementButtonStyle ButtonStyle
        {
            get
            {
                return UIElementButtonStyle.Borderless;
            }
        }
        #endregion ButtonStyle

        #region InitAppearance

        /// <summary>
        /// Initializes the appearance structure to use for drawing the element.
        /// </summary>
        /// <param name="appearanceData">The appearance structure to modify and draw the element with.</param>
        /// <param name="requestedProps">Flags specifying which properties need to be resolved ( all if this paramter is null )</param>
        protected override void InitAppearance(ref AppearanceData appearanceData, ref AppearancePropFlags requestedProps)
        {
            // The role and Office 2013 defaults run before the base class; the defaults clear each
            // flag they fill, so the base class cannot overwrite those values.
            this.ResolveAppearance(ref appearanceData, ref requestedProps);
           
            base.InitAppearance(ref appearanceData, ref requestedProps);

            // The ForeColor influences the image.
            if (appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
            {
                // Magenta pixels in the source image are treated as placeholders for this colour.
                Color fc = appearanceData.ForeColor;
                Image sourceImage = appearanceData.GetImage(null);
                // The image is recoloured only when the resolved fore colour or the source image
                // differs from the cached one, not on every appearance pass.
                if (!fc.Equals(this.cachedImageForeColor) || sourceImage != this.cachedSourceImage)
                {
                    // The cache is updated before recolouring, so a later pass with the same
                    // colour and the same source image skips the work.
                    cachedImageForeColor = appearanceData.ForeColor;    
                    this.cachedSourceImage = sourceImage;
                    Bitmap imageAsBitmap = sourceImage as Bitmap;
                    DrawUtility.ReplaceColor(ref imageAsBitmap, Color.Magenta, this.cachedImageForeColor);
                    // The recoloured bitmap goes both into the appearance being drawn and into the
                    // image child positioned in PositionChildElements.
                    appearanceData.Image = imageAsBitmap;
                    this.ImageElement.Image = imageAsBitmap;
                }
            }

        }
        #endregion InitAppearance

        #region OnMouseHover

        /// <summary>
        /// Invoked when the mouse hovers over the element.
        /// </summary>
        protected internal override void OnMouseHover()
        {
            // No tooltip without a manager or while customizing, matching the checks in
            // WantsMouseHoverNotification.
            if (null != this.ToolbarsManager && !this.ToolbarsManager.Customizing)
            {
                Rectangle excludeArea = Rectangle.Empty;
                // Fallback position is 20 pixels below the mouse, used only when there is no
                // control.
                Point p = Control.MousePosition;
                p.Offset(0, 20);

                if (Control != null)
                {
                    // The first ancestor found wins, searching ribbon area, then tab page, then
                    // group.
                    UIElement parent = 
                        this.GetAncestor(typeof(RibbonAreaUIElement)) ??
                        this.GetAncestor(typeof(RibbonTabPageUIElement)) ??
                        this.GetAncestor(typeof(RibbonGroupUIElement)) as UIElement;

                    if (parent != null)
                    {
                        // The ancestor's screen rectangle becomes the exclusion area, and the
                        // tooltip is anchored at the button's left edge 5 pixels below that
                        // ancestor; for example, a button Left of 400 and an ancestor Bottom of
                        // 120 give the client point (400, 125) before conversion to screen
                        // coordinates.
                        excludeArea = Control.RectangleToScreen(parent.Rect);
                        p = Control.PointToScreen(new Point(Rect.Left, parent.Rect.Bottom + 5));
                    }
                    else
                        p = Control.PointToScreen(Rect.Location);
                }

                // Immediate display mode stays on until OnMouseLeave turns it off again.
                this.ToolbarsManager.ImmediateToolTipDisplayMode = true;
                string text = this.ToolTipText;
                // Only the main text is supplied; the other three strings are empty.
                this.ToolbarsManager.DisplayToolTipHelper(text, string.Empty, string.Empty, string.Empty, true, excludeArea, p);
            }

            base.OnMouseHover();

        }
        #endregion OnMouseHover

        #region OnMouseLeave

        /// <summary>
        /// Invoked when the mouse leaves the element.
        /// </summary>
        protected internal override void OnMouseLeave()
        {
            // Resets the immediate mode set on hover and hides any shown tooltip.
            UltraToolbarsManager tbm = this.ToolbarsManager;
            if (tbm != null)
            {
                tbm.ImmediateToolTipDisplayMode = false;
                tbm.HideToolTip();
            }
            base.OnMouseLeave();
        }
        #endregion OnMouseLeave

        #region PositionChildElements

        /// <summary>
        /// Positions the child elements of this element.
        /// </summary>
        protected override void PositionChildElements()
        {
            ArrayList childElements = this.ChildElements;
            // Clearing the collection makes the child list start empty on every layout, so the
            // image child appears only while an image resolves.
            this.childElementsCollection = null;

            AppearanceData appData = new AppearanceData();
            // ForeColor is requested together with Image because InitAppearance recolours the
            // image only when a fore colour has been set.
            AppearancePropFlags requestedProps
                = AppearancePropFlags.ForeColor
                | AppearancePropFlags.ImageHAlign
                | AppearancePropFlags.ImageVAlign
                | AppearancePropFlags.Image;

            this.InitAppearance(ref appData,  ref requestedProps);

            Image im = appData.GetImage(null);

			if (im != null)
			{
				// The image child fills the area inside the borders; centring comes from the image
				// alignment defaults.
				this.imageElement.Rect = this.RectInsideBorders;
				this.ChildElements.Add(imageElement);
			}

            base.PositionChildElements();
        }
        #endregion PositionChildElements

        #region WantsMouseHoverNotification

        /// <summary>
        /// Returns true if the element wants mouse hover notifications.
        /// </summary>
        protected override bool WantsMouseHoverNotification
        {
            // Hover notifications drive the tooltip, so this suppresses it while pressed or
            // customizing.
            get
            {
                // If the button is pressed, don't show the tooltip.
                //
                if (this.IsPressed)
                    return false;

                // Don't show the ribbon pin button tool tips when customizing so that
                // we don't conflict with the drag-and-drop tooltip.
                // 
                if (null == this.ToolbarsManager || this.ToolbarsManager.Customizing)
                    return false;

                return true;
            }
        }
        #endregion WantsMouseHoverNotification

		#region DrawTheme

		/// <summary>
		/// Returns true if themes should be supported by the UIElement.
		/// </summary>
		/// <param name="drawParams">A UIElementDrawParams structure containing UIElement specific context used in rendering the Element.</param>
		protected override bool DrawTheme(ref UIElementDrawParams drawParams)
		{
				// Theme drawing is turned off so the element is always drawn from its resolved
				// appearance.
				return false;
		} 

		#endregion //DrawTheme

		#endregion Overrides

        #region Properties

        #region Public

        /// <summary>
        /// Uses the toolbar item button role; returns null without a manager, in which case
        /// ResolveAppearance skips the role step.
        /// </summary>
        public override Infragistics.Win.AppStyling.UIRole UIRole
        {
            get
            {
                UltraToolbarsManager tbm = this.ToolbarsManager;

                if (tbm == null)
                    return null;

                return StyleUtils.GetRole(tbm, StyleUtils.Role.ToolbarItemButton);
            }
        }        
        #endregion Public
        #region Internal

        private ImageUIElement ImageElement
        {
            get
            {
                // Created once and reused; its Image stays null until InitAppearance assigns a
                // recoloured bitmap.
                if (null == this.imageElement)
                {
                    this.imageElement = new ImageUIElement(this, null);
                }

                return this.imageElement;
            }
        }

        internal Size DefaultSize
        {
			get
			{
				// Fixed size in pixels: 30 wide by 18 high.
				return new Size(30, 18);
			}
        } 


        internal Ribbon Ribbon
        {
            get
            {
                // Null when no Ribbon is found in the element's context.
                Ribbon ribbon = this.GetContext(typeof(Ribbon)) as Ribbon;

                if (null != ribbon)
                    return ribbon;

                return null;
            }
        } 

        internal UltraToolbarsManager ToolbarsManager
        {
            get
            {
                // Null whenever Ribbon is null, so callers of this property check it before use.
                Ribbon ribbon = this.Ribbon;

                if (null == ribbon)
                    return null;

                return ribbon.ToolbarsManager;
            }
        }
        #endregion Internal
        #region Private

        private string ToolTipText
        {
            get
            {
                Ribbon ribbon = this.Ribbon;
                if (null != ribbon)
                {
                    // The text describes what a click will do, matching ButtonClick: expand when
                    // minimized, minimize otherwise.
                    if (ribbon.IsMinimized_Legacy)
                    {
                        return Shared.ec.GetString("RibbonPinButton_Expand_TooltipText");
                    }
                    return Shared.ec.GetString("RibbonPinButton_Minimize_TooltipText");
                }
                // Without a Ribbon the tooltip text is empty.
                return string.Empty;
            }
        }
        #endregion Private
        #endregion Properties

        #region Methods

        #region Private Methods

        private void ResolveAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            Ribbon ribbon = this.Ribbon;

			// Decides whether app-style roles take part in resolution at all.
			Infragistics.Win.AppStyling.ResolutionOrderInfo resolutionOrder = StyleUtils.GetResolutionOrder( ToolbarsManager );
			Infragistics.Win.AppStyling.UIRole role = this.UIRole;

			bool hotTracked = this.IsHotTracked;
			bool isMouseDown = this.IsMouseDown;

			if( resolutionOrder.UseStyleBefore || resolutionOrder.UseStyleAfter )
			{
				if( null != role )
				{
					// States are applied from most specific to least: hot-tracked, then pressed,
					// then normal.
					if( hotTracked )
						role.ResolveAppearance( ref appearance, ref requestedProps, Infragistics.Win.AppStyling.RoleState.HotTracked );

					if( isMouseDown )
						role.ResolveAppearance( ref appearance, ref requestedProps, Infragistics.Win.AppStyling.RoleState.Pressed );

					role.ResolveAppearance( ref appearance, ref requestedProps, Infragistics.Win.AppStyling.RoleState.Normal );
				}
			}

            // The defaults are applied whatever the resolution order, filling only what is still
            // requested and unset.
            this.ResolveAppearanceDefaultsForOffice2013Ribbon(ref appearance, ref requestedProps, isMouseDown, hotTracked);
        }

        /// <summary>
        /// Each default is applied only when its flag is still requested and the property is unset,
        /// and the flag is then cleared so later layers leave it alone.
        /// </summary>
        private void ResolveAppearanceDefaultsForOffice2013Ribbon(
            ref AppearanceData appearance,
            ref AppearancePropFlags requestedProps,
            bool isPressed,
            bool isHotTracked)
        {
            // Image.
            if ((requestedProps & AppearancePropFlags.Image) == AppearancePropFlags.Image)
            {
                UltraToolbarsManager tbm = this.ToolbarsManager;
                Ribbon ribbon = this.Ribbon;
                Image image = null;

                if (ribbon != null)
                {
                    // Shows the pin bitmap while a tab popup is open, and the collapse bitmap
                    // otherwise.
                    if (ribbon.IsTabPopupOpen)
                    {
                        image = tbm.Office2013RibbonPinButtonPinBitmap;
                    }
                    else
                    {
                        image = tbm.Office2013RibbonPinButtonCollapseBitmap;
                    }

                    if (image != null)
                    {
                        appearance.Image = image;
                        // XOR clears the Image flag here because the check above proved it was
                        // set.
                        requestedProps = requestedProps ^ AppearancePropFlags.Image;
                    }
                }
            }

            // Back colour priority is hot-tracked, then pressed, then the normal button colour,
            // because each branch clears the flag that the next branch tests; hot-tracking is
            // skipped in design mode.
            if (isHotTracked &&
                    !this.ToolbarsManager.IsDesignMode &&
                    ((requestedProps & AppearancePropFlags.BackColor) > 0) &&
                    !appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor))
            {
                appearance.BackColor = Office2013ColorTable.Colors.ButtonHighlightGradientDark;
                requestedProps = requestedProps & ~AppearancePropFlags.BackColor;
            }

            if (isPressed && ((requestedProps & AppearancePropFlags.BackColor) > 0) && !appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor))
            {
                appearance.BackColor = Office2013ColorTable.Colors.ButtonPressedGradientDark;
                requestedProps = requestedProps & ~AppearancePropFlags.BackColor;

            }
            if (((requestedProps & AppearancePropFlags.BackColor) > 0) && !appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor))
            {
                appearance.BackColor = Office2013ColorTable.Colors.ButtonBackColor;
                requestedProps = requestedProps & ~AppearancePropFlags.BackColor;

            }
            if (((requestedProps & AppearancePropFlags.BackGradientStyle) > 0) && !appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
            {
                // No gradient, so the back colour is drawn flat.
                appearance.BackGradientStyle = GradientStyle.None;
                requestedProps = requestedProps & ~AppearancePropFlags.BackGradientStyle;
            }

            // ForeColor.
            if (((requestedProps & AppearancePropFlags.ForeColor) > 0) && !appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
            {
                // This fore colour is the one InitAppearance uses to recolour the image, so the
                // glyph changes colour on hover and press.
                if (isPressed || isHotTracked)
                    appearance.ForeColor = Office2013ColorTable.Colors.SelectedTabForeColor;
                else
                    appearance.ForeColor = Office2013ColorTable.Colors.RibbonCaptionAreaActiveForeColor;

                requestedProps = requestedProps & ~AppearancePropFlags.ForeColor;
            }

            // ImageHAlign.
            if (((requestedProps & AppearancePropFlags.ImageHAlign) > 0) && !appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign))
            {
                // Centres the image horizontally and, below, vertically inside the button.
                appearance.ImageHAlign = HAlign.Center;
                requestedProps = requestedProps & ~AppearancePropFlags.ImageHAlign;
            }

            // ImageVAlign.
            if (((requestedProps & AppearancePropFlags.ImageVAlign) > 0) && !appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign))
            {
                appearance.ImageVAlign = VAlign.Middle;
                requestedProps = requestedProps & ~AppearancePropFlags.ImageVAlign;
            }
        } 
        #endregion Private Methods

        #endregion Methods
    }

    #endregion RibbonPinButtonUIElement
}
