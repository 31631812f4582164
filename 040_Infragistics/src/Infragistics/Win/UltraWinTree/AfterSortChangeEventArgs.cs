using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
    /// Event arguments used by the AfterSortChange event.
    /// Contains the sorting configuration before the change.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterSortChangeEventArgs : EventArgs
	{
		/// <summary>
		/// Holds the configuration from before the change, as OriginalSortedColumns exposes it.
		/// </summary>
		private SortedColumnsCollection sortedColumns;

        /// <summary>
        /// Initializes a new instance of the AfterSortChangeEventArgs class.
        /// </summary>
        /// <param name="sortedColumns"></param>
		public AfterSortChangeEventArgs(SortedColumnsCollection sortedColumns)
		{
			// Stored by reference without a null check.
			this.sortedColumns = sortedColumns;
		}

		/// <summary>
		/// <p class = "body">Gets the sort configuration for this tree before the change.</p>
		/// </summary>
		public SortedColumnsCollection OriginalSortedColumns { get { return this.sortedColumns; } }
	}
}
