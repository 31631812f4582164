using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Represents a single keytip (in 2007 Ribbon style keyboard navigation).
	/// </summary>
	/// <seealso cref="KeyTipManager"/>
	[DebuggerDisplay("{ToString()}")]
	internal class KeyTip
		: IDisposable
	{
		/// <summary>
		/// The screen rectangle and border region are cached together and dropped by
		/// ResetCachedRect. The measured size is cached separately and survives a reset, so a reset
		/// re-places the tip without re-measuring its text.
		/// </summary>
		private KeyTipManager keyTipManager;
		private Rectangle rect;
		private Size size;
		private Region region;
		private IKeyTipProvider provider;
		private KeyTipUIElement uiElement;
		private string value;

		public KeyTip(KeyTipManager keyTipManager, IKeyTipProvider provider)
		{
			this.keyTipManager = keyTipManager;
			this.provider = provider;
		}

		/// <summary>
		/// Returns a string that represents the current object.
		/// </summary>
		/// <returns>A string that represents the current object.</returns>
		public override string ToString()
		{
			return String.Format("Value = {0}, Provider = {1}, Visible = {2}",
				this.value,
				this.provider.Caption,
				this.IsVisible);
		}

		/// <summary>
		/// Releases any native resource associated with the instance.
		/// </summary>
		public void Dispose()
		{
			// Fields are nulled after disposal, so calling Dispose again does nothing.
			if (this.region != null)
			{
				this.region.Dispose();
				this.region = null;
			}

			if (this.uiElement != null)
			{
				this.uiElement.Dispose();
				this.uiElement = null;
			}
		}

		/// <summary>
		/// Resets the cached keytip rectangle and region so the size and/or position will be recalculated.
		/// </summary>
		internal void ResetCachedRect()
		{
			// Only the position is recalculated on the next Rect read; size keeps its earlier
			// measurement.
			this.rect = Rectangle.Empty;

			if (this.region != null)
			{
				this.region.Dispose();
				this.region = null;
			}
		}

		/// <summary>
		/// Returns the displayed height of a keytip.
		/// </summary>
		/// <param name="toolbarsManager"></param>
		/// <returns></returns>
		internal static int GetKeyTipHeight(UltraToolbarsManager toolbarsManager)
		{
			AppearanceData appData = new AppearanceData();
			AppearancePropFlags flags = AppearancePropFlags.FontData;

			KeyTip.ResolveKeyTipAppearance(ref appData, ref flags, false, toolbarsManager);

			// "Wy" spans both ascender and descender, so the height covers any caption; the extra
			// 2 pixels leave one pixel above and one below.
			Size size = toolbarsManager.MeasureString(ref appData, null, "Wy");

			return size.Height + 2;
		}

		/// <summary>
		/// location is the anchor point and alignment picks which point of the tip sits on it. For
		/// example, TopCenter at (100,50) with a 20x16 size gives a tip at (90,50). Odd widths
		/// halve toward zero, so a width of 21 shifts by 10.
		/// </summary>
		private static Rectangle GetRect(Point location, Size size, ContentAlignment alignment)
		{
			Point pt = new Point();

			// Calculate the X position of the rectangle
			switch (alignment)
			{
				case ContentAlignment.TopLeft:
				case ContentAlignment.MiddleLeft:
				case ContentAlignment.BottomLeft:
				// Any other alignment value is treated as left.
				default:
					pt.X = location.X;
					break;
				case ContentAlignment.TopCenter:
				case ContentAlignment.MiddleCenter:
				case ContentAlignment.BottomCenter:
					pt.X = location.X - size.Width / 2;
					break;
				case ContentAlignment.TopRight:
				case ContentAlignment.MiddleRight:
				case ContentAlignment.BottomRight:
					pt.X = location.X - size.Width;
					break;
			}

			// Calculate the Y position of the rectangle
			switch (alignment)
			{
				case ContentAlignment.TopLeft:
				case ContentAlignment.TopCenter:
				case ContentAlignment.TopRight:
				// Any other alignment value is treated as top.
				default:
					pt.Y = location.Y;
					break;
				case ContentAlignment.MiddleLeft:
				case ContentAlignment.MiddleCenter:
				case ContentAlignment.MiddleRight:
					pt.Y = location.Y - size.Height / 2;
					break;
				case ContentAlignment.BottomLeft:
				case ContentAlignment.BottomCenter:
				case ContentAlignment.BottomRight:
					pt.Y = location.Y - size.Height;
					break;
			}

			return PositionKeyTipWithinScreen(pt, size);
		}

		/// <summary>
		/// Clamps horizontally only; the Y position is returned unchanged. A rect at X=1910 that is
		/// 20 wide, on a screen ending at 1920, moves to X=1900. The right edge is tested first, so
		/// a tip wider than the screen is aligned to the right edge.
		/// </summary>
		internal static Rectangle PositionKeyTipWithinScreen(Point rectLocation, Size size)
		{
			Rectangle rect = new Rectangle(rectLocation, size);
			// The screen is chosen from the unclamped rectangle.
			Screen screen = Utilities.ScreenFromRectangle(rect);

			int leftBounds = screen.Bounds.Left;
			int rightBounds = screen.Bounds.Right;

			rectLocation.X =
				rect.Right > rightBounds ?
					rightBounds - rect.Width :
				rect.Left < leftBounds ?
					leftBounds :
					rectLocation.X;

			return new Rectangle(rectLocation, size);
		}

		/// <summary>
		/// Each property is set only if it is still requested, and its flag is then cleared. A
		/// later base.InitAppearance therefore cannot overwrite it.
		/// </summary>
		internal static void ResolveKeyTipAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps, bool isEnabled, UltraToolbarsManager toolbarsManager)
		{
			if ((AppearancePropFlags.TextHAlign & requestedProps) != 0)
			{
				requestedProps &= ~AppearancePropFlags.TextHAlign;

                if (toolbarsManager.StyleResolved == ToolbarStyle.Office2013)
                    appearance.TextHAlign = HAlign.Center;
                else
				    appearance.TextHAlign = HAlign.Left;
			}

			if ((AppearancePropFlags.TextTrimming & requestedProps) != 0)
			{
				requestedProps &= ~AppearancePropFlags.TextTrimming;
				appearance.TextTrimming = TextTrimming.None;
			}

			if ((AppearancePropFlags.TextVAlign & requestedProps) != 0)
			{
				requestedProps &= ~AppearancePropFlags.TextVAlign;
                appearance.TextVAlign = VAlign.Middle;
			}

			// now resolve the specific colors needed
			if (toolbarsManager.MSColors == null)
			{
				if ((AppearancePropFlags.BackColor & requestedProps) != 0)
				{
					requestedProps &= ~AppearancePropFlags.BackColor;
					appearance.BackColor = SystemColors.Info;
				}

				if ((AppearancePropFlags.BorderColor & requestedProps) != 0)
				{
					requestedProps &= ~AppearancePropFlags.BorderColor;
					appearance.BorderColor = SystemColors.InfoText;
				}

				if ((AppearancePropFlags.ForeColor & requestedProps) != 0)
				{
					requestedProps &= ~AppearancePropFlags.ForeColor;
					appearance.ForeColor = SystemColors.InfoText;
				}
			}
			else
			{
                // The Office2013 branch sets no border colour and no gradient, so those come from
                // later resolution. Its border style is None anyway.
                if (toolbarsManager.StyleResolved == ToolbarStyle.Office2013)
                {
                    if ((AppearancePropFlags.BackColor & requestedProps) != 0)
                    {
                        requestedProps &= ~AppearancePropFlags.BackColor;
                        appearance.BackColor = Office2013ColorTable.Colors.KeyTipBackColor;
                    }

                    if ((AppearancePropFlags.ForeColor & requestedProps) != 0)
                    {
                        requestedProps &= ~AppearancePropFlags.ForeColor;
                        appearance.ForeColor = Office2013ColorTable.Colors.KeyTipForeColor;
                    }


                }
                else
                {
				    if ((AppearancePropFlags.BackColor & requestedProps) != 0)
				    {
					    requestedProps &= ~AppearancePropFlags.BackColor;
					    appearance.BackColor = toolbarsManager.MSColors.ToolTipGradientLight;
				    }

				    if ((AppearancePropFlags.BackColor2 & requestedProps) != 0)
				    {
					    requestedProps &= ~AppearancePropFlags.BackColor2;
					    appearance.BackColor2 = toolbarsManager.MSColors.ToolTipGradientDark;
				    }

				    if ((AppearancePropFlags.BackGradientStyle & requestedProps) != 0)
				    {
					    requestedProps &= ~AppearancePropFlags.BackGradientStyle;
					    appearance.BackGradientStyle = GradientStyle.Vertical;
				    }

				    if ((AppearancePropFlags.BorderColor & requestedProps) != 0)
				    {
					    requestedProps &= ~AppearancePropFlags.BorderColor;
					    appearance.BorderColor = toolbarsManager.MSColors.ToolTipBorder;
				    }

				    if ((AppearancePropFlags.ForeColor & requestedProps) != 0)
				    {
					    requestedProps &= ~AppearancePropFlags.ForeColor;
					    appearance.ForeColor = toolbarsManager.MSColors.ToolTipForecolor;
                    }
				}
			}
		}

		/// <summary>
		/// This choice affects both the measured size (border widths) and the clipping region.
		/// </summary>
		internal UIElementBorderStyle BorderStyle
		{
			get
			{
                var style = keyTipManager.ToolbarsManager.StyleResolved;
                if (style == ToolbarStyle.Office2013)
                    return UIElementBorderStyle.None;
                else
				    return UIElementBorderStyle.Rounded1;
			}
		}

		/// <summary>
		/// Returns true if the keytip should be visible.
		/// </summary>
		/// <seealso cref="IKeyTipProvider.IsVisible"/>
		public bool IsVisible
		{
			get
			{
				// if the provider is not visible, then we should not be visible either
				if (!this.provider.IsVisible)
					return false;

				// the value is null when one is being generated, in which case we should not be visible
				if (this.value == null)
					return false;

				// if our value does not start with the current value of the key tip manager,
				// then it should not be visible. this includes the case when the current value
				// of the key tip manager is blank, in which case only the zero-length keytip
				// should be visible
				if (!this.value.StartsWith(this.keyTipManager.CurrentKeyTipValue))
					return false;

				// get the visible rectangle of our owning control
				Control control = this.provider.OwningControl;

				// The parent chain is checked only when a handle exists; otherwise the tip counts
				// as visible. Reading Rect here may trigger measuring.
				if (control != null && control.IsHandleCreated)
				{
					while (control != null)
					{
						// Partial overlap with every ancestor's client area is enough; the tip is
						// hidden only if it misses one entirely.
						Rectangle controlRect = control.RectangleToScreen(control.ClientRectangle);

						// if the keytip doesn't fit inside this rectangle, return false
						if (!controlRect.IntersectsWith(this.Rect))
							return false;

						control = Utilities.GetParent(control);
					}
				}

				return true;
			}
		}

		/// <summary>
		/// Returns the related keytip provider.
		/// </summary>
		public IKeyTipProvider Provider
		{
			get { return this.provider; }
		}

		/// <summary>
		/// Gets the calculated screen rectangle for the key tip.
		/// </summary>
		public Rectangle Rect
		{
			get 
			{
				if (this.rect.IsEmpty)
				{
					// get the size, if neccessary
					if (this.size.IsEmpty)
					{
						AppearanceData appData = new AppearanceData();
						AppearancePropFlags flags = AppearancePropFlags.FontData;

						// this call is crucial, it resolves the font associated with
						// the keytip. if it isn't resolved first, MeasureString may
						// use the default font
						KeyTip.ResolveKeyTipAppearance(ref appData, ref flags, this.Provider.IsEnabled, this.ToolbarsManager);

						// calculate the size
						this.size = this.ToolbarsManager.MeasureString(ref appData, null, this.Value);

						// do the calcs to ensure the keys are roughly square
						this.size.Width = Math.Max(this.size.Width, this.ToolbarsManager.MeasureString(ref appData, null, "O").Width);

						// Borders are added after measuring so the whole measured text size stays
						// inside them.
						UIElementBorderWidths borderWidths = DrawUtility.CalculateBorderWidths(this.BorderStyle, Border3DSide.All);

						// account for the borders
						this.size.Width += borderWidths.Left + borderWidths.Right;
						this.size.Height += borderWidths.Top + borderWidths.Bottom;
					}

					// derive the basic rectangle
					this.rect = KeyTip.GetRect(this.Provider.Location, this.size, this.Provider.Alignment);
				}

				return this.rect;
			}
		}

		/// <summary>
		/// Returns the region associated with the rounded border.
		/// </summary>
		public Region Region
		{
			// The region belongs to this keytip and is disposed by ResetCachedRect or Dispose.
			// Callers that keep or modify it must clone it first.
			get { return this.region ?? (this.region = DrawUtility.CreateBorderRegion(this.Rect, this.BorderStyle)); }
		}

		/// <summary>
		/// Returns the toolbars manager.
		/// </summary>
		public UltraToolbarsManager ToolbarsManager
		{
			get { return this.keyTipManager.ToolbarsManager; }
		}

		/// <summary>
		/// Returns the ui element associated with the key tip.
		/// </summary>
		public KeyTipUIElement UIElement
		{
			// Created on first use and disposed in Dispose.
			get { return this.uiElement ?? (this.uiElement = new KeyTipUIElement(this)); }
		}

		/// <summary>
		/// Gets or sets the current value being represented by the keytip.
		/// </summary>
		public string Value
		{
			get { return this.value; }
			set
			{
				// The stored value is always upper-cased with the current culture. A new value
				// that differs only in case leaves it unchanged. A changed value drops the cached
				// size and rectangle, so the tip is measured again for its new text.
				if (String.Compare(this.value, value, true, System.Globalization.CultureInfo.CurrentCulture) != 0)
				{
					this.value = value.ToUpper(System.Globalization.CultureInfo.CurrentCulture);
					this.size = Size.Empty;
					this.ResetCachedRect();
				}
			}
		}
	}
}
