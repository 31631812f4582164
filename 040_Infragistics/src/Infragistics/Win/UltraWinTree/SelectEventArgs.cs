using System;
using System.Windows.Forms;
using System.Diagnostics.CodeAnalysis;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Provides data for the BeforeSelect, AfterSelect, and BeforeDeselect events.
	/// </summary>
	/// <seealso cref="UltraTree.BeforeSelect"/>
	/// <seealso cref="UltraTree.AfterSelect"/>
	/// <seealso cref="UltraTree.BeforeDeselect"/>
	[ SuppressMessage("Microsoft.Usage", "CA2240", Justification = "Generated Code" ) ]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class SelectEventArgs : EventArgs
	{
		/// <summary>
		/// Holds the reference passed in unchanged; this class never copies, filters or null-checks
		/// it.
		/// </summary>
		private SelectedNodesCollection newSelections;

		/// <summary>
		/// Initializes a new instance of the SelectEventArgs class.
		/// </summary>
		public SelectEventArgs(SelectedNodesCollection newSelections)
		{
			// A null collection is stored as given, so handlers should allow for NewSelections
			// being null.
			this.newSelections = newSelections;
		}

		/// <summary>
		/// Gets the new selections.
		/// </summary>
		/// <value>The new selections.</value>
		public SelectedNodesCollection NewSelections { get { return this.newSelections; } }
	}
}
