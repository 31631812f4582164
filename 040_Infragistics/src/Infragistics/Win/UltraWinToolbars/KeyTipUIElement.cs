using System.Drawing;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Represents the UIElement for a single <see cref="KeyTip"/>.
	/// </summary>
	internal class KeyTipUIElement
		: UIElement
	{
		private KeyTip keyTip;
		private KeyTipForm form;

		public KeyTipUIElement(KeyTip keyTip)
		{
			this.keyTip = keyTip;
		}

		/// <summary>
		/// Returns the <see cref="UIElementBorderStyle"/> used to draw the keytip.
		/// </summary>
		public override UIElementBorderStyle BorderStyle
		{
			get { return this.keyTip.BorderStyle; }
		}

		/// <summary>
		/// Overrides the <see cref="UIElement.Enabled"/> property to always return true since we explicitly handle the enabled/disabled state of the KeyTips (for office 2007 style ribbon).
		/// </summary>
		public override bool Enabled
		{
			get
			{
				// If layered windows are supported, we need to do a custom drawing operation which generates an apha channel. Therefore, we might
				// as well always return true, since it is not costly to draw when we do the custom drawing operation. Also, there is no way to apply
				// System.Drawing alpha blending to grayed out items, so we might as well.
				if (KeyTipForm.LayeredWindowsSupported)
					return true;

				return this.keyTip.Provider.IsEnabled;
			}
		}

        /// <summary>
        /// Keytip colours and alignment are resolved first, so base only fills in what they left
        /// requested.
        /// </summary>
        protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            KeyTip.ResolveKeyTipAppearance(ref appearance, ref requestedProps, this.keyTip.Provider.IsEnabled, this.keyTip.ToolbarsManager);

            base.InitAppearance(ref appearance, ref requestedProps);
        }

		/// <summary>
		/// Returns the client coordinates for the associated keytip.
		/// </summary>
		public override Rectangle Rect
		{
			// Valid only after SetForm; converts the keytip's screen rectangle into the form's
			// client coordinates.
			get { return this.form.RectangleToClient(this.keyTip.Rect); }
		}

		protected override void PositionChildElements()
		{
            // Rebuilt on every layout: one text element filling the area inside the border.
            this.ChildElements.Clear();

			TextUIElement textElement = new TextUIElement(this, this.keyTip.Value);
			textElement.Rect = this.RectInsideBorders;
			this.ChildElements.Add(textElement);
		}

		/// <summary>
		/// Returns the owning <see cref="KeyTip"/>.
		/// </summary>
		internal KeyTip KeyTip
		{
			get { return this.keyTip; }
		}

		/// <summary>
		/// Sets the owning form.
		/// </summary>
		/// <param name="form"></param>
		internal void SetForm(KeyTipForm form)
		{
			// The cached rect is reset after the form is assigned, so the next Rect read is
			// computed against this form. The children are dirtied so the text element is placed
			// again.
			base.SetParent(((IUltraControlElement)form).MainUIElement);

			this.form = form;

			this.keyTip.ResetCachedRect();
			this.DirtyChildElements();
		}
	}
}
