namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Returned in response to the BeforeCellEnterEditMode event.
    /// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
    public class BeforeCellEnterEditModeEventArgs : CancelableCellEventArgs
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of <see cref="BeforeCellEnterEditModeEventArgs"/>
        /// </summary>
        /// <param name="node">Node</param>
        /// <param name="column">Column</param>
        public BeforeCellEnterEditModeEventArgs(UltraTreeNode node, UltraTreeNodeColumn column)
            : base(node, column)
        {
        }

        #endregion //Constructor
    }
}
