using System;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the ColumnSetGenerated event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class ColumnSetGeneratedEventArgs : EventArgs
	{
		/// <summary>
		/// The generated set is handed to handlers by reference, so changes they make reach the
		/// tree.
		/// </summary>
		UltraTreeColumnSet columnSet =  null;

		#region Constructor
		/// <summary>
		/// Initializes a new instance of <see cref="ColumnSetGeneratedEventArgs"/>
		/// </summary>
		/// <param name="columnSet">columns set</param>
		public ColumnSetGeneratedEventArgs( UltraTreeColumnSet columnSet ) 
		{ 
			// Stored without a null check.
			this.columnSet = columnSet;
		}
		#endregion //Constructor

		#region Properties

			#region ColumnSet
		/// <summary>
		/// Returns the generated column set
		/// </summary>
		public UltraTreeColumnSet ColumnSet
		{ 
			get
			{
				return this.columnSet;
			}
		}

			#endregion //ColumnSet

		#endregion //Properties
	}
}
