/*
 * Serves as the root element of the keytip form: it fills its children with the element of each
 * currently visible keytip and draws them. Disabled keytips are drawn into an offscreen bitmap
 * that is then drawn faded, and the transparent background leaves only the keytips visible.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Defines the <see cref="KeyTipForm.MainUIElement"/> for the <see cref="KeyTipForm"/> control.
	/// </summary>
	internal class KeyTipFormUIElement
		: ControlUIElementBase
	{
		private KeyTipForm form;
		private KeyTipManager keyTipManager;

		public KeyTipFormUIElement(KeyTipForm form, KeyTipManager keyTipManager)
			: base(form, form)
		{
			this.form = form;
			this.keyTipManager = keyTipManager;
		}

        protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            if ((AppearancePropFlags.BackColor & requestedProps) != 0)
            {
                // Clearing the flag before calling the base keeps it from resolving another back
                // color over the transparent one.
                requestedProps &= ~AppearancePropFlags.BackColor;
                appearance.BackColor = System.Drawing.Color.Transparent;
            }

            base.InitAppearance(ref appearance, ref requestedProps);
        }

		protected override void DrawChildElements(ref UIElementDrawParams drawParams)
		{
			Bitmap bitmap = null;
			Graphics graphics = null;
			Rectangle rect = this.Rect;

			try
			{
				// Enabled keytips draw straight onto the incoming graphics. Disabled ones all
				// share one bitmap the size of this element, created on the first disabled child
				// and drawn once after the loop.
				for( int i = 0; i < this.childElementsCollection.Count; i++ )
				{
					KeyTipUIElement child = this.childElementsCollection[i] as KeyTipUIElement;
					KeyTip keyTip = (child != null) ? child.KeyTip : null;

					if( keyTip != null && keyTip.Provider.IsEnabled == false )
					{
						if( bitmap == null )
						{
							bitmap = new Bitmap( rect.Width, rect.Height );
							graphics = Graphics.FromImage( bitmap );
						}

						UIElementDrawParams newDrawParams = new UIElementDrawParams(
							drawParams.Element,
							new DrawCache( graphics, child, drawParams.AlphaBlendMode, false ),
							rect,
							ref drawParams.AppearanceData,
							false,
							drawParams.UsesThemes,
							false );

						child.DrawElement( ref newDrawParams );
					}
					else
					{
						this.childElementsCollection[i].DrawElement( ref drawParams );
					}
				}

				if( bitmap != null )
				{
					ColorMatrix matrix = new ColorMatrix();
					// Matrix33 scales each pixel's alpha, so 0.5 turns an opaque alpha of 255 into
					// about 127, giving the faded disabled look.
					matrix.Matrix33 = 0.5f;

					ImageAttributes ia = new ImageAttributes();
					ia.SetColorMatrix( matrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap );

					drawParams.Graphics.DrawImage( bitmap, rect, 0, 0, rect.Width, rect.Height, GraphicsUnit.Pixel, ia );
				}
			}
			finally
			{
				// The finally block disposes the graphics and bitmap even if a child's draw
				// throws.
				if( graphics != null )
					graphics.Dispose();

				if( bitmap != null )
					bitmap.Dispose();
			}
		}

		protected override void PositionChildElements()
		{
			this.ChildElements.Clear();

			// SetForm parents the element to this form and resets its cached rectangle before it
			// is added.
			foreach (KeyTip keyTip in this.keyTipManager.CurrentKeyTips)
			{
				if (keyTip.IsVisible)
				{
					keyTip.UIElement.SetForm(this.form);
					this.ChildElements.Add(keyTip.UIElement);
				}
			}
		}
	}
}
