using System;
using System.Collections.Generic;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the <see cref="UltraTree.AfterCheckSynchronizationComplete"/> event.
	/// </summary>
	/// <seealso cref="UltraTree.AfterCheckSynchronizationComplete"/>
	/// <seealso cref="UltraTree.CheckedNodes"/>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterCheckSynchronizationCompleteEventArgs : EventArgs
	{
		private List<UltraTreeNode> affectedNodes = null;

		/// <summary>
		/// Initializes a new <see cref="AfterCheckSynchronizationCompleteEventArgs"/>
		/// </summary>
		/// <param name="affectedNodes">The nodes whose checked or check position were changed as a result of the synchronization.</param>
		/// <seealso cref="UltraTree.AfterCheckSynchronizationComplete"/>
		public AfterCheckSynchronizationCompleteEventArgs( System.Collections.Generic.List<UltraTreeNode> affectedNodes )
		{
			// The caller's list is kept by reference, not copied.
			this.affectedNodes = affectedNodes;
		}

		/// <summary>
		/// Initializes a new <see cref="AfterCheckSynchronizationCompleteEventArgs"/>
		/// </summary>
		/// <param name="affectedNodesSet">The nodes, as a Hashet, whose checked or check position were changed as a result of the synchronization.</param>
		/// <seealso cref="UltraTree.AfterCheckSynchronizationComplete"/>
		internal AfterCheckSynchronizationCompleteEventArgs( System.Collections.Generic.IEnumerable<UltraTreeNode> affectedNodesSet )
		{
			// Copies the sequence into a new list so AffectedNodes is always a List; a null source
			// throws.
			this.affectedNodes = new List<UltraTreeNode>( affectedNodesSet );
		}

		/// <summary>
		/// An array of nodes whose checked or check position were changed as a result of the synchronization.
		/// </summary>
		public System.Collections.Generic.List<UltraTreeNode> AffectedNodes { get { return this.affectedNodes; } }

	}
}
