namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Returned in response to the BeforeCellActivate event.
    /// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
    public class BeforeCellActivateEventArgs : CancelableCellEventArgs
    {
        #region Constructor

        /// <summary>
        /// Initializes a new instance of <see cref="BeforeCellActivateEventArgs"/>
        /// </summary>
        /// <param name="node">Node</param>
        /// <param name="column">Column</param>
        public BeforeCellActivateEventArgs(UltraTreeNode node, UltraTreeNodeColumn column)
            : base(node, column)
        {
        }

        #endregion //Constructor
    }
}
