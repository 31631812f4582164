using System;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Infragistics.Shared;

#pragma warning disable 0436 // Un-Friend Attribute


namespace Infragistics.Win.UltraWinListView
{
	/// <summary>
	/// The UI Element that draws the Image Area of the Control in Iconic Views.
	/// </summary>
	[ ComVisible( true ) ]
	public class UltraListViewIconicImageAreaUIElement : UltraListViewItemConstituentUIElementBase
	{
		#region Constructor

		// Pass in the image directly.
		//
		public UltraListViewIconicImageAreaUIElement( UltraListViewItemUIElement parent, Image image ) : base( parent )
		{
			// The image is stored before the base initialization so that later layout passes see
			// it.
			this.Initialize( image );
		}

		#endregion // Constructor
	
		#region Initialize
        
		private Image image;
		
		/// <summary>
		/// Initializes the element with the image to display.
		/// </summary>
		/// <param name="image">The image to display.</param>
		public void Initialize( Image image )
		{
			// The image may be null; layout then treats its size as empty and still creates the
			// image element.
			this.image = image;
			base.Initialize( null );
		}
		#endregion // Initialize	

		#region PositionChildElements

		/// <summary>
		/// Invoked when the child elements should be positioned.
		/// </summary>
		protected override void PositionChildElements()
		{
			UltraListView listView = this.ListView;

			Rectangle rectInsideBorders = this.RectInsideBorders;

			UltraListViewItemSettings settings = listView.ItemSettings;
			ItemSettingsResolved settingsResolved = settings.SettingsResolved;

			Size imageSize = settingsResolved.ImageSize;

			UIElementsCollection oldElements = this.ChildElements;
			// Clearing the collection lets existing child elements be reused through extraction
			// while only the ones added back survive this pass.
			this.childElementsCollection = null;

			// extract the image element
			UltraListViewImageUIElement imageElement = UIElement.ExtractExistingElement( oldElements, typeof( UltraListViewImageUIElement ), true ) as UltraListViewImageUIElement;

			// When the image's size differs from the resolved image size, the image element is
			// told to scale it, so a null image with a non-empty image size is also marked as
			// scaled.
			Size size = this.image == null ? Size.Empty : this.image.Size;

			if ( imageElement == null )
                imageElement = new UltraListViewImageUIElement( this, image, size != imageSize );
			else
                imageElement.Initialize( this.image, size != imageSize );

			bool isThumbnailsView = null != listView && UltraListViewStyle.Thumbnails == listView.View;

			// Take into consideration the item's selected border width when in thumbnail view.
			//
			Rectangle imageArea = rectInsideBorders;
			// Thumbnails shrink the image area by the selected border width on every side so the
			// thick selection border never overlaps the image; other views shrink by one pixel.
			imageArea.Inflate( isThumbnailsView ? -ItemMetrics.borderWidthThumbnailsSelected : -1, 
				isThumbnailsView ? -ItemMetrics.borderWidthThumbnailsSelected : -1 );
			Rectangle imageRect = imageArea;
			// The image rect always takes the resolved image size, not the image's own size, and
			// is then aligned inside the image area.
			imageRect.Size = imageSize;

			AppearanceData appearance = new AppearanceData( );

			AppearancePropFlags requestedProps = AppearancePropFlags.ImageHAlign
				| AppearancePropFlags.ImageVAlign;

			// Only the image alignment is resolved here; other appearance properties are left to
			// the normal element resolution.
			settingsResolved.AppearanceManager.ResolveItemAppearance( this.Item, ref appearance, ref requestedProps );

			// position the image rect within the image area
			UltraListViewItemUIElement.AdjustRectHorizontal( imageArea, ref imageRect, appearance.ImageHAlign );
			UltraListViewItemUIElement.AdjustRectVertical( imageArea, ref imageRect, appearance.ImageVAlign );

			imageElement.Rect = imageRect;
			
			// add back to the collection
			this.ChildElements.Add( imageElement );
		}

		#endregion // PositionChildElements

		#region DrawBackColor
		/// <summary>
		/// Draws the backcolor of the element.
		/// </summary>
		/// <param name="drawParams"></param>
		protected override void DrawBackColor(ref Infragistics.Win.UIElementDrawParams drawParams)
		{
			UltraListView listView = this.ListView;
			UltraListViewItem item = this.Item;
			UltraListViewItemSettings itemSettings = listView.ItemSettings;
			ItemSettingsResolved settings = itemSettings.SettingsResolved;

			// in icon view types we'll do some special drawing
			if ( listView.View == UltraListViewStyle.Icons &&
				listView.ViewSettingsIcons.TextAreaAlignment == TextAreaAlignment.None )
			{
				// Icons view with no text area draws a filled background only for selected items;
				// unselected items paint nothing, not even the base back color.
				bool isSelected = item.ShouldDrawSelected;

				if ( !isSelected )
					return;

				// Use the thumbnails' image area border color so that the icon image area
				// is drawn consistently with the thumbnails' image area.
				//
				drawParams.AppearanceData.BackColor = settings.AppearanceManager.GetImageAreaBorderColorThumbnail( item, isSelected );

				// The rectangle is one pixel wider and two pixels taller than the element, so the
				// fill reaches past its right and bottom edges.
				Rectangle rc = new Rectangle(
					this.Rect.X,
					this.Rect.Y,
					this.Rect.Width + 1,
					this.Rect.Height + 2 );

				drawParams.DrawBackColor(ref drawParams.AppearanceData, rc, rc, true);

				return;
			}
			
			base.DrawBackColor( ref drawParams );
		}
		#endregion //DrawBackColor

		#region DrawBorders

        /// <summary>
        /// Draws the borders of the UltraListViewIconicImageAreaUIElement.
        /// </summary>
        /// <param name="drawParams">UIElementDrawParams structure containing information about what and how to draw.</param>
        protected override void DrawBorders( ref Infragistics.Win.UIElementDrawParams drawParams )
		{
			UltraListView listView = this.ListView;
			UltraListViewItem item = this.Item;
			UltraListViewItemSettings itemSettings = listView.ItemSettings;
			ItemSettingsResolved settings = itemSettings.SettingsResolved;

			if ( listView.View == UltraListViewStyle.Thumbnails )
			{
				// Only thumbnails view draws its own borders; every other view falls through to
				// the base drawing.
				bool isSelected = item.ShouldDrawSelected;

				Color borderColor = settings.AppearanceManager.GetImageAreaBorderColorThumbnail( item, isSelected );

				Rectangle borderRect = this.Rect;
				Rectangle clipRect = this.ClipRect;

				// if the thumbnail item is selected, draw thick borders 
				if ( isSelected )
				{
					// Each pass draws a one-pixel border and then shrinks the rectangle, so a
					// width of 3 gives three nested rings.
					for ( int i = 0; i < ItemMetrics.borderWidthThumbnailsSelected; i ++ )
					{
						drawParams.DrawBorders( UIElementBorderStyle.Solid, 
							System.Windows.Forms.Border3DSide.All, borderColor, borderRect, borderRect );

						borderRect.Inflate( -1, -1 );
					}
				}
				else
					drawParams.DrawBorders( UIElementBorderStyle.Solid, System.Windows.Forms.Border3DSide.All, borderColor, borderRect, clipRect );			

		
				return;
			}

			base.DrawBorders( ref drawParams );
		}
		#endregion // DrawBorders

		#region BorderStyle

		/// <summary>
		/// Returns the border style used by the element.
		/// </summary>
		public override UIElementBorderStyle BorderStyle
		{
			get
			{
				// This must agree with DrawBorders, which only draws custom borders in thumbnails
				// view.
				return ListView.View == UltraListViewStyle.Thumbnails
					? UIElementBorderStyle.Solid
					: UIElementBorderStyle.None;				
			}
		}

		#endregion // BorderStyle
	}
}
