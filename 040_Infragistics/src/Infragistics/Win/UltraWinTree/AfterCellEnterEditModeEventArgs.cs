namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the AfterCellEnterEditMode event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterCellEnterEditModeEventArgs : CellEventArgs
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of <see cref="AfterCellEnterEditModeEventArgs"/>
		/// </summary>
		/// <param name="node">Node</param>
		/// <param name="column">Column</param>
		public AfterCellEnterEditModeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
			: base(node,column)
		{
		}

		#endregion //Constructor
	}
}
