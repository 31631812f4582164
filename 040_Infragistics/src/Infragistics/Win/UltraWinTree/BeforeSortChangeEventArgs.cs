using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
    /// Event arguments used by the BeforeSortChange event.
    /// Sorting change is about to occur.
	/// </summary>
	[ SuppressMessage("Microsoft.Usage", "CA2240", Justification = "Generated Code" ) ]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class BeforeSortChangeEventArgs : CancelEventArgs
	{
		/// <summary>
		/// The configuration that will apply if the event is not cancelled.
		/// </summary>
		private SortedColumnsCollection sortedColumns;

        /// <summary>
        /// Initializes a new instance of the BeforeSortChangeEventArgs class.
        /// </summary>
        /// <param name="sortedColumns"></param>
		public BeforeSortChangeEventArgs(SortedColumnsCollection sortedColumns)
		{
			// Stored by reference without a null check.
			this.sortedColumns = sortedColumns;
		}

		/// <summary>
		/// Gets the sort configuration that will be applied.
		/// </summary>
		public SortedColumnsCollection SortedColumns { get { return this.sortedColumns; } }
	}
}
