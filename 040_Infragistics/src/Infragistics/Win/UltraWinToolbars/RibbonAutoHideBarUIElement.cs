/*
 * Provides the clickable bar across the top of a ribbon, which drops the ribbon down when the
 * ribbon's resolved display mode is auto-hide. Appearance flows from InitAppearance to
 * ResolveAppearance, which applies the style role and then the style-specific defaults in
 * ResolveAppearanceDefaults, and then to the base class. The magenta pixels of the resolved image
 * are then recolored with the resolved fore color. PositionChildElements runs that resolution
 * itself to find the image, then places a lazily created image child in a right-aligned slot sized
 * like a caption button. The Ribbon and ToolbarsManager are looked up from the element context on
 * every access and may be null.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Drawing;

using Infragistics.Shared;
using Infragistics.Win;
using Infragistics.Win.AppStyling;
using Infragistics.Win.Layout;
using Infragistics.Win.UltraWinToolbars;

#endregion // Using directives

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// UI Element which hosts the Auto-hide bar at the top of a non-caption hosted Ribbon.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class RibbonAutoHideBarUIElement : ButtonUIElementBase
	{
		/// <summary>
		/// Created on first use by ImageElement and kept across layouts; PositionChildElements adds
		/// it back to the children whenever an image resolves.
		/// </summary>
		private ImageUIElement imageElement;

		/// <summary>
		/// Last fore color used to recolor the image. It starts as Color.Empty, so the first
		/// resolved fore color that differs from Empty triggers a recolor.
		/// </summary>
		private Color cachedImageForeColor = Color.Empty;

		#region Constructor

		internal RibbonAutoHideBarUIElement(UIElement parent)
			: base(parent) { }

		#endregion // Constructor

		#region Base Class Override Methods

		#region ButtonClick

		/// <summary>
		/// Returns true whenever a ribbon is found, even when the display mode is not AutoHide and
		/// nothing happens. Returns false only when no ribbon is in the element context.
		/// </summary>
		protected override bool ButtonClick()
		{
			Ribbon ribbon = this.Ribbon;

			if (null != ribbon)
			{
				if (ribbon.DisplayModeResolved == RibbonDisplayMode.AutoHide)
					ribbon.DropDown();

				return true;
			}

			return false;
		}
		#endregion //ButtonClick

		#region ButtonStyle

		/// <summary>
		/// Starts from the ribbon metrics' caption button style, or the base style without a
		/// ribbon. A plain Button result is replaced using the toolbar style: Office2000, OfficeXP,
		/// Office2003 and VisualStudio2005 give OfficeXPToolbarButton, and ScenicRibbon gives
		/// ScenicRibbonButton. Office2007, Office2010, any unlisted style, or a missing ribbon fall
		/// through to Office2007RibbonButton. For example, Button under Office2003 becomes
		/// OfficeXPToolbarButton.
		/// </summary>
		public override UIElementButtonStyle ButtonStyle
		{
			get
			{
				Ribbon ribbon = this.Ribbon;

				UIElementButtonStyle ret = null == ribbon
					? base.ButtonStyle
					: ribbon.Metrics.FormCaptionButtonStyle;

				// Make sure we don't return the regular Button style.
				if (UIElementButtonStyle.Button == ret)
				{
					if (null != ribbon)
					{
						switch (ribbon.ToolbarsManager.StyleResolved)
						{
							case ToolbarStyle.Office2000:
							case ToolbarStyle.OfficeXP:
							case ToolbarStyle.Office2003:
							case ToolbarStyle.VisualStudio2005:
								return UIElementButtonStyle.OfficeXPToolbarButton;

							case ToolbarStyle.Office2007:
							case ToolbarStyle.Office2010:
								break;

							case ToolbarStyle.ScenicRibbon:
								return UIElementButtonStyle.ScenicRibbonButton;
						}
					}

					return UIElementButtonStyle.Office2007RibbonButton;
				}

				return ret;
			}
		}
		#endregion //ButtonStyle

		#region GetNonClientHitTestCode

		/// <summary>
		/// Returns the hit test code to be used for non-client area hit testing or 0 if the point is not on a non-client area element. Overriden by derived classes.
		/// </summary>
		/// <param name="point">The point to get the non-client area hit test code for.</param>
		/// <returns>0 if the point is not on a non-client area element.</returns>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override int GetNonClientHitTestCode(System.Drawing.Point point)
		{
			// Reports client area for every point, so no part of this element is hit tested as a
			// non-client region.
			return NativeWindowMethods.HTCLIENT;
		}
		#endregion //GetNonClientHitTestCode

		#region InitAppearance

		/// <summary>
		/// Allows the element to initialize the passed in appearance.
		/// </summary>
		/// <param name="appearanceData">The AppearanceData object to initialize with element specific appearance data.</param>
		/// <param name="requestedProps">The appearance properties that need to be resolved.</param>
		protected override void InitAppearance(ref AppearanceData appearanceData, ref AppearancePropFlags requestedProps)
		{
			// This element's own resolution runs before the base, and ResolveAppearanceDefaults
			// clears the flags it fills. The base therefore receives the narrowed request.
			this.ResolveAppearance(ref appearanceData, ref requestedProps);

			base.InitAppearance(ref appearanceData, ref requestedProps);

			// If we have a foreground color then we need to get the image
			// and apply the foreground color to it.
			if (appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
			{
				// The fore color may come from the Office2013 defaults, which depend on
				// hot-tracking and the caption's active state, so the tint follows those states.
				Color foreColor = appearanceData.ForeColor;

				// Rather than reinitializing the image on every initappearance, we'll cache the
				// result and only do it when the fore color is different than the last.
				if (!foreColor.Equals(this.cachedImageForeColor))
				{
					this.cachedImageForeColor = appearanceData.ForeColor;

					// An image that is not a Bitmap yields null here.
					Bitmap bitmap = appearanceData.GetImage(null) as Bitmap;

					// Magenta pixels are replaced by the fore color. The bitmap is passed by ref,
					// so the variable holds whatever bitmap ReplaceColor leaves in it.
					DrawUtility.ReplaceColor(ref bitmap, Color.Magenta, this.cachedImageForeColor);

					appearanceData.Image = bitmap;
					// The recolored bitmap goes to both the appearance and the child element. When
					// the color is unchanged on a later pass, the child keeps the bitmap recolored
					// earlier.
					this.ImageElement.Image = bitmap;
				}
			}
		}
		#endregion //InitAppearance

		#region PositionChildElements

		/// <summary>
		/// Handles positioning of the of the child elements of this element.
		/// </summary>
		protected override void PositionChildElements()
		{
			UIElementsCollection childElements = this.ChildElements;

			// Nulling the collection field discards the previous children, so the image child is
			// present only when this pass resolves an image.
			this.childElementsCollection = null;

			AppearanceData appearanceData = new AppearanceData();
			// ForeColor is requested along with the image so that InitAppearance can tint the
			// image during layout.
			AppearancePropFlags flags = AppearancePropFlags.ForeColor | AppearancePropFlags.ImageHAlign | AppearancePropFlags.ImageVAlign | AppearancePropFlags.Image;
			this.InitAppearance(ref appearanceData, ref flags);

			Image image = appearanceData.GetImage(null);

			if (null != image)
			{
				Ribbon ribbon = this.Ribbon;

				// The slot width matches the ribbon's display-options caption button. For example,
				// with RectInsideBorders from x=0 to Right=200 and a width of 26, the image gets
				// X=174, Width=26 and the full inside height.
				Size buttonSize = ribbon.Metrics.GetCaptionButtonSize(SystemButtonId.RibbonDisplayOptions);

				Rectangle rectInsideBorders = this.RectInsideBorders;

				this.ImageElement.Rect = new Rectangle(
					rectInsideBorders.Right - buttonSize.Width,
					rectInsideBorders.Top, buttonSize.Width, rectInsideBorders.Height);

				// The backing field is already non-null here because ImageElement created it
				// above.
				this.ChildElements.Add(this.imageElement);
			}

			base.PositionChildElements();
		}
		#endregion //PositionChildElements

		#region UIRole

		/// <summary>
		/// Null without a toolbars manager; otherwise uses the shared toolbar item button role, so
		/// it styles like other toolbar buttons.
		/// </summary>
		public override UIRole UIRole
		{
			get
			{
				UltraToolbarsManager manager = this.ToolbarsManager;

				if (null == manager)
					return null;

				return StyleUtils.GetRole(manager, StyleUtils.Role.ToolbarItemButton);
			}
		}
		#endregion //UIRole	

		#region WantsMouseHoverNotification

		/// <summary>
		/// No hover notifications while pressed, when there is no manager, or while the manager is
		/// customizing.
		/// </summary>
		protected override bool WantsMouseHoverNotification
		{
			get
			{
				if (this.IsPressed)
					return false;

				if (this.ToolbarsManager == null || this.ToolbarsManager.Customizing)
					  return false;

				return true;
			}
		}
		#endregion //WantsMouseHoverNotification

		#endregion // Base Class Override Methods

		#region Properties

		#region ImageElement

		/// <summary>
		/// Creates the child with this element as parent and no image; the image is assigned later
		/// by InitAppearance.
		/// </summary>
		private ImageUIElement ImageElement
		{
			get
			{
				if (null == this.imageElement)
					this.imageElement = new ImageUIElement(this, null);

				return this.imageElement;
			}
		}
		#endregion // ImageElement

		#region Ribbon

		/// <summary>
		/// Null when no Ribbon is found in the element context.
		/// </summary>
		internal Ribbon Ribbon
		{
			get
			{
				Ribbon ret = this.GetContext(typeof(Ribbon)) as Ribbon;

				if (null != ret)
					return ret;

				return null;
			}
		}
		#endregion // Ribbon

		#region ToolbarsManager

		/// <summary>
		/// Null when there is no ribbon; otherwise the ribbon's own manager.
		/// </summary>
		internal UltraToolbarsManager ToolbarsManager
		{
			get
			{
				Ribbon ribbon = this.Ribbon;

				if (null == ribbon)
					return null;

				return ribbon.ToolbarsManager;
			}
		}
		#endregion // ToolbarsManager

		#endregion // Properties

		#region Methods

		#region ResolveAppearance
		/// <summary>
		/// The role is consulted only when the resolution order uses style either before or after;
		/// both cases run it ahead of the defaults. States are resolved as hot-tracked, then
		/// pressed, then normal, so the state-specific role settings are applied before the normal
		/// ones. The defaults then fill whatever the role left requested.
		/// </summary>
		private void ResolveAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
		{
			Ribbon ribbon = this.Ribbon;

			ResolutionOrderInfo resolutionOrder = StyleUtils.GetResolutionOrder(this.ToolbarsManager);

			UIRole role = this.UIRole;

			bool isHotTracked = this.IsHotTracked;
			bool isMouseDown = this.IsMouseDown;

			if (resolutionOrder.UseStyleBefore || resolutionOrder.UseStyleAfter)
			{
				if (null != role)
				{
					if (isHotTracked)
						role.ResolveAppearance(ref appearance, ref requestedProps, RoleState.HotTracked);

					if (isMouseDown)
						role.ResolveAppearance(ref appearance, ref requestedProps, RoleState.Pressed);

					role.ResolveAppearance(ref appearance, ref requestedProps, RoleState.Normal);
				}
			}

			this.ResolveAppearanceDefaults(ref appearance, ref requestedProps, isMouseDown, isHotTracked);
		}
		#endregion // ResolveAppearance

		#region ResolveAppearanceDefaults
		/// <summary>
		/// isPressed receives IsMouseDown from ResolveAppearance.
		/// </summary>
		private void ResolveAppearanceDefaults(ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool isPressed, bool isHotTracked)
		{
			// The image comes from the manager's RibbonAutoHideBitmap, and only when a ribbon is
			// present. XOR removes the flag because the bit is known to be set inside this branch.
			if (0 != (AppearancePropFlags.Image & requestedProps))
			{
				UltraToolbarsManager manager = this.ToolbarsManager;
				Ribbon ribbon = this.Ribbon;

				Image image = null;

				if (null != ribbon)
					image = manager.RibbonAutoHideBitmap;

				if (null != image)
				{
					appearance.Image = image;
					requestedProps ^= AppearancePropFlags.Image;
				}
			}

			// Alignment defaults to centered horizontally and vertically unless already set.
			if ((AppearancePropFlags.ImageHAlign & requestedProps) > 0)
			{
				if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.ImageHAlign))
				{
					appearance.ImageHAlign = Infragistics.Win.HAlign.Center;
					requestedProps &= ~AppearancePropFlags.ImageHAlign;
				}
			}

			if ((AppearancePropFlags.ImageVAlign & requestedProps) > 0)
			{
				if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.ImageVAlign))
				{
					appearance.ImageVAlign = Infragistics.Win.VAlign.Middle;
					requestedProps &= ~AppearancePropFlags.ImageVAlign;
				}
			}

			// The default case shares the Office2007 branch, so OfficeXPToolbarButton,
			// ScenicRibbonButton and any other style get Office2007 colors. In every branch,
			// pressed takes priority over hot-tracked, and the normal state is transparent.
			UIElementButtonStyle style = this.ButtonStyle;

			switch (style)
			{
				default:
				case UIElementButtonStyle.Office2007RibbonButton:
					{
						// Office2007 uses the dark gradient color as BackColor and the light one
						// as BackColor2, which is the reverse of the Office2010 branch.
						if (0 < (AppearancePropFlags.BackColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor))
							{
								if (isPressed)
									appearance.BackColor = Office2007ColorTable.Colors.RibbonCaptionButtonPressedGradientDark;
								else if (isHotTracked)
									appearance.BackColor = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientDark;
								else
									appearance.BackColor = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BackColor;
							}
						}

						if (0 < (AppearancePropFlags.BackColor2 & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2))
							{
								if (isPressed)
									appearance.BackColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonPressedGradientLight;
								else if (isHotTracked)
									appearance.BackColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight;
								else
									appearance.BackColor2 = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BackColor2;
							}
						}

						if (0 != (AppearancePropFlags.BackGradientStyle & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
							{
								// A glass gradient is used for both pressed and hot-tracked; the
								// normal state draws no gradient.
								if (isPressed || isHotTracked)
									appearance.BackGradientStyle = GradientStyle.GlassTop50Bright;
								else
									appearance.BackGradientStyle = GradientStyle.None;

								requestedProps &= ~AppearancePropFlags.BackGradientStyle;
							}
						}

						if (0 < (AppearancePropFlags.BorderColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
							{
								if (isPressed)
									appearance.BorderColor = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderColor;
								else if (isHotTracked)
									appearance.BorderColor = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor;
								else
									appearance.BorderColor = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BorderColor;
							}
						}

						if (0 < (AppearancePropFlags.BorderColor2 & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor2))
							{
								if (isPressed)
									appearance.BorderColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderColor2;
								else if (isHotTracked)
									appearance.BorderColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor2;
								else
									appearance.BorderColor2 = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BorderColor2;
							}
						}

						// The inner border color is resolved only in the Office2007 branch.
						if (0 < (AppearancePropFlags.BorderColor3DBase & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase))
							{
								if (isPressed)
									appearance.BorderColor3DBase = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderInner;
								else if (isHotTracked)
									appearance.BorderColor3DBase = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderInner;
								else
									appearance.BorderColor3DBase = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BorderColor3DBase;
							}
						}

						// ThemedElementAlpha is forced to transparent without checking whether it
						// was already set, unlike the other properties.
						if (0 != (AppearancePropFlags.ThemedElementAlpha & requestedProps))
						{
							appearance.ThemedElementAlpha = Alpha.Transparent;
							requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
						}
					}
					break;
				// Office2010 uses the light color first and the dark second, a circular gradient
				// when pressed and vertical when hot-tracked, and an always transparent second
				// border color.
				case UIElementButtonStyle.Office2010RibbonFullSizeButton:
					{
						if (0 < (AppearancePropFlags.BackColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor))
							{
								if (isPressed)
									appearance.BackColor = Office2010ColorTable.Colors.RibbonCaptionButtonPressedGradientLight;
								else if (isHotTracked)
									appearance.BackColor = Office2010ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight;
								else
									appearance.BackColor = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BackColor;
							}
						}

						if (0 < (AppearancePropFlags.BackColor2 & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor2))
							{
								if (isPressed)
									appearance.BackColor2 = Office2010ColorTable.Colors.RibbonCaptionButtonPressedGradientDark;
								else if (isHotTracked)
									appearance.BackColor2 = Office2010ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientDark;
								else
									appearance.BackColor2 = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BackColor2;
							}
						}

						if (0 != (AppearancePropFlags.BackGradientStyle & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
							{
								if (isPressed)
									appearance.BackGradientStyle = GradientStyle.Circular;
								else if (isHotTracked)
									appearance.BackGradientStyle = GradientStyle.Vertical;
								else
									appearance.BackGradientStyle = GradientStyle.None;

								requestedProps &= ~AppearancePropFlags.BackGradientStyle;
							}
						}

						if (0 < (AppearancePropFlags.BorderColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
							{
								if (isPressed)
									appearance.BorderColor = Office2010ColorTable.Colors.RibbonCaptionButtonPressedBorderColor;
								else if (isHotTracked)
									appearance.BorderColor = Office2010ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor;
								else
									appearance.BorderColor = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BorderColor;
							}
						}

						if (0 < (AppearancePropFlags.BorderColor2 & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor2))
							{
								appearance.BorderColor2 = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BorderColor2;
							}
						}
						if (0 != (AppearancePropFlags.ThemedElementAlpha & requestedProps))
						{
							appearance.ThemedElementAlpha = Alpha.Transparent;
							requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
						}
					}
					break;
				// Office2013 is flat: there is no gradient, the border is transparent, and only
				// BackColor varies with state. It is also the only branch that supplies a fore
				// color.
				case UIElementButtonStyle.Office2013RibbonFullSizeButton:
					{
						if (0 < (AppearancePropFlags.BackColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor))
							{
								if (isPressed)
									appearance.BackColor = Office2013ColorTable.Colors.RibbonCaptionButtonPressedGradientLight;
								else if (isHotTracked)
									appearance.BackColor = Office2013ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight;
								else
									appearance.BackColor = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BackColor;
							}
						}

						if (0 != (AppearancePropFlags.BackGradientStyle & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
							{
								appearance.BackGradientStyle = GradientStyle.None;

								requestedProps &= ~AppearancePropFlags.BackGradientStyle;
							}
						}

						if (0 < (AppearancePropFlags.BorderColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
							{
								appearance.BorderColor = Color.Transparent;

								requestedProps &= ~AppearancePropFlags.BorderColor;
							}
						}

						if (0 < (AppearancePropFlags.ForeColor & requestedProps))
						{
							if (false == appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
							{
								// An inactive caption takes priority over hover or press. This
								// fore color then drives the magenta recolor of the image in
								// InitAppearance.
								if (false == this.Ribbon.DrawCaptionAsActive)
									appearance.ForeColor = Office2013ColorTable.Colors.RibbonCaptionAreaInactiveForeColor;
								else if (isPressed || isHotTracked)
									appearance.ForeColor = Office2013ColorTable.Colors.SelectedTabForeColor;
								else
									appearance.ForeColor = Office2013ColorTable.Colors.RibbonCaptionAreaActiveForeColor;

								requestedProps &= ~AppearancePropFlags.ForeColor;
							}
						}
						if (0 != (AppearancePropFlags.ThemedElementAlpha & requestedProps))
						{
							appearance.ThemedElementAlpha = Alpha.Transparent;
							requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
						}
					}
					break;
			}
		}
		#endregion // ResolveAppearanceDefaults

		#endregion Methods
	}
}
