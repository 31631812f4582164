using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the AfterNodeLayoutItemResize event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterNodeLayoutItemResizeEventArgs : EventArgs
	{
		/// <summary>
		/// A null node means the resize applies to the label; IsLabel and Cell both rely on this.
		/// </summary>
		UltraTreeNode node = null;
		UltraTreeNodeColumn column = null;
		bool isAutoResize = false;
		#region Constructor
		/// <summary>
		/// Initializes a new instance of <see cref="AfterNodeLayoutItemResizeEventArgs"/>
		/// </summary>
		/// <param name="node">node</param>
		/// <param name="column">column</param>
		public AfterNodeLayoutItemResizeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
			: this ( node, column, false )
		{ 
		}

		/// <summary>
		/// Initializes a new instance of <see cref="AfterNodeLayoutItemResizeEventArgs"/>
		/// </summary>
		/// <param name="node">node</param>
		/// <param name="column">column</param>
		/// <param name="isAutoResize">True if this was triggered via autosizing.</param>
		public AfterNodeLayoutItemResizeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column, bool isAutoResize ) 
		{ 
			// Column is the one required argument because Cell indexes the node's cells by it.
			if ( column == null )
				throw new ArgumentNullException( "column" );

			this.node = node;
			this.column = column;
			this.isAutoResize = isAutoResize;
		}
		#endregion //Constructor

		#region Properties

			#region Column
		/// <summary>
		/// Returns the Column for which the event was triggered from.
		/// </summary>
		public UltraTreeNodeColumn Column 
		{ 
			get
			{
				return this.column;
			}
		}
			#endregion //Column

			#region Cell

		/// <summary>
		/// Returns the UltraTreeNodeCell being exited.
		/// </summary>
		public UltraTreeNodeCell Cell 
		{ 
			get 
			{ 
				// With no node there is no cell, so label resizes return null here instead of
				// throwing.
				if ( null != this.node )
					return this.node.Cells[this.column];

				return null;
			}
		}
			#endregion //Cell

			#region IsLabel

		/// <summary>
		/// Returns a boolean indicating if the event applies to the Label only ( not in a cell ).
		/// </summary>
		public bool IsLabel
		{
			get 
			{ 
				// Label-ness comes only from the missing node, not from anything about the column.
				return null == this.node;
			}
		}
			#endregion //IsLabel

			#region IsCell

		/// <summary>
		/// Returns a boolean indicating if the event applies to a cell.
		/// </summary>
		public bool IsCell
		{
			get 
			{ 
				return !this.IsLabel;
			}
		}
			#endregion //IsCell
		
			#region IsAutoResize

		/// <summary>
		/// Returns true if this this the result of an auto-resize.
		/// </summary>
		public bool IsAutoResize
		{
			get
			{
				return this.isAutoResize;
			}
		}
			#endregion //IsAutoResize
		#endregion //Properties
	}
}
