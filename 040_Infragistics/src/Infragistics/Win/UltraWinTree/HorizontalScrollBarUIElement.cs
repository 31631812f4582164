using Infragistics.Win;
using Infragistics.Win.UltraWinScrollBar;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Horizontal scrollbar ui element usually served as a ui element for UltraTree.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class HorizontalScrollbarUIElement : ScrollBarUIElement
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of <see cref="HorizontalScrollbarUIElement"/>.
		/// </summary>
		/// <param name="parent"></param>
		/// <param name="scrollInfo"></param>
		internal HorizontalScrollbarUIElement( UIElement parent, ScrollBarInfo scrollInfo ) 
			: base(parent, scrollInfo)
		{ }

		#endregion // Constructor
		
		/// <summary>
		/// Stays null until initialize is called, so UltraTree may return null before then.
		/// </summary>
		private UltraTree ultraTree;

		/// <summary>
		/// Should be called after construction so the element knows its tree; it throws on null
		/// only through the caller.
		/// </summary>
		internal void initialize( UltraTree ultraTree )
		{
			this.ultraTree = ultraTree;
			// Makes the tree this element's primary context.
			this.PrimaryContext = ultraTree;
		}

		#region UltraTree

		/// <summary>
		/// Returns the UltraTree instance that this element is associated with.
		/// </summary>
		public UltraTree UltraTree 
		{
			get	{ return this.ultraTree; }
		}
		#endregion // UltraTree

		// Resets the horizontal scroll bar.
		//
		internal void ResetScrollInfo( )
		{
			// Passing null resets the scroll info without a new source.
			this.Reset( null );
		}
	}
}
