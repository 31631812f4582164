using System.Drawing;

using Infragistics.Win;

namespace Infragistics.Win.UltraWinListView
{
	/// <summary>
	/// This element is responsible for drawing the text area of a main item. When the item is not in
	/// edit mode, it is responsible for drawing the item's text and image. Note that this element will
	/// only exist in non-icon views (i.e. when the subitem alignment/size calculation is used). Also,
	/// this element will only be created when the MainItem text is not displayed in an editor.
	/// </summary>
	[ System.Runtime.InteropServices.ComVisible(true) ]
	public class UltraListViewMainItemTextAreaUIElement : UltraListViewItemTextAreaUIElementBase
	{
		#region Constructor
		/// <summary>
		/// Initializes a new <see cref="UltraListViewMainItemTextAreaUIElement"/>.
		/// </summary>
		/// <param name="parent">The item parent</param>
		public UltraListViewMainItemTextAreaUIElement( UltraListViewItemEditorAreaUIElement parent ) : base( parent )
		{
		}

		#endregion // Constructor

		#region BorderStyle

		/// <summary>
		/// Returns the border style used by the element.
		/// </summary>
		public override UIElementBorderStyle BorderStyle
		{
			get
			{
				UltraListViewItem item = this.Item;

				// only draw a border when in edit mode
				//
				return item.IsInEditMode 
					? UIElementBorderStyle.Solid
					: UIElementBorderStyle.None;
			}
		}
		#endregion // BorderStyle

        #region SelectableItem
		/// <summary>
		/// Returns the model item that the element represents.
		/// </summary>
		public override Infragistics.Shared.ISelectableItem SelectableItem
		{
			get 
			{ 
				// This always selects the item, whatever the full-row select setting is.
				return this.Item;
			}
		}
		#endregion // SelectableItem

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
                    // This is the reverse of the editor area's rule, so exactly one of the two
                    // draws the focus rect for an active item.
                    return !listView.ItemSettingsResolved.FullRowSelect;
                }

                return false;
            }
        }
        #endregion //DrawsFocusRect

		#region DrawBackColor

		/// <summary>
		/// Allows the element to draw its back color
		/// </summary>
		/// <param name="drawParams">Parameters controlling the drawing operation</param>
		protected override void DrawBackColor(ref Infragistics.Win.UIElementDrawParams drawParams)
		{
            // In full row selection mode the editor area element draws the back color.
            //
			UltraListView listView = this.ListView;
            // With full-row select, painting here would cover the row fill drawn by the editor
            // area.
            if ( !listView.ItemSettingsResolved.FullRowSelect )
			{
				base.DrawBackColor( ref drawParams );
			}
		}
		
		#endregion //DrawBackColor

        #region InitAppearance

        /// <summary>
        /// Initializes the element's appearance.
        /// </summary>
        /// <param name="appearance">AppearanceData structure that should be updated with the resolved appearance.</param>
        /// <param name="requestedProps">Specifies the properties that you want resolved. The method removes the resolved props from this variable so that you can pass it around to various objects and have it updated as different appearances are resolved.</param>
        protected override void InitAppearance(ref AppearanceData appearance, ref AppearancePropFlags requestedProps)
        {
            base.InitAppearance( ref appearance, ref requestedProps );
        }
        #endregion //InitAppearance

		#region PositionChildElements

		/// <summary>
		/// Invoked when the child elements should be positioned
		/// </summary>
		protected override void PositionChildElements()
		{
			UIElementsCollection oldElements = this.ChildElements;
			this.childElementsCollection = null;

			UltraListView listView = this.ListView;
			UltraListViewItem item = this.Item;

			// determine what should be displayed within the area
			Rectangle rectInsideBorders = this.RectInsideBorders;
			bool isInEditMode = item.IsInEditMode;

			ItemSettingsResolved settingsResolved = listView.ItemSettingsResolved;

			// add the item's editor 

			EmbeddableEditorBase editor = settingsResolved.Editor;
			EmbeddableEditorOwnerBase owner = listView.ItemSettings.EditorOwner;

			// Editability is checked per item, so the same editor can be read-only for some items.
			bool editable = settingsResolved.CanEditItem( item, true );

			// get an element for the editor, if any
			EmbeddableUIElementBase ueEditor = (EmbeddableUIElementBase)UIElement.ExtractExistingElement( oldElements, editor.GetEmbeddableElementType(), true );

			// An existing element of the editor's type is passed back in so it can be reused
			// instead of created again.
			ueEditor = editor.GetEmbeddableElement( 
				this, 
				owner, 
				item, 
				editable, 
				editable, 
				false, 
				ueEditor );

			// The editor fills the whole inner area; this element's size and alignment are set by
			// its parent.
			ueEditor.Rect = rectInsideBorders;

			// add back to the collection
			this.ChildElements.Add( ueEditor );
		}

		#endregion // PositionChildElements
	}
}
