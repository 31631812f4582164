using System;
using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the BeforeColumnMoved event.
	/// </summary>
	[ SuppressMessage("Microsoft.Usage", "CA2240", Justification = "Generated Code" ) ]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class BeforeColumnMovedEventArgs : CancelEventArgs
	{
		/// <summary>
		/// Constructor for the BeforeColumnMovedEventArgs class.
		/// </summary>
		/// <param name="column">Column who's tab is being repositioned.</param>
		public BeforeColumnMovedEventArgs( UltraTreeNodeColumn column )
		{
			// Rejecting null here means Column is never null inside a handler.
			if ( column == null )
				throw new ArgumentNullException( );

			// Cancelling the event through the CancelEventArgs base stops the move.
			this.column = column;
		}
		
		/// <summary>
		/// Returns the column the event is associated with.
		/// </summary>
		public UltraTreeNodeColumn Column { get { return this.column; } }

		#region Private members
		private UltraTreeNodeColumn column;
		#endregion
	}
}
