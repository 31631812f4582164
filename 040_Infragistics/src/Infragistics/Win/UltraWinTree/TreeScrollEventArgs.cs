using System;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Arguments used when the scroll bars are scrolled.
	/// </summary>
	/// <seealso cref="UltraTree.BeforeScroll"/>
	/// <seealso cref="UltraTree.AfterScroll"/>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class TreeScrollEventArgs : EventArgs
	{
		/// <summary>
		/// Says which bar moved, while the wrapped Windows Forms args below carry the scroll type
		/// and positions.
		/// </summary>
		private ScrollBarType scrollBarType;
		/// <summary>
		/// Kept as the same instance, so any change a handler makes to its NewValue is seen by
		/// whoever raised the event.
		/// </summary>
		private ScrollEventArgs scrollEventArgs;

        /// <summary>
        /// Initializes a new instance of the TreeScrollEventArgs class.
        /// </summary>
        /// <param name="scrollBarType">The type of the scroll bar.</param>
        /// <param name="scrollEventArgs">The <see cref="ScrollEventArgs"/> instance containing the event data.</param>
		public TreeScrollEventArgs(ScrollBarType scrollBarType, ScrollEventArgs scrollEventArgs)
		{
			// Neither argument is validated, and a null ScrollEventArgs is stored as given.
			this.scrollBarType = scrollBarType;
			this.scrollEventArgs = scrollEventArgs;
		}

		/// <summary>
		/// Gets the ScrollBarType for the UltraTree.
		/// </summary>
		/// <value>The type of the scroll bar.</value>
		public ScrollBarType ScrollBarType { get { return this.scrollBarType; } }

		/// <summary>
		/// Gets the ScrollEventArgs for the UltraTree. This provides
		/// information about the type of scroll operation that is being performed.
		/// </summary>
		/// <value>The scroll event args.</value>
		public ScrollEventArgs ScrollEventArgs { get { return this.scrollEventArgs; } }
	}
}
