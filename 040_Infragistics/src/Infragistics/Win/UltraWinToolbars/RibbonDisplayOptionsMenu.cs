using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;
using Infragistics.Shared;
using Infragistics.Win.UltraWinToolbars;


namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Implements the menu agent for the Ribbon's DisplayOptions dropdown.
	/// </summary>
	internal class RibbonDisplayOptionsMenuAgent : MenuItemMenuAgentBase
	{
		#region Member Variables
		private Ribbon ribbon;
		#endregion Member Variables

		#region Constructors

		/// <summary>
		/// ribbon must not be null, because its ToolbarsManager is read before the field is set.
		/// </summary>
		internal RibbonDisplayOptionsMenuAgent(Ribbon ribbon)
			: base(ribbon.ToolbarsManager)
		{
			this.ribbon = ribbon;
		}
		#endregion Constructors

		#region Base Overrides
		internal override bool AllowCreatePopupToolbar
		{
			// Prevent the popup maintenance from creating a popup tool.
			//
			get
			{
				// The menu items are managed here, so popup maintenance must not create a popup
				// tool.
				return false;
			}
		}
		
		protected internal override void BeforeDropDown(ref bool cancel)
		{
			// Prevent DropDown if we are in edit mode.
			//
			if (!cancel && this.ToolbarsManager != null &&
				this.ToolbarsManager.IsInEditMode)
			{
				// When leaving edit mode fails, the drop-down is cancelled. On success, mouse
				// capture is released from the tool owner.
				cancel = !this.ToolbarsManager.ExitEditMode();

				if (!cancel)
					this.ToolbarsManager.ToolOwnerWithCapture = null;
			}

			// The base is always consulted, even when the drop-down is already cancelled.
			base.BeforeDropDown(ref cancel);
		}

		/// <summary>
		/// Gets the base size used for menu item images.
		/// </summary>
		protected internal override System.Drawing.Size GetImageBaseSize(object context)
		{
			// Item images use a 28 by 28 base size.
			return new Size(28, 28);
		}

		/// <summary>
		/// Gets the popup control to display.
		/// </summary>
		/// <returns>The popup control to display</returns>
		protected internal override PopupControlBase GetPopupControl()
		{
			PopupMenuControl popup = PopupMenuControl.Create(this);
			// The popup is sized from the items before it is shown.
			popup.Size = CalculateRequiredDropDownSize();
			return popup;
		}

		/// <summary>
		/// Gets a value indicating if the menu should only display items that are recently used.
		/// </summary>
		protected internal override bool HideNonRecentlyUsedItems
		{
			get
			{
				// Every display option is always listed.
				return false;
			}
		}

		/// <summary>
		/// Event when the agent is disposed.
		/// </summary>
		protected override void OnDispose()
		{
			// Releases the ribbon reference when the agent is disposed.
			this.ribbon = null;

			base.OnDispose();
		}

		/// <summary>
		/// Invoked when the dropdown has closed.
		/// </summary>
		/// <param name="sender">The event sender</param>
		/// <param name="e">The event arguments</param>
		protected internal override void OnPopupClosed(object sender, EventArgs e)
		{
			base.OnPopupClosed(sender, e);

			UIElement button = this.GetButtonUIElement();
			// Repaints the caption button so it reflects the closed menu.
			if (null != button)
				button.Invalidate(true);
		}

		/// <summary>
		/// Resolves the appearance for the menu.
		/// </summary>
		protected internal override void ResolveMenuAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps, object context)
		{
		}

		/// <summary>
		/// Indicates if the dropdown drop shadow should be drawn.
		/// </summary>
		protected override bool ShowSupplementalDropShadows
		{
			get
			{
				// we do our drawing in our UIElement
				return false;
			}
		}

		/// <summary>
		/// Returns the UIRole for the element.
		/// </summary>
		internal override Infragistics.Win.AppStyling.UIRole UIRole
		{
			// The menu has no role of its own. Each item supplies RibbonDisplayOptionsMenuItem.
			get { return null; }
		}
		#endregion Base Overrides

		#region Public Properties

		#region Internal

		internal void DropDown()
		{
			// get the rectangle for the button
			Rectangle buttonRect = this.GetRectForButton();

			// drop it down
			this.DropDown(buttonRect);
		}

		internal virtual void DropDown(Rectangle fileMenuButtonRect)
		{
			// if already have a dropdown open, just close it
			if (this.IsOpen || this.IsOpening)
			{
				this.CloseDropDown(false);
				return;
			}

			// Items are built once, on the first drop-down with an empty list, in the order
			// AutoHide, TabsOnly, Full. TabsOnly is included only when the tab area allows
			// collapsing at that moment.
			if (!HasMenuItems(this))
			{
				this.MenuItems.Add(new RibbonDisplayOptionMenuItem(RibbonDisplayMode.AutoHide));

				if (this.ribbon != null && this.ribbon.TabItemAreaDisplayStyleResolved == TabItemAreaDisplayStyleResolved.AllowCollapsed)
					this.MenuItems.Add(new RibbonDisplayOptionMenuItem(RibbonDisplayMode.TabsOnly));

				this.MenuItems.Add(new RibbonDisplayOptionMenuItem(RibbonDisplayMode.Full));
			}

			// Use the ribbon's container as the container here.
			// 
			Control ctl = this.ToolbarsManager.Ribbon.RibbonContainer;
			// Without a ribbon container the menu is not shown.
			if (null == ctl)
				return;

			// The button rectangle is in container coordinates. In screen coordinates it becomes
			// the exclusion area, and the menu opens at its bottom-left, below the button.
			Rectangle screen = ctl.RectangleToScreen(fileMenuButtonRect);
			Point place = new Point(screen.Left, screen.Bottom);
            this.DropDown(ctl, place, screen, DropDownPosition.BelowExclusionRect, false, true, false, !this.ToolbarsManager.Customizing);
		}

		internal Rectangle GetRectForButton()
		{
			Rectangle rectButton = Rectangle.Empty;
			UIElement elem = this.GetButtonUIElement();

			if (null != elem)
				rectButton = elem.Rect;

			return rectButton;
		}

		private UIElement GetButtonUIElement()
		{
			// Null when the caption area has not been created. The button is found as the caption
			// button with the RibbonDisplayOptions id.
			UIElement captionArea = this.ToolbarsManager.GetUIElement(typeof(RibbonCaptionAreaUIElement), null);
			if (null != captionArea)
				return captionArea.GetDescendant(typeof(RibbonCaptionButtonUIElement), SystemButtonId.RibbonDisplayOptions);

			return null;
		}
		#endregion Internal

		#endregion Public Properties
    }

    /// <summary>
    /// Implements a RibbonDisplayOptionMenuItem class.
    /// </summary>
    internal class RibbonDisplayOptionMenuItem : SpecialCommandMenuItemBase
    {
        private RibbonDisplayMode mode;
        /// <summary>
        /// Parsed on first request and then reused.
        /// </summary>
        private Infragistics.Win.FormattedLinkLabel.ParsedFormattedTextValue description;

        /// <summary>
        /// A recoloured copy of the mode's image. It is disposed with the item.
        /// </summary>
        private Image cachedImage;
        private Color cachedForeColor = Color.Empty;

        internal RibbonDisplayOptionMenuItem(RibbonDisplayMode mode)
        {
            this.mode = mode;
        }

        /// <summary>
        /// Indicates if the item has room for an image area
        /// </summary>
        protected internal override bool DisplayImage
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Method implemented by derived classes to release any resources that they have
        /// </summary>
        public override void Dispose()
        {
            if (null != this.cachedImage)
            {
                this.cachedImage.Dispose();
                this.cachedImage = null;
            }

            base.Dispose();
        }

        /// <summary>
        /// Returns the description of the menu item if one exists.
        /// </summary>
        internal override Infragistics.Win.FormattedLinkLabel.ParsedFormattedTextValue FormattedDescriptionOnMenu
        {
            get
            {
                if (null == this.description)
                {
                    // A mode outside the three handled here gives an empty description.
                    string descriptionText = string.Empty;
                    switch (mode)
                    {
                        case RibbonDisplayMode.Full:
                            descriptionText = Shared.ec.GetString("RibbonDisplayOptions_Full_Description");
                            break;
                        case RibbonDisplayMode.TabsOnly:
                            descriptionText = Shared.ec.GetString("RibbonDisplayOptions_TabsOnly_Description");
                            break;
                        case RibbonDisplayMode.AutoHide:
                            descriptionText = Shared.ec.GetString("RibbonDisplayOptions_AutoHide_Description");
                            break;
                    }

                    this.description = new Infragistics.Win.FormattedLinkLabel.ParsedFormattedTextValue(descriptionText);
                }

                return this.description;
            }
        }

        /// <summary>
        /// Returns an element to use for drawing the item.
        /// </summary>
        protected override UIElement GetMenuUIElement(UIElement parentElement, UIElement previousElement)
        {
            RibbonDisplayOptionMenuItemUIElement item = previousElement as RibbonDisplayOptionMenuItemUIElement;
            // The previous element is reused only when it has the right type and the same parent.
            // Otherwise a new element is created.
            if (null == item || item.Parent != parentElement)
                item = new RibbonDisplayOptionMenuItemUIElement(parentElement, this);

            item.InitializeElement(this, parentElement);
            return item;
        }

        /// <summary>
        /// Returns the menu element type for this item
        /// </summary>
        /// <returns>The Type of MenuItemUIElement</returns>
        protected internal override Type GetMenuUIElementType()
        {
            return typeof(RibbonDisplayOptionMenuItemUIElement);
        }

        /// <summary>
        /// Intherited. Used to determine the check state of the item 
        /// to see if we still want to show the image area.
        /// </summary>
        protected internal override bool IsCheckedAsVisible
        {
            get
            {
                // The item shows as checked for the ribbon's current resolved mode.
                // ToolbarsManager.Ribbon must not be null.
                return mode == this.ToolbarsManager.Ribbon.DisplayModeResolved;
            }
        }

        /// <summary>
        /// Indicates if the item is the first in a logical group of items.
        /// </summary>
        protected internal override bool IsFirstInGroup
        {
            get
            {
                // Never first in a group, so no separators are drawn between the options.
                return false;
            }
        }

        /// <summary>
        /// Indicates if the menu item is the same as one on another menu.
        /// </summary>
        internal override bool IsSameMenuItem(MenuItemBase menuItem)
        {
            RibbonDisplayOptionMenuItem ribbonDisplayOptionMenuItem = menuItem as RibbonDisplayOptionMenuItem;
            if (null != ribbonDisplayOptionMenuItem)
            {
                // Items are matched by display mode alone, so items with the same mode on
                // different menus count as the same.
                return ribbonDisplayOptionMenuItem.DisplayMode == this.DisplayMode;
            }

            return false;
        }

        /// <summary>
        /// Inherited. 
        /// </summary>
        protected internal override void OnClick()
        {
            // The menu closes before the mode changes, even when AutoHide is then refused.
            this.MenuAgent.CloseDropDown(false);

            Ribbon ribbon = this.ToolbarsManager.Ribbon;

            if ( this.mode == RibbonDisplayMode.AutoHide )
            {
                // AutoHide is ignored when the ribbon does not allow it.
                if (!ribbon.AllowAutoHideResolved)
                    return;
            }
            else if (ribbon.HasAutoHideMenuAgent)
                ribbon.AutoHideMenuAgent.CloseDropDown(false);

            this.ToolbarsManager.Ribbon.DisplayMode = this.mode;
        }

        /// <summary>
        /// Used to resolve the appearance for the default supplemental text element.
        /// </summary>
        protected internal override void ResolveAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool drawAsActive)
        {
            if ((AppearancePropFlags.Image & requestedProps) == AppearancePropFlags.Image)
            {
                // Asking for the image also asks for ForeColor, because the image is recoloured
                // with it.
                requestedProps |= AppearancePropFlags.ForeColor;
            }

            base.ResolveAppearance(ref appearance, ref requestedProps, drawAsActive);

            if ((AppearancePropFlags.Image & requestedProps) != 0)
            {
                if (appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
                {
                    // Rebuilt only when there is no cached image or the fore colour has changed.
                    // Example: hovering changes the ForeColor and regenerates the image.
                    if (null == this.cachedImage || !this.cachedForeColor.Equals(appearance.ForeColor))
                    {
                        this.cachedForeColor = appearance.ForeColor;
                        Bitmap itemImage = this.ToolbarsManager.GetRibbonDisplayOptionsItemImage(this.mode) as Bitmap;
                        DrawUtility.ReplaceColor(ref itemImage, Color.Magenta, this.cachedForeColor);
                        this.cachedImage = itemImage;
                    }
                }
                // The cached image is used even when this pass did not resolve a fore colour.
                if (null != this.cachedImage)
                {
                    appearance.Image = this.cachedImage;
                    // XOR clears Image here because Image was checked to be requested.
                    requestedProps = requestedProps ^ AppearancePropFlags.Image;
                }
            }

            if ((AppearancePropFlags.FontBold & requestedProps) != 0)
            {
                // Titles are always bold when bold is requested, and XOR marks FontBold as
                // resolved.
                appearance.FontData.Bold = DefaultableBoolean.True;
                requestedProps ^= AppearancePropFlags.FontBold;
            }
        }

        /// <summary>
        /// Returns the text to display on the item.
        /// </summary>
        protected internal override string Text
        {
            get
            {
                switch (mode)
                {
                    case RibbonDisplayMode.Full:
                        return Shared.ec.GetString("RibbonDisplayOptions_Full_Title");
                    case RibbonDisplayMode.TabsOnly:
                        return Shared.ec.GetString("RibbonDisplayOptions_TabsOnly_Title");
                    case RibbonDisplayMode.AutoHide:
                        return Shared.ec.GetString("RibbonDisplayOptions_AutoHide_Title");
                }

                // A mode outside the three handled here shows no text.
                return string.Empty;
            }
        }

        /// <summary>
        /// Returns the role.
        /// </summary>
        public override Infragistics.Win.AppStyling.UIRole UIRole
        {
            get
            {
                UltraToolbarsManager tbm = this.ToolbarsManager;
                if (tbm != null)
                    return StyleUtils.GetRole(tbm, StyleUtils.Role.RibbonDisplayOptionsMenuItem);

                return null;
            }
        }

        /// <summary>
        /// Indicates if the item should be drawn as pressed.
        /// </summary>
        protected internal override bool DrawAsPressed
        {
            get
            {
                // The current mode draws pressed, using the same test as IsCheckedAsVisible.
                return this.mode == this.ToolbarsManager.Ribbon.DisplayModeResolved;
            }
        }

        internal RibbonDisplayMode DisplayMode
        {
            get
            {
                return this.mode;
            }
        }

        public class RibbonDisplayOptionMenuItemUIElement : PopupMenuItemUIElement
        {
            internal RibbonDisplayOptionMenuItemUIElement(UIElement parent, RibbonDisplayOptionMenuItem menuItem) :
                base(parent, menuItem)
            {
            }

            internal RibbonDisplayMode DisplayMode
            {
                get
                {
                    // Safe to cast, because GetMenuUIElement only creates this element for a
                    // RibbonDisplayOptionMenuItem.
                    return ((RibbonDisplayOptionMenuItem)this.MenuItem).DisplayMode;
                }
            }

            /// <summary>
            /// Resolves the appearance of the check mark area.
            /// </summary>
            /// <param name="tool">The tool for which to resolve the appearance for the check mark are.</param>
            /// <param name="appearance">Output parameter. If any property requestedProps contain checkmark area 
            /// design elements then those appearance properties are applied to this appearance parameter.</param>
            /// <param name="requestedProps">Flags indicate what properties of the appearance structure to be resolved.</param>
            /// <param name="drawAsActive">Indicates whether the item should be drawn in an active appearance.</param>
            protected override void ResolveMenuItemCheckMarkAppearance(ToolBase tool, ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool drawAsActive)
            {
                // Passes no tool, so the check mark area uses the manager's general menu item
                // appearance.
                this.ToolbarsManager.ResolveMenuItemCheckMarkAppearance(null, ref appearance, ref requestedProps, drawAsActive);
            }
        }
    }

}
