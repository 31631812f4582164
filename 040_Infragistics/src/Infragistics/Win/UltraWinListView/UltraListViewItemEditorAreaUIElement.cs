using System;
using System.Drawing;
using System.Collections.Generic;

namespace Infragistics.Win.UltraWinListView
{
	/// <summary>
	/// This element is responsible for drawing the area where the entire editor portion of a subitem or main item.
	/// Note that in details views, the transparent editor area will essentially expand to the full width of the item,
	/// removing the need to draw the selection around the subitems. In details view types, we always position the
	/// text area to an edge of this element and the image takes up whatever space is left once the text area
	/// is subtracted (i.e. the text never resizes as items are resized).
	/// </summary>
	[ System.Runtime.InteropServices.ComVisible(true) ]
	public class UltraListViewItemEditorAreaUIElement : UltraListViewItemConstituentUIElementBase
	{
		#region Constructor

		/// <summary>
		/// Initializes a new <see cref="UltraListViewItemEditorAreaUIElement"/>.
		/// </summary>
		/// <param name="parent">The item parent</param>
		public UltraListViewItemEditorAreaUIElement( UltraListViewItemUIElement parent ) : base( parent )
		{
		}
		#endregion // Constructor

		#region SelectableItem

		/// <summary>
		/// Returns the model item that the element represents.
		/// </summary>
		public override Infragistics.Shared.ISelectableItem SelectableItem
		{
			get 
			{ 
				UltraListView listView = this.ListView;
                // With full-row select, clicks on this area select the item itself; otherwise they
                // start a lasso, or select nothing when lasso selection is off.
                if (listView.ItemSettingsResolved.FullRowSelect)
					return this.Item;

				return this.ListView.LassoSelectEnabled ? listView.LassoSelectionManager : null;
			}
		}
		#endregion // SelectableItem

		#region ShouldDrawImageBackground
		/// <summary>
		/// Indicates if the image background should be drawn.
		/// </summary>
		protected internal override bool ShouldDrawImageBackground
		{
			get{ return false; }
		}
		#endregion //ShouldDrawImageBackground

		#region DrawBackColor

		/// <summary>
		/// Allows the element to draw its back color
		/// </summary>
		/// <param name="drawParams">Parameters controlling the drawing operation</param>
		protected override void DrawBackColor(ref Infragistics.Win.UIElementDrawParams drawParams)
		{
			// see if the item has any state - i.e. selected or hottrack
			ItemStates state = this.Item.GetItemState( true );
			
			// if the item has any states such as selected or hottracked,
			// draw the color
			if ( state != ItemStates.None && this.ListView.ItemSettingsResolved.FullRowSelect )
			{
				base.DrawBackColor( ref drawParams );
			}
		}
		#endregion //DrawBackColor

        #region InitAppearance

        /// <summary>
        /// Initializes the appearance.
        /// </summary>
        /// <param name="appearance">AppearanceData structure that should be updated with the resolved appearance.</param>
        /// <param name="requestedProps">Specifies the properties that you want resolved. The method removes the resolved props from this variable so that you can pass it around to various objects and have it updated as different appearances are resolved.</param>
        protected override void InitAppearance(ref Infragistics.Win.AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            // Remove the backimage properties since we don't draw the image background so the 
            // base AppearanceManager.ResolveAppearance can resolve the backimage.
            //
            requestedProps &= (AppearancePropFlags)(-65011721L);

            UltraListViewItem item = this.Item;
            // The state includes hot tracking, so hovering alone can change which background is
            // resolved.
            ItemStates state = item.GetItemState(true);

            if (state != ItemStates.None)
            {
                // Only grab the properties we we'll be using.
                //
                AppearancePropFlags props = UltraListViewItemAppearanceManager.BackgroundProperties | UltraListViewItemAppearanceManager.ImageBackgroundProperties;
                // With a state present, only the background and image-background properties are
                // resolved here; the rest remain requested for later resolution.
                requestedProps &= props;

                this.ListView.ItemSettingsResolved.AppearanceManager.ResolveItemAppearanceHelper(item, ref appearance, ref requestedProps, state, ItemAppearanceResolutionContext.TextArea);
            }
            else
                UltraListViewItemAppearanceManager.MakeBackColorTransparent(ref appearance, ref requestedProps);
        }
        #endregion //InitAppearance

		#region PositionChildElements

		/// <summary>
		/// Invoked when the child elements should be positioned.
		/// </summary>
		protected override void PositionChildElements()
		{
			UIElementsCollection oldElements = this.ChildElements;
			this.childElementsCollection = null;


			UltraListView listView = this.ListView;
			UltraListViewStyle view = listView.View;
			UltraListViewItem item = this.Item;

			UltraListViewItemSettings settings = listView.ItemSettings;
			ItemSettingsResolved settingsResolved = settings.SettingsResolved;

			VisibleColumnsCollection columns = listView.VisibleColumns;

			// List view lays out only the first column, while other views lay out every visible
			// column.
			int count = view == UltraListViewStyle.List ? 1 : columns.Count;
			
			Rectangle rectInsideBorders = this.RectInsideBorders;

			Rectangle cellRect = rectInsideBorders;

			Point scrollPosition = listView.ScrollManager.ScrollPosition;

			// store the control element's clip rect so that we can do some quick 
			// culling when positioning the elements
			Rectangle controlClipRect = this.ControlElement.RectInsideBorders;

			// we're only doing scrolling horizonally so it only applies
			// to details view
			bool columnBased = view == UltraListViewStyle.Details;

			UltraListViewListSettingsBase listSettings = listView.ViewSettings as UltraListViewListSettingsBase;
			bool useCheckBox = listSettings != null && listSettings.CheckBoxStyle != CheckBoxStyle.None;

			bool isInEditMode = item.IsInEditMode;

			// In list view full row selection mode, don't use the column widths for positioning
			// the editors. Just use the ClientArea for each item. 
			//
			bool fullRowSelection = UltraListViewStyle.List == view && settingsResolved.FullRowSelect;	

			int width = 0;
            // The widths list is indexed by the same position as the visible columns, so both must
            // have the same order and count.
            List<int> widths = columns.ColumnWidths;

			// loop through the columns and create the appropriate ui element
			// for each cell in the item row
			for ( int i = 0; i < count; i++ )
			{
				UltraListViewColumnBase column = columns[i];

				// get the width of the column 
				int columnWidth = fullRowSelection ? rectInsideBorders.Width : widths[i];

				// The running total counts the full column width, before the checkbox and image
				// are taken off, so scroll culling uses column edges.
				width += columnWidth;

				// if we're showing the checkboxes then reduce the width of the 
				// first column by the checkbox area
				if ( useCheckBox && i == 0 )
				{
                    Size checkBoxGlyphSize = UIElementDrawParams.GetGlyphSize(GlyphType.CheckBox, this);
                    checkBoxGlyphSize = listView.AdjustForTouchMode(checkBoxGlyphSize);
					// The checkbox takes its glyph width plus padding on both sides out of the
					// first cell only; a glyph 13 wide with padding 2 removes 17.
					columnWidth -= checkBoxGlyphSize.Width + ( ItemMetrics.checkBoxPadding.Width * 2 );
				}

				if ( columnBased )
				{
					// skip the cells that are scrolled out of view on the left
					if ( width < scrollPosition.X )
					{
						// A column whose right edge is left of the scroll position is skipped but
						// still advances the cell, keeping later cells aligned.
						cellRect.X += columnWidth;
						continue;
					}
				}

				bool isMainColumn = column.SettingsResolved.IsMainColumn;

				// get the editor and its owner from the settings resolved object. For the
				// SubItem, the owner is the SubItem column's editor owner
				//
				EmbeddableUIElementBase ueEditor = null;
				UltraListViewSubItemColumn subItemColumn;
				
				EmbeddableEditorBase editor;
				EmbeddableEditorOwnerBase owner;

				bool isEditable;

				if ( !isMainColumn )
				{
					subItemColumn = column as UltraListViewSubItemColumn;
					editor = column.SettingsResolved.Editor;
					// Non-main columns are expected to be subitem columns; any other column type
					// makes the owner lookup throw a null reference.
					owner = subItemColumn.EditorOwner;
					isEditable = false;

					// extract the editor ui element, if any
					ueEditor = (EmbeddableUIElementBase)UIElement.ExtractExistingElement(
						oldElements, 
						editor.GetEmbeddableElementType(), 
						true );

					// Subitem editors are never editable here, so subitem cells only display their
					// values.
					ueEditor = editor.GetEmbeddableElement( 
						this, 
						owner, 
						item, 
						isEditable, 
						isEditable, 
						false, 
						ueEditor );

				}

				
				// handle the image
				Size itemImageSize = settingsResolved.ImageSize;
				if ( !itemImageSize.IsEmpty )
				{
					Image itemImage = null;
					HAlign hAlign = HAlign.Left;
					VAlign vAlign = VAlign.Middle;

					// only the main item provides an image
					if ( isMainColumn && this.GetImageData( out itemImage, out hAlign, out vAlign ) )
					{
						// reduce the width of the item by the align amount
						if ( view == UltraListViewStyle.Details && settingsResolved.FullRowSelect )
							columnWidth -= hAlign != HAlign.Left ? 0 : itemImageSize.Width;
						else
							columnWidth -= hAlign != HAlign.Center ? itemImageSize.Width : 0;
						
						// extract the element, if any
						UltraListViewImageUIElement imageElement = UIElement.ExtractExistingElement( oldElements, typeof( UltraListViewImageUIElement ), true ) as UltraListViewImageUIElement;
						if ( imageElement == null )
                            imageElement = new UltraListViewImageUIElement(this, itemImage, itemImage.Size != itemImageSize);
						else
                            imageElement.Initialize(itemImage, itemImage.Size != itemImageSize);

						// create a rect for the image
						Rectangle imageRect = cellRect;
						imageRect.Size = itemImageSize;

						// position it within the cell
						UltraListViewItemUIElement.AdjustRectHorizontal( cellRect, ref imageRect, hAlign );
						UltraListViewItemUIElement.AdjustRectVertical( cellRect, ref imageRect, vAlign );

						// bump over to account for the image area
						if ( hAlign == HAlign.Left )
						{
							 // Only a left-aligned image pushes the text to its right; for other
							 // alignments the cell's X is unchanged.
							 cellRect.X += itemImageSize.Width;
						}

						// clip the image if neccessary
						if ( itemImage.Size != itemImageSize )
							imageElement.Scaled = true;

						imageElement.Rect = imageRect;

						// add back to the collection
						this.ChildElements.Add( imageElement );
					}
				}

				// adjust the width down to what we'll be using
				cellRect.Width = columnWidth;

				// determine the width we'd like based on the containing 
				// item or sub item
				int imagePadWidth = cellRect.Width;
				// When not editing, the main item's text area shrinks to its measured text width,
				// but never grows past the column.
				int adjustWidth = isMainColumn && !isInEditMode ? item.TextSizeList.Width : columnWidth;
				
				cellRect.Width = Math.Min( cellRect.Width, adjustWidth );

				if ( isMainColumn )
				{
					UltraListViewMainItemTextAreaUIElement textAreaElement = UIElement.ExtractExistingElement( oldElements, typeof( UltraListViewMainItemTextAreaUIElement ), true ) as UltraListViewMainItemTextAreaUIElement;

					if ( null == textAreaElement )
						textAreaElement = new UltraListViewMainItemTextAreaUIElement( this );
					else
						textAreaElement.Initialize( null );

					// Honor the text hAlign setting when positioning the text area.
					//
					// -----------------------------------------------------------------------------------
					Rectangle textAreaRect = cellRect;
					// The text is aligned across the full cell width kept before shrinking, so
					// centered or right-aligned text moves within the column.
					textAreaRect.Width = imagePadWidth;

					Rectangle newTextAreaRect = cellRect;
					AppearanceData appData = new AppearanceData( );
					AppearancePropFlags flags = AppearancePropFlags.TextHAlign;
					settingsResolved.AppearanceManager.ResolveItemAppearanceHelper( item, ref appData, ref flags, 
						item.GetItemState( true ), ItemAppearanceResolutionContext.TextArea );
					UltraListViewItemUIElement.AdjustRectHorizontal( textAreaRect, ref newTextAreaRect, appData.TextHAlign );

					textAreaElement.Rect = newTextAreaRect;
					
					// add back to the collection
					this.ChildElements.Add( textAreaElement );
					// -----------------------------------------------------------------------------------
				}
				else
				{
					// ueEditor is only assigned for non-main columns, which are the only ones that
					// reach this branch.
					ueEditor.Rect = cellRect;

					// add back to the collection
					this.ChildElements.Add( ueEditor );
				}

				// bump across to the next column
				cellRect.X += columnWidth;

				// if we're past the width of the control then stop adding columns
				if ( cellRect.X > controlClipRect.Right )
					break;
			}// end for
		}

		#endregion // PositionChildElements

        #region DrawsFocusRect

        /// <summary>
        /// Returns true if the element provides its own focus rect.
        /// </summary>
        protected override bool DrawsFocusRect
        {
            get
            {
                UltraListView listView = this.ListView;
                UltraListViewItem item = this.Item;
                if (item.IsActive && !item.IsInEditMode)
                {
                    // With full-row select this area draws the focus rect for the active item;
                    // otherwise the main text area does.
                    return listView.ItemSettingsResolved.FullRowSelect;
                }

                return false;
            }
        }
        #endregion //DrawsFocusRect

        #region OnMouseHover

		/// <summary>
		/// Invoked when the mouse is hovering over the element.
		/// </summary>
		protected internal override void OnMouseHover()
		{
			base.OnMouseHover();
			
			UltraListView listView = this.ListView;
	
			if ( listView == null )
				return;

			// Tooltips over embedded editors are shown only in non-iconic views.
			if ( !listView.IsViewIconic )
			{
				// see if the mouse is over an embeddable element
				Point pt = listView.PointToClient( System.Windows.Forms.Control.MousePosition );
				UIElement child = this.ElementFromPoint( pt );
				EmbeddableUIElementBase eue = null;
				
				// Walks up from the element under the mouse to the nearest embeddable element, if
				// there is one.
				while( child != null )
				{
					eue = child as EmbeddableUIElementBase;
				
					if ( eue != null )
						break;

					child = child.Parent;
				}
				
				if ( eue != null )
				{
					// automatic item tips are shown below the cursor, all others at the element
					bool showBelowCursor = eue.Owner is ItemEditorOwner && listView.ItemSettings.TipStyle == ItemTipStyle.Automatic;

					Point position = showBelowCursor
						? new Point( System.Windows.Forms.Control.MousePosition.X,
							System.Windows.Forms.Control.MousePosition.Y + System.Windows.Forms.SystemInformation.CursorSize.Height )
						: listView.PointToScreen( eue.Rect.Location );

					string text = listView.TooltipManager.GetToolTipText( eue );

					SubItemEditorOwner subItemOwner = eue.Owner as SubItemEditorOwner;
					// The column is set only for subitem editors; main item tips pass null.
					UltraListViewSubItemColumn column = subItemOwner == null ? null : subItemOwner.Column;

					listView.TooltipManager.ShowToolTip( text, position, this.Item, column );
				}
			}
		}
		#endregion // OnMouseHover

        #region WantsMouseHoverNotification

		/// <summary>
		/// Determines if the element wants to be notified when the mouse hovers over it.
		/// </summary>
		protected override bool WantsMouseHoverNotification
		{
			get
			{
				return true;
			}
		}

        #endregion //WantsMouseHoverNotification
        
		#region Private Methods

		/// <summary>
		/// Returns the information necessary to draw the image for the item
		/// </summary>
		/// <param name="image">The image (may be null)</param>
		/// <param name="hAlign">The horizontal alignment to use while positioning the image</param>
		/// <param name="vAlign">The vertical alignment to use while positioning the image</param>
		/// <returns>True if there is an image to draw</returns>
		private bool GetImageData( out Image image, out HAlign hAlign, out VAlign vAlign )
		{
			AppearanceData appearance = new AppearanceData();

			AppearancePropFlags requestedProps = AppearancePropFlags.ImageHAlign
				| AppearancePropFlags.ImageVAlign | AppearancePropFlags.Image;

			// resolve the item's appearance
			//
			UltraListViewItem item = this.Item;
			// Image data ignores hot tracking so that hovering never swaps the image.
			ItemStates states = item.GetItemState( false );

			this.ListView.ItemSettingsResolved.AppearanceManager.ResolveItemAppearanceHelper( this.Item, ref appearance, ref requestedProps, states, ItemAppearanceResolutionContext.Image );
				
			// extract anything we need
			image = appearance.GetImage( this.ListView.ViewSettings.ImageList );
			hAlign = appearance.ImageHAlign;
			vAlign = appearance.ImageVAlign;

			// Returning false leaves the alignment outputs resolved but tells the caller there is
			// no image to place.
			return ( image != null );
		}

		#endregion // Private Methods
	}
}
