using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the AfterColumnMoved event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterColumnMovedEventArgs : EventArgs
	{
		/// <summary>
		/// Constructor for the AfterColumnMovedEventArgs class.
		/// </summary>
		/// <param name="column">Column who's tab has been repositioned.</param>
		public AfterColumnMovedEventArgs( UltraTreeNodeColumn column)
		{
			// Rejecting null here means Column is never null inside a handler.
			if ( column == null )
				throw new ArgumentNullException( );

			// Holds the column after its move.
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
