using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the AfterNodeLayoutItemSpanResize event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterNodeLayoutItemSpanResizeEventArgs : EventArgs
	{
		UltraTreeNode node = null;
		UltraTreeNodeColumn column = null;
		#region Constructor
		/// <summary>
		/// Initializes a new instance of <see cref="AfterNodeLayoutItemSpanResizeEventArgs"/>
		/// </summary>
		/// <param name="node">node</param>
		/// <param name="column">column</param>
		public AfterNodeLayoutItemSpanResizeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
		{ 
			// Column is required because Cell indexes by it; node may be null to mean the label.
			if ( column == null )
				throw new ArgumentNullException( "column" );

			this.node   = node;
			this.column = column;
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
				// A label span resize has no node, so the cell is null.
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
		
		#endregion //Properties
	}
}
