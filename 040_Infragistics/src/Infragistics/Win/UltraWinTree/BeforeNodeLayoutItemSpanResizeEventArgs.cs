using System;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the BeforeNodeLayoutItemSpanResize event.
	/// </summary>
	[ SuppressMessage("Microsoft.Usage", "CA2240", Justification = "Generated Code" ) ]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class BeforeNodeLayoutItemSpanResizeEventArgs : CancelEventArgs
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of <see cref="BeforeNodeLayoutItemSpanResizeEventArgs"/>
		/// </summary>
		/// <param name="node">node</param>
		/// <param name="column">TreeColumn</param>
		public BeforeNodeLayoutItemSpanResizeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
		{ 
			// Column is required because Cell indexes by it; node may be null to mean the label.
			if ( column == null )
				throw new ArgumentNullException( );
			
			this.node   = node;
			this.column = column;
		}
		#endregion //Constructor

		#region Private/Internal Members
		UltraTreeNodeColumn column;
		UltraTreeNode node;
		#endregion //Private/Internal Members

		#region Properties

			#region Column
		/// <summary>
		/// Returns the column the event is associated with.
		/// </summary>
		public UltraTreeNodeColumn Column 
		{ 
			get
			{
				return this.column;
			}
		}

			#endregion //Column

			#region Node
		/// <summary>
		/// Returns the node the event is associated with.
		/// </summary>
		public UltraTreeNode Node 
		{ 
			get
			{
				return this.node;
			}
		}

			#endregion //Node
						
			#region Cell
		/// <summary>
		/// Returns the cell the event is associated with.
		/// </summary>
		public UltraTreeNodeCell Cell 
		{ 
			get 
			{ 
				// A label span resize has no node and so returns no cell.
				if ( null == this.node )
					return null;

				return this.node.Cells[this.column];
			}
		}
		#endregion //Cell

			#region IsLabel

		/// <summary>
		/// Returns a boolean indicating if the event applies to the label.
		/// </summary>
		public bool IsLabel 
		{ 
			get 
			{ 
				return !this.IsCell;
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
				// Only a non-null node marks a cell; IsLabel is derived from this.
				return null != this.node;
			}
		}
			#endregion //IsCell

		#endregion //Properties
	}
}
