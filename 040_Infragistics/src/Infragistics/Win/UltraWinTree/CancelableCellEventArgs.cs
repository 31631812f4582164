using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// A base class for other cancelable events that occur on a cell, containing a reference to the affected cell.
	/// </summary>
	[ SuppressMessage("Microsoft.Usage", "CA2240", Justification = "Generated Code" ) ]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public abstract class CancelableCellEventArgs : CancelEventArgs
	{
		private UltraTreeNode			node;
		private UltraTreeNodeColumn		column;

		/// <summary>
		/// Constructor for the CancelableCellEventArgs class.
		/// </summary>
		/// <param name="node">UltraTreeNode associated with this event.</param>
		/// <param name="column">UltraTreeNodeColumn associated with this event.</param>
		public CancelableCellEventArgs( UltraTreeNode node, UltraTreeNodeColumn column )
		{
			// Neither argument is checked here; Cell guards against either being null.
			this.node   = node;
			this.column = column;
		}
		
		/// <summary>
		/// Returns the UltraTreeNode associated with the event.
		/// </summary>
		public UltraTreeNode Node { get { return this.node; } }

		/// <summary>
		/// Returns the UltraTreeNodeColumn associated with the event.
		/// </summary>
		public UltraTreeNodeColumn Column { get { return this.column; } }

			#region Cell
		/// <summary>
		/// Returns the cell associated with the event.
		/// </summary>
		public UltraTreeNodeCell Cell 
		{ 
			get 
			{ 
				// Returns null instead of throwing when either part is missing.
				if ( null == this.node || null == this.column )
					return null;

				return this.node.Cells[this.column];
			}
		}
		#endregion //Cell
	}
}
