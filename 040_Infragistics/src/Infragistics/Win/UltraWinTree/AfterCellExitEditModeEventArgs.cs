namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the AfterCellExitEditMode event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class AfterCellExitEditModeEventArgs : CellEventArgs
	{
		#region Constructor
		/// <summary>
		/// Initializes a new instance of <see cref="AfterCellExitEditModeEventArgs"/>
		/// </summary>
		/// <param name="node">Node</param>
		/// <param name="column">Column</param>
		public AfterCellExitEditModeEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
			: base(node,column)
		{
		}

		#endregion //Constructor
	}
}
