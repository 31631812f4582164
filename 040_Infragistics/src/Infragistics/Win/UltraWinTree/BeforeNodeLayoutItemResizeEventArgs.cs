using System;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;
using System.Drawing;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the BeforeNodeLayoutItemResize event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class BeforeNodeLayoutItemResizeEventArgs : CancelEventArgs
	{
		#region Constructor
		/// <summary>
		/// Initializes a new instance of the <see cref="BeforeNodeLayoutItemResizeEventArgs"/> class.
		/// </summary>
		/// <param name="node">Node</param>
		/// <param name="column">Column</param>
		/// <param name="originalSize">The size the node layout item is currently</param>
		/// <param name="newSize">The size the node layout item is about to be resized to.</param>
		public BeforeNodeLayoutItemResizeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column, Size originalSize, Size newSize ) 
			: this ( node, column, originalSize, newSize, false )
		{ 
		}

		/// <summary>
		/// Both sizes start as Size.Empty until the constructor fills them.
		/// </summary>
		Size originalSize = Size.Empty;
		Size newSize      = Size.Empty;

		/// <summary>
		/// Initializes a new instance of the <see cref="BeforeNodeLayoutItemResizeEventArgs"/> class.
		/// </summary>
		/// <param name="node">Node</param>
		/// <param name="column">Column</param>
		/// <param name="originalSize">The size the node layout item is currently</param>
		/// <param name="newSize">The size the node layout item is about to be resized to.</param>
		/// <param name="isAutoResize">True if this was triggered via autosizing.</param>
		public BeforeNodeLayoutItemResizeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column, Size originalSize, Size newSize, bool isAutoResize ) 
		{ 
			// Column must not be null because Cell indexes the node's cells by it; node may be
			// null for a label.
			if ( column == null )
				throw new ArgumentNullException( );
			
			this.node         = node;
			this.column       = column;
			// Stored without the negative check in the NewSize setter, so a negative width or
			// height passed here is kept as is.
			this.newSize      = newSize;
			this.originalSize = originalSize;
			this.isAutoResize = isAutoResize;
		}
		#endregion //Constructor

		#region Private/Internal Members
		UltraTreeNodeColumn column;
		UltraTreeNode node;
		bool isAutoResize;
		#endregion //Private/Internal Members

		#region Properties

			#region Column
		/// <summary>
		/// Returns the column for the event.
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
		/// Returns the node for the event, null if the label.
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
		/// Returns the associated UltraTreeNodeCell 
		/// </summary>
		public UltraTreeNodeCell Cell 
		{ 
			get 
			{ 
				// Null node means a label resize, which has no cell.
				if ( null == this.node )
					return null;

				return this.node.Cells[this.column];
			}
		}
			#endregion //Cell

			#region IsLabel

		/// <summary>
		/// Returns a boolean indicating if the element being resized is the node label.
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
		/// Returns a boolean indicating if the element being resized is a cell.
		/// </summary>
		public bool IsCell
		{
			get 
			{ 
				// IsLabel is defined as the opposite of this, so a null node is the only way to
				// mark a label.
				return null != this.node;
			}
		}
			#endregion //IsCell

			#region OriginalSize

		/// <summary>
		/// Returns the size that the node layout item is currently.
		/// </summary>
		public Size OriginalSize
		{
			get
			{
				return this.originalSize;
			}
		}
		#endregion //OriginalSize

			#region NewSize

		/// <summary>
		/// Returns or sets the size the node layout item will be resized to.
		/// </summary>
		public Size NewSize
		{
			get
			{
				return this.newSize;
			}
			set
			{
				// Negative values are rejected; zero is allowed, so a handler may set a 0 x 0
				// size.
				if ( value.Width < 0 || value.Height < 0 )
					throw new ArgumentOutOfRangeException("NewSize");

				this.newSize = value;
			}
		}
			#endregion //NewSize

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
