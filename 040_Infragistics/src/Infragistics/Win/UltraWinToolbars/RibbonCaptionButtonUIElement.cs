/*
 * Implements one button in a ribbon's form caption area, identified by a SystemButtonId that
 * decides its behavior and look. Clicks, the enabled state and tooltips are handed to the owning
 * Ribbon, keyed by that id. InitAppearance builds the look in layers: app-styling roles first,
 * then defaults that depend on the resolved ButtonStyle, then the base class. The
 * RibbonDisplayOptions button is different: PositionChildElements rebuilds a child ImageUIElement,
 * and InitAppearance recolors that image whenever the resolved fore color changes. The other
 * buttons draw their image directly in DrawImage, or through the system theme in DrawTheme. A
 * nested UI Automation provider exposes each button as an invokable Button.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Automation.Provider;
using System.Runtime.InteropServices;


using Infragistics.Shared;
using Infragistics.Win.AppStyling;


namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Class that represents the individual buttons in the caption area
	/// of a Ribbon.
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(true)]
	public class RibbonCaptionButtonUIElement : ButtonUIElementBase
	{
		/// <summary>
		/// Which caption button this is. It is passed to every Ribbon callback, returned as an int
		/// by GetContext, and used to pick the UIRole, the ButtonStyle mapping and the theme button
		/// type.
		/// </summary>
		private SystemButtonId id;
		/// <summary>
		/// Owning ribbon. ButtonClick, Enabled and the mouse handlers skip their ribbon calls when
		/// it is null. DrawTheme, InitAppearance and UIRole read it without checking.
		/// </summary>
		private Ribbon ribbon;
		/// <summary>
		/// Child image element, used only by the RibbonDisplayOptions button. It is created on
		/// first access through ImageElement.
		/// </summary>
		private ImageUIElement imageElement;

		/// <summary>
		/// The stub wraps this element, and its Provider is what UI Automation sees.
		/// </summary>
		protected override IRawElementProviderFragment CreateUIAutomationProvider()
		{
			return new RibbonCaptionButtonUIElementUiaProviderStub(this).Provider;
		}

		public override bool IsUiaElement
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// Fore color last used to recolor the display-options image. It starts Empty, and
		/// PositionChildElements resets it to Empty so the next InitAppearance recolors the new
		/// image.
		/// </summary>
		private Color cachedImageForeColor = Color.Empty;

		internal RibbonCaptionButtonUIElement(RibbonCaptionAreaUIElement parent, Ribbon ribbon, SystemButtonId id)
			: base(parent)
		{
			this.ribbon = ribbon;
			this.id = id;

			// The id is also stored as the element's primary context.
			this.PrimaryContext = id;
		}


		/// <summary>
		/// Border shape for the current ButtonStyle. ClipSelf and Region both use it, so clipping
		/// and the hit region follow the same outline.
		/// </summary>
		private UIElementBorderStyle BorderStyleRegion
		{
			get { return Ribbon.RibbonMetrics.GetBorderStyleRegion(this.ButtonStyle); }
		}


		/// <summary>
		/// Created on first use and then reused, so later layouts update one image element.
		/// </summary>
		private ImageUIElement ImageElement
		{
			get
			{
				if (this.imageElement == null)
					this.imageElement = new ImageUIElement(this, null);

				return this.imageElement;
			}
		}

		/// <summary>
		/// Returns true even when there is no ribbon to notify.
		/// </summary>
		protected override bool ButtonClick()
		{
			if (this.ribbon != null)
				this.ribbon.OnFormCaptionButtonClicked(this.id);

			return true;
		}

		/// <summary>
		/// For RibbonDisplayOptions, a plain Button style from the metrics is replaced. Older
		/// toolbar styles get OfficeXPToolbarButton and all others get Office2007RibbonButton. For
		/// example, a resolved style of Office2003 gives OfficeXPToolbarButton, while Office2007
		/// falls through to Office2007RibbonButton. Any non-Button style, and every other id, keeps
		/// the metrics style.
		/// </summary>
		public override UIElementButtonStyle ButtonStyle
		{
			get
			{
				if (this.id == SystemButtonId.RibbonDisplayOptions)
				{
					UIElementButtonStyle style = this.ribbon == null ? base.ButtonStyle : this.ribbon.Metrics.FormCaptionButtonStyle;

					if (style == UIElementButtonStyle.Button)
					{
						if (this.ribbon != null)
						{
							ToolbarStyle toolbarStyle = this.ribbon.ToolbarsManager.StyleResolved;

							switch (toolbarStyle)
							{
								case ToolbarStyle.Office2000:
								case ToolbarStyle.OfficeXP:
								case ToolbarStyle.Office2003:
								case ToolbarStyle.VisualStudio2005:
								case ToolbarStyle.VisualStudio2008:
									return UIElementButtonStyle.OfficeXPToolbarButton;
							}
						}

						return UIElementButtonStyle.Office2007RibbonButton;
					}

					return style;
				}

				return this.ribbon == null ? base.ButtonStyle : this.ribbon.Metrics.FormCaptionButtonStyle;
			}
		}

		/// <summary>
		/// Clips drawing only when the border style has rounded corners, so square buttons aren't
		/// clipped.
		/// </summary>
		protected override bool ClipSelf
		{
			get
			{
				return DrawUtility.IsRoundedBorderStyle(this.BorderStyleRegion);
			}
		}


		/// <summary>
		/// Draws the base back color, then adds a bottom glow when the button is pressed or
		/// hot-tracked. High contrast, Office2007RibbonMenuItem and Office2010Button skip the glow.
		/// Every other style, including ones not listed in the switch, reaches the glow code.
		/// </summary>
		protected override void DrawBackColor(ref UIElementDrawParams drawParams)
		{
			base.DrawBackColor(ref drawParams);

			if (Utilities.IsHighContrast)
				return;

			switch (this.ButtonStyle)
			{
				case UIElementButtonStyle.Office2007RibbonMenuItem:
				case UIElementButtonStyle.Office2010Button:
					return;

				case UIElementButtonStyle.Office2007RibbonButton:
					break;
			} // end of switch ()

			// Draw a glow just like we do for ribbon buttons.
			//
			Color glowColor = Color.Empty;
			// Pressed takes precedence over hover. With neither, the color stays Empty and no glow
			// is drawn.
			if (this.IsMouseDown)
				glowColor = Office2007ColorTable.Colors.ButtonPressedGlow;
			else if (this.IsMouseOver)
				glowColor = Office2007ColorTable.Colors.ButtonHighlightGlow;

			if (glowColor.IsEmpty)
				return;

			// The glow runs from glowColor to the shared outer glow color, anchored to the bottom
			// edge of the whole element rectangle.
			DrawUtility.DrawGlowGradient(
				this.Rect,
				GlowOrientation.Bottom,
				drawParams.Graphics,
				glowColor,
				ToolBase.OuterGlowColor,
				50, 0, 100);
		}


		/// <summary>
		/// Draws the caption glyph for every button except RibbonDisplayOptions. The glyph is
		/// centered inside the borders, and magenta pixels are remapped to a color chosen by ribbon
		/// style.
		/// </summary>
		protected override void DrawImage(ref UIElementDrawParams drawParams)
		{
			// The Ribbon Display Options will use an
			// actual image element, so don't manually
			// draw it here.
			//
			if (this.id == SystemButtonId.RibbonDisplayOptions)
				return;


			// When the control isn't an UltraToolbarsManager, nothing is drawn.
			UltraToolbarsManager mgr = drawParams.ControlElement.UltraControl as UltraToolbarsManager;

			if (mgr != null)
			{
				Image img = mgr.GetCaptionButtonImage(this.id, false);

				if (img != null)
				{
					ImageAttributes imgAttrs = new ImageAttributes();

					try
					{
						// One map entry replaces magenta with a color. That color is the
						// appearance fore color for Scenic in high contrast and for Office2013. It
						// is black otherwise.
						ColorMap[] cmap = new ColorMap[1];
						cmap[0] = new ColorMap();
						cmap[0].OldColor = Color.Magenta;

						if (null != ribbon && RibbonStyle.Scenic == this.ribbon.Style && Utilities.IsHighContrast)
						{
							cmap[0].NewColor = drawParams.AppearanceData.ForeColor;
						}
						else if (ribbon != null && ribbon.Style == RibbonStyle.Office2013)
						{
							cmap[0].NewColor = drawParams.AppearanceData.ForeColor;
						}
						else
						{
							cmap[0].NewColor = Color.Black;
						}


						imgAttrs.SetRemapTable(cmap);

						// Use the inner rect of the border in order to respect border thickness.
						// 
						Rectangle clientRect = this.RectInsideButtonBorders;
						// The image is drawn at its own size and is not scaled to fit the button.
						Size size = img.Size;

						// Center the image.
						// 
						Rectangle imgBounds = new Rectangle(
							clientRect.X + (clientRect.Width - size.Width) / 2,
							clientRect.Y + (clientRect.Height - size.Height) / 2,
							size.Width, size.Height);

						// When the Inactive state bit is set, a disabled copy of the image is
						// drawn instead. The using block disposes that copy right after drawing.
						if ((this.ButtonState & UIElementButtonState.Inactive) == 0)
						{
							drawParams.DrawImage(img, imgBounds, true, imgAttrs);
						}
						else
						{
							// if the button is disabled them draw a disabled bitmap to mimic that
							//
							using (Image disabledImage = DrawUtility.CreateDisabledImage(img, Color.Transparent, imgAttrs))
							{
								drawParams.DrawImage(disabledImage, imgBounds, true, imgAttrs);
							}
						}
					}
					finally
					{
						// The finally block disposes the image attributes even if drawing throws.
						if (imgAttrs != null)
							imgAttrs.Dispose();
					}
				}
			}
		}


		/// <summary>
		/// Returns true only when the system theme drew the button. Checks run in order: with no
		/// manager, the base decides. The display-options button and the Office2013 border style
		/// return false so the element's own painting is used. Non-Themed styles go to the base.
		/// Only the Themed style draws through the window theme.
		/// </summary>
		protected override bool DrawTheme(ref UIElementDrawParams drawParams)
		{
			// The ribbon field is read without a null check here.
			Ribbon ribbon = this.ribbon;
			UltraToolbarsManager manager = ribbon.ToolbarsManager;

			if (manager == null)
				return base.DrawTheme(ref drawParams);

			// Don't draw the system drawn stuff for the
			// RibbonDisplayOptions.
			//
			if (this.id == SystemButtonId.RibbonDisplayOptions)
				return false;

			// Use our drawing mechanism if we're using our
			// toolbar style
			//
			if (manager.CurrentToolbarFormBorderStyle == ToolbarFormBorderStyle.Office2013)
				return false;
			if (manager.CurrentToolbarFormBorderStyle != ToolbarFormBorderStyle.Themed)
				return base.DrawTheme(ref drawParams);

			// Maps the button id to the matching themed window system button type.
			ThemedWindow.SystemButtonType btnType =
				Ribbon.RibbonMetrics.GetThemedWindowSystemButtonType(this.id);

			Rectangle rect = this.Rect;
			bool breindered = false;

			// The caption's active or inactive state comes from the ribbon, so the buttons match
			// the frame.
			XPThemes.Window.DrawButton(
				btnType,
				this.ButtonState,
				breindered,
				ref drawParams,
				rect,
				drawParams.InvalidRect,
				ribbon.DrawCaptionAsActive);

			return true;
		}


		/// <summary>
		/// Gets or sets a value indicating whether the element is logically enabled.
		/// </summary>
		public override bool Enabled
		{
			// The ribbon can disable the button regardless of the stored value. If the ribbon
			// reports the id as disabled, the getter returns false even when base.Enabled is true.
			// The setter only changes the stored base value.
			get
			{
				// Delegate to the Ribbon.
				//
				if (this.ribbon != null && !this.ribbon.IsFormCaptionButtonEnabled(this.id))
					return false;

				return base.Enabled;
			}
			set
			{
				base.Enabled = value;
			}
		}

		/// <summary>
		/// Returns an object that represents some external context also referred to as Primary (sometimes called External) Context.
		/// </summary>
		/// <param name="type">Optional. The type of context requested. If specified, the returned object will be a 'type' object.</param>
		/// <param name="checkParentElementContexts">Determines whether the context is retrieved only from the current object or up the ancestor chain.</param>
		/// <returns>A 'type' object that indicates some some external context (Primary Context).</returns>
		public override object GetContext(Type type, bool checkParentElementContexts)
		{
			// Any requested type that an int can be assigned to (int, object, or an interface int
			// implements) returns the id as an int. Other types, including SystemButtonId itself,
			// go to the base lookup.
			if (type != null && type.IsAssignableFrom(typeof(int)))
				return (int)this.id;

			return base.GetContext(type, checkParentElementContexts);
		}

		/// <summary>
		/// Resolves the appearance in layers. App-styling roles come first, then the
		/// display-options image and alignment, then style-specific defaults, then the base class.
		/// A style default is applied only to a property that is still requested and not already
		/// set, so roles and explicit appearances win. The final step recolors the display-options
		/// image when the fore color changed.
		/// </summary>
		protected override void InitAppearance(ref AppearanceData appearanceData, ref AppearancePropFlags requestedProps)
		{
			// The resolution order comes from the ribbon's toolbars manager and controls whether
			// role appearances are applied at all.
			AppStyling.ResolutionOrderInfo orderInfo = StyleUtils.GetResolutionOrder(this.ribbon.ToolbarsManager);
			AppStyling.UIRole role = this.UIRole;

			UltraToolbarsManager mgr = this.ribbon != null ? this.ribbon.ToolbarsManager : null;

			if (mgr != null && mgr.CurrentFormDisplayStyle == FormDisplayStyle.StandardWithRibbon)
			{
				// XOR flips the ThemedElementAlpha flag. A requested flag is cleared. An
				// unrequested one is added, and later style branches may then fill it.
				requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
			}
			bool mouseDown = this.IsMouseDown;
			bool mouseOver = this.IsMouseOver;



			if (null != role)
			{
				// The pressed or hot-tracked role state is resolved before Normal. When the mouse
				// is neither down nor over, only Normal is resolved.
				if (mouseDown)
				{
					if (orderInfo.UseStyleBefore || orderInfo.UseStyleAfter)
						role.ResolveAppearance(ref appearanceData, ref requestedProps, AppStyling.RoleState.Pressed);
				}
				else if (mouseOver)
				{
					if (orderInfo.UseStyleBefore || orderInfo.UseStyleAfter)
						role.ResolveAppearance(ref appearanceData, ref requestedProps, AppStyling.RoleState.HotTracked);
				}

				if (orderInfo.UseStyleBefore || orderInfo.UseStyleAfter)
					role.ResolveAppearance(ref appearanceData, ref requestedProps, AppStyling.RoleState.Normal);
			}

			// The display-options button takes its image from the manager, centered both ways.
			// Each XOR clears a flag already confirmed present.
			if (this.id == SystemButtonId.RibbonDisplayOptions)
			{
				if ((AppearancePropFlags.Image & requestedProps) != 0)
				{
					appearanceData.Image = this.ribbon.ToolbarsManager.GetCaptionButtonImage(SystemButtonId.RibbonDisplayOptions, false);
					requestedProps = requestedProps ^ AppearancePropFlags.Image;
				}

				if ((AppearancePropFlags.ImageVAlign & requestedProps) != 0)
				{
					appearanceData.ImageVAlign = VAlign.Middle;
					requestedProps = requestedProps ^ AppearancePropFlags.ImageVAlign;
				}

				if ((AppearancePropFlags.ImageHAlign & requestedProps) != 0)
				{
					appearanceData.ImageHAlign = HAlign.Center;
					requestedProps = requestedProps ^ AppearancePropFlags.ImageHAlign;
				}
			}

			// Office2007 ribbon button defaults. In the normal state, backgrounds and borders are
			// transparent. Pressed and hot states use the matching color table entries with a
			// glass gradient.
			if (this.ButtonStyle == UIElementButtonStyle.Office2007RibbonButton)
			{
				// Back Color
				//
				if ((requestedProps & AppearancePropFlags.BackColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor))
				{
					if (mouseDown)
						appearanceData.BackColor = Office2007ColorTable.Colors.RibbonCaptionButtonPressedGradientDark;
					else if (mouseOver)
						appearanceData.BackColor = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientDark;
					else
						appearanceData.BackColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor;
				}

				// Back Color2
				//
				if ((requestedProps & AppearancePropFlags.BackColor2) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor2))
				{
					if (mouseDown)
						appearanceData.BackColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonPressedGradientLight;
					else if (mouseOver)
						appearanceData.BackColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight;
					else
						appearanceData.BackColor2 = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor2;
				}

				// Back Gradient Style
				//
				if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
				{
					if (mouseDown || mouseOver)
						appearanceData.BackGradientStyle = GradientStyle.GlassTop50Bright;
					else
						appearanceData.BackGradientStyle = GradientStyle.None;

					requestedProps = requestedProps & ~AppearancePropFlags.BackGradientStyle;
				}

				// Border Color
				//
				if ((requestedProps & AppearancePropFlags.BorderColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
				{
					if (mouseDown)
						appearanceData.BorderColor = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderColor;
					else if (mouseOver)
						appearanceData.BorderColor = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor;
					else
						appearanceData.BorderColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor;
				}

				// Border Color 2
				//
				if ((requestedProps & AppearancePropFlags.BorderColor2) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor2))
				{
					if (this.IsMouseDown)
						appearanceData.BorderColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderColor2;
					else if (mouseOver)
						appearanceData.BorderColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor2;
					else
						appearanceData.BorderColor2 = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor2;
				}

				// Border Color 3D Base
				//
				if ((requestedProps & AppearancePropFlags.BorderColor3DBase) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase))
				{
					if (this.IsMouseDown)
						appearanceData.BorderColor3DBase = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderInner;
					else if (mouseOver)
						appearanceData.BorderColor3DBase = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderInner;
					else
						appearanceData.BorderColor3DBase = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor3DBase;
				}

				// ForeColor
				//
				if (id == Infragistics.Win.UltraWinToolbars.SystemButtonId.RibbonDisplayOptions &&
					(requestedProps & AppearancePropFlags.ForeColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
				{
					appearanceData.ForeColor = Office2007ColorTable.Colors.RibbonCaptionAreaForeColor;
					requestedProps = requestedProps & ~AppearancePropFlags.ForeColor;
				}

				// ThemedElementAlpha
				//
				if ((requestedProps & AppearancePropFlags.ThemedElementAlpha) != 0)
				{
					appearanceData.ThemedElementAlpha = Alpha.Transparent;
					requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
				}
			}
			else if (this.ButtonStyle == UIElementButtonStyle.Office2010Button)
			{
				// Back Color
				//
				if ((requestedProps & AppearancePropFlags.BackColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor))
				{
					if (mouseDown)
						appearanceData.BackColor = this.id != SystemButtonId.Close ? Office2010ColorTable.Colors.RibbonCaptionButtonPressedGradientLight : Color.FromArgb(242, 119, 118);
					else if (mouseOver)
						appearanceData.BackColor = this.id != SystemButtonId.Close ? Office2010ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight : Color.FromArgb(255, 132, 130);
					else
						appearanceData.BackColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor;
				}

				// Back Color2
				//
				if ((requestedProps & AppearancePropFlags.BackColor2) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor2))
				{
					if (mouseDown)
						appearanceData.BackColor2 = this.id != SystemButtonId.Close ? Office2010ColorTable.Colors.RibbonCaptionButtonPressedGradientDark : Color.FromArgb(218, 97, 99);
					else if (mouseOver)
						appearanceData.BackColor2 = this.id != SystemButtonId.Close ? Office2010ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientDark : Color.FromArgb(227, 97, 98);
					else
						appearanceData.BackColor2 = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor2;
				}

				// Back Gradient Style
				//
				if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
				{
					// Pressed uses a circular gradient, hover a vertical one, and the normal state
					// none.
					if (mouseDown)
						appearanceData.BackGradientStyle = GradientStyle.Circular;
					else if (mouseOver)
						appearanceData.BackGradientStyle = GradientStyle.Vertical;
					else
						appearanceData.BackGradientStyle = GradientStyle.None;

					requestedProps = requestedProps & ~AppearancePropFlags.BackGradientStyle;
				}

				// Border Color
				//
				if ((requestedProps & AppearancePropFlags.BorderColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
				{
					if (mouseDown)
						appearanceData.BorderColor = this.id != SystemButtonId.Close ? Office2010ColorTable.Colors.RibbonCaptionButtonPressedBorderColor : Color.FromArgb(155, 61, 61);
					else if (mouseOver)
						appearanceData.BorderColor = this.id != SystemButtonId.Close ? Office2010ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor : Color.FromArgb(155, 61, 61);
					else
						appearanceData.BorderColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor;
				}

				// Border Color 2
				//
				if ((requestedProps & AppearancePropFlags.BorderColor2) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor2))
				{
					// Border color 2 is always transparent in this style.
					appearanceData.BorderColor2 = Color.Transparent;
					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor2;
				}

				// ForeColor
				//
				if (id == Infragistics.Win.UltraWinToolbars.SystemButtonId.RibbonDisplayOptions &&
					(requestedProps & AppearancePropFlags.ForeColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
				{
					appearanceData.ForeColor = Office2010ColorTable.Colors.RibbonCaptionAreaActiveForeColor;
					requestedProps = requestedProps & ~AppearancePropFlags.ForeColor;
				}

				// ThemedElementAlpha
				//
				if ((requestedProps & AppearancePropFlags.ThemedElementAlpha) != 0)
				{
					appearanceData.ThemedElementAlpha = Alpha.Transparent;
					requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
				}
			}
			else if (this.ButtonStyle == UIElementButtonStyle.Office2013Button)
			{
				// Back Color
				//
				mouseOver = mouseOver || (this.id == SystemButtonId.RibbonDisplayOptions && this.ribbon.RibbonDisplayOptionsMenuAgent.IsOpen);
				if ((requestedProps & AppearancePropFlags.BackColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor))
				{
					if (mouseDown)
						appearanceData.BackColor = Office2013ColorTable.Colors.RibbonCaptionButtonPressedGradientLight;
					else if (mouseOver)
						appearanceData.BackColor = Office2013ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight;
					else
						appearanceData.BackColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor;
				}

				// Back Gradient Style
				//
				if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
				{
					appearanceData.BackGradientStyle = GradientStyle.None;
					requestedProps = requestedProps & ~AppearancePropFlags.BackGradientStyle;
				}

				// Border Color
				//
				if ((requestedProps & AppearancePropFlags.BorderColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
				{
					appearanceData.BorderColor = Color.Transparent;
					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor;
				}

				// ForeColor
				//
				if ((requestedProps & AppearancePropFlags.ForeColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
				{
					// An inactive caption takes precedence over mouse state. A pressed or hovered
					// button in an active caption takes the selected-tab fore color.
					if (!this.ribbon.DrawCaptionAsActive)
						appearanceData.ForeColor = Office2013ColorTable.Colors.RibbonCaptionAreaInactiveForeColor;
					else if (mouseDown || mouseOver)
						appearanceData.ForeColor = Office2013ColorTable.Colors.SelectedTabForeColor;
					else
						appearanceData.ForeColor = Office2013ColorTable.Colors.RibbonCaptionAreaActiveForeColor;
					
					requestedProps = requestedProps & ~AppearancePropFlags.ForeColor;
				}

				// ThemedElementAlpha
				//
				if ((requestedProps & AppearancePropFlags.ThemedElementAlpha) != 0)
				{
					appearanceData.ThemedElementAlpha = Alpha.Transparent;
					requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
				}
			}
			else if (this.id == SystemButtonId.RibbonDisplayOptions)
			{
				// Back Color
				//
				if ((requestedProps & AppearancePropFlags.BackColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor))
				{
					if (mouseDown)
						appearanceData.BackColor = Office2007ColorTable.Colors.RibbonCaptionButtonPressedGradientDark;
					else if (mouseOver)
						appearanceData.BackColor = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientDark;
					else
						appearanceData.BackColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor;
				}

				// Back Color2
				//
				if ((requestedProps & AppearancePropFlags.BackColor2) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackColor2))
				{
					if (mouseDown)
						appearanceData.BackColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonPressedGradientLight;
					else if (mouseOver)
						appearanceData.BackColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedGradientLight;
					else
						appearanceData.BackColor2 = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BackColor2;
				}

				// Back Gradient Style
				//
				if ((requestedProps & AppearancePropFlags.BackGradientStyle) != 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BackGradientStyle))
				{
					if (mouseDown || mouseOver)
						appearanceData.BackGradientStyle = GradientStyle.GlassTop50Bright;
					else
						appearanceData.BackGradientStyle = GradientStyle.None;

					requestedProps = requestedProps & ~AppearancePropFlags.BackGradientStyle;
				}

				// Border Color
				//
				if ((requestedProps & AppearancePropFlags.BorderColor) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor))
				{
					if (mouseDown)
						appearanceData.BorderColor = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderColor;
					else if (mouseOver)
						appearanceData.BorderColor = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor;
					else
						appearanceData.BorderColor = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor;
				}

				// Border Color 2
				//
				if ((requestedProps & AppearancePropFlags.BorderColor2) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor2))
				{
					if (mouseDown)
						appearanceData.BorderColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderColor2;
					else if (mouseOver)
						appearanceData.BorderColor2 = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderColor2;
					else
						appearanceData.BorderColor2 = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor2;
				}

				// Border Color 3D Base
				//
				if ((requestedProps & AppearancePropFlags.BorderColor3DBase) > 0 && !appearanceData.HasPropertyBeenSet(AppearancePropFlags.BorderColor3DBase))
				{
					if (mouseDown)
						appearanceData.BorderColor3DBase = Office2007ColorTable.Colors.RibbonCaptionButtonPressedBorderInner;
					else if (mouseOver)
						appearanceData.BorderColor3DBase = Office2007ColorTable.Colors.RibbonCaptionButtonHotTrackedBorderInner;
					else
						appearanceData.BorderColor3DBase = Color.Transparent;

					requestedProps = requestedProps & ~AppearancePropFlags.BorderColor3DBase;
				}

				// ThemedElementAlpha
				//
				if ((requestedProps & AppearancePropFlags.ThemedElementAlpha) != 0)
				{
					appearanceData.ThemedElementAlpha = Alpha.Transparent;
					requestedProps = requestedProps ^ AppearancePropFlags.ThemedElementAlpha;
				}
			}

			// The base class fills every property still left in requestedProps.
			base.InitAppearance(ref appearanceData, ref requestedProps);

			// If we have a forecolor that has changed the forecolor that we used to
			// color the image, then we need to re-draw the image to reflect the new
			// forecolor.
			//
			if(appearanceData.HasPropertyBeenSet(AppearancePropFlags.ForeColor))
			{
				Color foreColor = appearanceData.ForeColor;

				// Recolors only the display-options image, and only when the resolved fore color
				// differs from the cached one. Magenta pixels become that color. The result goes
				// into both the appearance and the child image element. Example: after
				// PositionChildElements sets the cache to Empty, any set fore color differs from
				// it, so the image is recolored on that pass.
				if (!foreColor.Equals(this.cachedImageForeColor) && id == SystemButtonId.RibbonDisplayOptions)
				{
					this.cachedImageForeColor = appearanceData.ForeColor;
					Bitmap image = appearanceData.GetImage(null) as Bitmap;

					DrawUtility.ReplaceColor(ref image, Color.Magenta, this.cachedImageForeColor);

					appearanceData.Image = image;
					this.ImageElement.Image = image;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Never)]
		public override int GetNonClientHitTestCode(Point point)
		{
			// Reports every point as client area (HTCLIENT) rather than a caption or system-button
			// hit code.
			return 1; // HTCLIENT
		}

		/// <summary>
		/// Shows the tooltip through the ribbon before the base hover handling runs.
		/// </summary>
		protected internal override void OnMouseHover()
		{
			// Delegate to the Ribbon to show the tooltip
			// since the default tooltip behavior of the
			// UltraToolbarsManager won't work with this
			// element since it can't be included in the
			// controls collection.
			//
			if (this.ribbon != null)
				this.ribbon.DisplayFormCaptionToolTip(this.id);

			base.OnMouseHover();
		}

		/// <summary>
		/// Hides the tooltip that OnMouseHover showed through the manager, then runs the base leave
		/// handling.
		/// </summary>
		protected internal override void OnMouseLeave()
		{
			// Caption buttons have their own mechanism for tooltips.
			if (this.ribbon != null)
			{
				if (this.ribbon.ToolbarsManager != null)
				{
					this.ribbon.ToolbarsManager.HideToolTip();
				}
			}

			base.OnMouseLeave();
		}

		/// <summary>
		/// Positions the children of this element.
		/// </summary>
		protected override void PositionChildElements()
		{
			// Only the display-options button has a child. Other ids go straight to base
			// positioning.
			if (this.id == SystemButtonId.RibbonDisplayOptions)
			{
				// Ensures the element collection has been
				// instantiated.
				//
				UIElementsCollection elements = this.ChildElements;

				// Clearing the collection field after reading it drops the previous children. The
				// ChildElements access further down then receives the new image element, so each
				// layout starts empty.
				base.childElementsCollection = null;

				// Always rebuild the child elements since
				// the Image may have changed.
				//

				AppearanceData appData = new AppearanceData();

				// Only the image, fore color and alignment are resolved. Resetting the cached
				// color makes InitAppearance recolor the new image to the current fore color.
				AppearancePropFlags flags = AppearancePropFlags.Image | AppearancePropFlags.ForeColor | AppearancePropFlags.ImageVAlign | AppearancePropFlags.ImageHAlign;
				this.cachedImageForeColor = Color.Empty;

				this.InitAppearance(ref appData, ref flags);

				Image img = appData.GetImage(null);

				// With no image, no child is added and the button stays empty.
				if (img != null)
				{
					this.ImageElement.Image = img;
					Size size = this.ribbon.Metrics.GetCaptionButtonSize(SystemButtonId.RibbonDisplayOptions);

					// Use the inner rect of the border in order to respect border thickness.
					// 
					this.imageElement.Rect = this.RectInsideBorders;

					this.ChildElements.Add(this.imageElement);
				}
			}

			base.PositionChildElements();
		}


		public override Region Region
		{
			get
			{
				// Builds the region from the same border style that ClipSelf checks, with all
				// corners shaped.
				return DrawUtility.CreateBorderRegion(this.Rect, this.BorderStyleRegion, Corners.All);
			}
		}


		public override AppStyling.UIRole UIRole
		{
			get
			{
				// Each id gets its own app-styling role. Any id not listed falls back to the Close
				// button role.
				switch (this.id)
				{
					case SystemButtonId.Close:
						return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionCloseButton);

					case SystemButtonId.Minimize:
						return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionMinimizeButton);

					case SystemButtonId.Restore:
						return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionRestoreButton);

					case SystemButtonId.Maximize:
						return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionMaximizeButton);

					case SystemButtonId.ContextHelp:
						return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionContextHelpButton);

					case SystemButtonId.RibbonDisplayOptions:
						return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionDisplayOptionsButton);
				}

				return StyleUtils.GetRole(this.ribbon.ToolbarsManager, StyleUtils.Role.RibbonCaptionCloseButton);
			}
		}

		/// <summary>
		/// Hover notifications are what trigger OnMouseHover, which shows the caption tooltip.
		/// </summary>
		protected override bool WantsMouseHoverNotification
		{
			get
			{
				return true;
			}
		}

		#region AccessibilityObject

		/// <summary>
		/// Class providing a UI automation provider for UIElements.
		/// </summary>
		public class RibbonCaptionButtonUIElementUiaProviderStub : UIElement.UIElementUIAProviderStub, IInvokeProvider
		{
			#region Constructor

			/// <summary>
			/// Wraps the caption button element. The id is read back from it through GetContext.
			/// </summary>
			internal RibbonCaptionButtonUIElementUiaProviderStub(UIElement ribbonCaptionButtonUIElement)
				: base(ribbonCaptionButtonUIElement)
			{
			}

			#endregion //Constructor

			#region LocalizedOverrides

			protected override string CreateAutomationId()
			{
				// Both the automation id and the default name are the button id's enum name.
				return Id.ToString();
			}

			#endregion //LocalizedOverrides

			#region FunctionalOverrides

			public override System.Windows.Automation.ControlType GetControlType()
			{
				return System.Windows.Automation.ControlType.Button;

			}

			protected internal override string GetDefaultName()
			{
				return this.Id.ToString();
			}

			/// <summary>
			/// Caption buttons can't take keyboard focus through automation.
			/// </summary>
			protected override bool GetIsKeyboardFocusable()
			{
				return false;
			}

			#endregion //FunctionalOverrides

			#region Interface Implementations

			#region IInvokeProvider Members

			/// <summary>
			/// An automation Invoke performs a click on the wrapped button element.
			/// </summary>
			void IInvokeProvider.Invoke()
			{
				ButtonUIElementBase caption = this.UIElement as ButtonUIElementBase;
				caption.PerformClick();
			}

			#endregion //IInvokeProvider Members

			#endregion //Interface Implementations

			#region Properties

			private SystemButtonId Id
			{
				get
				{
					// Asks the wrapped element for its SystemButtonId context and unboxes the
					// result.
					return (SystemButtonId)this.UIElement.GetContext(typeof(SystemButtonId));
				}
			}

			#endregion //Properties
		}

		#endregion AccessibilityObject
	}
}
