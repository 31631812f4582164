using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when the applcaition filters selected for the gallery changes.
    /// </summary>
    [ComVisible(true)]
    public class GalleryToolFilterChangeEventArgs : ToolEventArgs
    {
        /// <summary>
        /// The filter is fixed at construction. Handlers read it but cannot replace it.
        /// </summary>
        private GalleryToolItemGroupFilter filter;

        /// <summary>
        /// Initializes a new <see cref="GalleryToolFilterChangeEventArgs"/>
        /// </summary>
        /// <param name="tool"><see cref="PopupGalleryTool"/> that is raising this event</param>
        /// <param name="filter"><see cref="GalleryToolItemGroupFilter"/> that is cahnging the filter</param>
        public GalleryToolFilterChangeEventArgs(PopupGalleryTool tool, GalleryToolItemGroupFilter filter)
            : base(tool)
        {
            this.filter = filter;
        }

        /// <summary>
        /// Returns the <see cref="PopupGalleryTool"/> that raised the event.
        /// </summary>
        public PopupGalleryTool GalleryTool
        {
            // Because of the as cast, this yields null instead of throwing when the base Tool is
            // not a PopupGalleryTool.
            get { return this.Tool as PopupGalleryTool; }
        }

        /// <summary>
        /// Returns the <see cref="GalleryToolItemGroupFilter"/> that represents the currently selected filter.
        /// </summary>
        public GalleryToolItemGroupFilter Filter
        {
            get { return this.filter; }
        }

		/// <summary>
		/// Returns the underlying <see cref="PopupGalleryTool"/> that is performing the action.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public new ToolBase Tool
		{
			// This hides the inherited Tool and keeps it out of IntelliSense, but still returns
			// the same base value. GalleryTool is the typed accessor callers are meant to use.
			get { return base.Tool; }
		}
    }
}
