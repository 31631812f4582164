using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the InitializeDataNode event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class InitializeDataNodeEventArgs : EventArgs
	{
		#region Constructor
		/// <summary>
		/// Initializes a new UltraTreeInitializeDataNodeEventArgs object
		/// </summary>
		/// <param name="node">node the event is associated with</param>
		/// <param name="reinitialize">boolean for re-initialize</param>
		internal InitializeDataNodeEventArgs( UltraTreeNode node, bool reinitialize ) 
		{ 
			// The node is not null-checked; IsPrinting dereferences it and would throw on null.
			this.node = node;
			this.reinitialize = reinitialize;
		}
		#endregion //Constructor

		#region Private Members
		UltraTreeNode node;
		/// <summary>
		/// Defaults to false, meaning a first initialization.
		/// </summary>
		bool reinitialize = false;
		#endregion //Private Members

		#region Properties

			#region IsPrinting
		/// <summary>
		/// Returns a boolean indicating if the initialize is for a print operation.
		/// </summary>
		public bool IsPrinting
		{
			get
			{
				// A node not attached to a tree has no Control, which is reported as not printing.
				UltraTree tree = this.node.Control;

				if (tree == null)
					return false;

				return tree.IsPrint;
			}
		}

			#endregion //IsPrinting

			#region Node
		/// <summary>
		/// Returns the node for the event.
		/// </summary>
		public UltraTreeNode Node 
		{ 
			get
			{
				return this.node;
			}
		}
			#endregion //Node

			#region Reinitialize
		/// <summary>
		/// Returns a boolean indicating if we are re-initializing previously initialized node.
		/// </summary>
		public bool Reinitialize 
		{ 
			get
			{
				return this.reinitialize;
			}
		}
			#endregion //Reinitialize

		#endregion //Properties
	}
}
