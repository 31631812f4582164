namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// Returned in response to the BeforeCellDeactivate event.
	/// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class BeforeCellDeactivateEventArgs : CancelableCellEventArgs
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of <see cref="BeforeCellDeactivateEventArgs"/>
		/// </summary>
		/// <param name="node">Node</param>
		/// <param name="column">Column</param>
		public BeforeCellDeactivateEventArgs( UltraTreeNode node, UltraTreeNodeColumn column ) 
			: base(node,column)
		{
		}

		#endregion //Constructor
	}
}
