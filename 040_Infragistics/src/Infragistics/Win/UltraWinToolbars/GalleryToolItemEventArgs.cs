using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when a gallery item action occurs.
    /// </summary>
    [ComVisible(true)]
    public class GalleryToolItemEventArgs : ToolEventArgs
    {
        private GalleryToolItemGroup group;
        private GalleryToolItem item;
        /// <summary>
        /// Group, item and location are all set once in the constructor. None has a setter, so
        /// handlers only inspect them.
        /// </summary>
        private GalleryArea itemLocation;
        
        /// <summary>
        /// Initializes the <see cref="GalleryToolItemEventArgs"/>
        /// </summary>
        /// <param name="tool"><see cref="PopupGalleryTool"/> that raised the event</param>
        /// <param name="group"><see cref="GalleryToolItemGroup"/> that the tool belongs to</param>
        /// <param name="item"><see cref="GalleryToolItem"/> being inspected</param>
        /// <param name="itemLocation"><see cref="GalleryArea"/> that the item is in</param>
        public GalleryToolItemEventArgs(PopupGalleryTool tool, GalleryToolItemGroup group, GalleryToolItem item, GalleryArea itemLocation )
            : base( tool )
        {
            this.group = group;
            this.item = item;
            this.itemLocation = itemLocation;
        }

        /// <summary>
        /// Returns the <see cref="PopupGalleryTool"/> that raised the event.
        /// </summary>
        public PopupGalleryTool GalleryTool
        {
            // The as cast gives null rather than an exception if the base Tool is not a
            // PopupGalleryTool.
            get { return this.Tool as PopupGalleryTool; }
        }

        /// <summary>
        /// Returns the <see cref="GalleryToolItemGroup"/> object that is represented by the <see cref="GalleryToolItem"/>
        /// </summary>
        public GalleryToolItemGroup Group
        {
            get { return this.group; }
        }

        /// <summary>
        /// Returns the <see cref="GalleryToolItem"/> being inspected
        /// </summary>
        public GalleryToolItem Item
        {
            get { return this.item; }
        }

        /// <summary>
        /// Returns the <see cref="GalleryArea"/> that the item ultimately represents.
        /// </summary>
        public GalleryArea ItemLocation
        {
            get { return this.itemLocation; }
        }

		/// <summary>
		/// Returns the underlying <see cref="PopupGalleryTool"/> that is performing the action.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public new ToolBase Tool
		{
			// Hidden from IntelliSense and returns base.Tool unchanged. Use GalleryTool for the
			// typed PopupGalleryTool.
			get { return base.Tool; }
		}
    }
}
