using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the BeforeDataNodesCollectionPopulated and AfterDataNodesCollectionPopulated events.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class DataNodesCollectionPopulatedEventArgs : EventArgs
	{
		#region Constructor
		/// <summary>
		/// Initializes a new <see cref="DataNodesCollectionPopulatedEventArgs"/>
		/// </summary>
		/// <param name="nodesCollection"></param>
		public DataNodesCollectionPopulatedEventArgs( TreeNodesCollection nodesCollection ) 
		{ 
			// Not null-checked; IsPrinting dereferences it and would throw on null.
			this.nodesCollection = nodesCollection;
		}
		#endregion //Constructor

		#region Private Members
		private TreeNodesCollection nodesCollection;
		#endregion //Private Members
		

		#region Properties

			#region IsPrinting
		/// <summary>
		/// Returns a boolean indicating if the populate is for a print operation.
		/// </summary>
		public bool IsPrinting
		{
			get
			{
				// A collection that is not attached to a tree yields null here, which counts as
				// not printing.
				UltraTree tree = this.nodesCollection.Control;

				if (tree == null)
					return false;

				return tree.IsPrint;
			}
		}
			#endregion //IsPrinting

			#region Nodes
		/// <summary>
		/// Returns the TreeNodesCollection associated with this event.
		/// </summary>
		public TreeNodesCollection Nodes 
		{ 
			get
			{
				// The same collection instance that is about to be, or has just been, filled from
				// the data source.
				return this.nodesCollection;
			}
		}
			#endregion //Nodes

		#endregion //Properties
	}

	/// <summary>
	/// <p class="body">This event is generated immediately before the UltraTreeNodesCollection object is populated with the data returned through data binding. 
	/// (See: <see cref="UltraTree.DataSource"/>).</p>
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class BeforeDataNodesCollectionPopulatedEventArgs : DataNodesCollectionPopulatedEventArgs
	{ 
	    /// <summary>
		/// Initializes a new UltraTreeBeforeDataNodesCollectionPopulatedEventArgs object
		/// </summary>
		/// <param name="nodesCollection"></param>
		public BeforeDataNodesCollectionPopulatedEventArgs ( TreeNodesCollection nodesCollection ) : base(nodesCollection) {}
	}

	/// <summary>
	/// <p class="body">This event is generated immediately after the UltraTreeNodesCollection object has been populated with the data returned through data binding. 
	/// (See: <see cref="UltraTree.DataSource"/>).</p>
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterDataNodesCollectionPopulatedEventArgs : DataNodesCollectionPopulatedEventArgs
	{ 
		/// <summary>
		/// Initializes a new UltraTreeAfterDataNodesCollectionPopulatedEventArgs object
		/// </summary>
		/// <param name="nodesCollection"></param>
		public AfterDataNodesCollectionPopulatedEventArgs ( TreeNodesCollection nodesCollection ) : base(nodesCollection) {}
	}
}
