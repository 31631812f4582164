using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// A base the EventArgs class for other events that occur on a cell, containing a reference to the affected cell.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public abstract class CellEventArgs : EventArgs
	{
		UltraTreeNode node = null;
		UltraTreeNodeColumn column = null;

		#region Constructor
		/// <summary>
		/// Constructor for the event class.
		/// </summary>
		/// <param name="node">UltraTreeNode associated with this event.</param>
		/// <param name="column">UltraTreeNodeColumn associated with this event.</param>
		public CellEventArgs( UltraTreeNode node, UltraTreeNodeColumn column )
		{
			// Unlike the resize args, a null node or column is accepted; Cell returns null for
			// either.
			this.node   = node;
			this.column = column;
		}
		#endregion //Constructor

		#region Properties

		#region Node
		/// <summary>
		/// Returns the UltraTreeNode associated with the event.
		/// </summary>
		public UltraTreeNode Node { get { return this.node; } }
		#endregion //Node

		#region Column
		/// <summary>
		/// Returns the UltraTreeNodeColumn associated with the event.
		/// </summary>
		public UltraTreeNodeColumn Column { get { return this.column; } }
		#endregion //Column

		#region Cell
		/// <summary>
		/// Returns the cell associated with the event.
		/// </summary>
		public UltraTreeNodeCell Cell 
		{ 
			get 
			{ 
				// Both must be present to index a cell.
				if ( null == this.node || null == this.column )
					return null;

				return this.node.Cells[this.column];
			}
		}
		#endregion //Cell

		#endregion //Properties
	}
}
