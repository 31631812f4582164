namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Returned in response to the BeforeCellExitEditMode event.
    /// </summary>
[ System.Runtime.InteropServices.ComVisible(true) ]
    public class BeforeCellExitEditModeEventArgs : CancelableCellEventArgs
    {
        #region Private Vars

        /// <summary>
        /// The constructor always overwrites this default, so the value passed in decides the start
        /// state.
        /// </summary>
        private bool applyChanges = true;

        #endregion // Private Vars

        #region Constructor
        /// <summary>
        /// Creates a new instance.
        /// </summary>
        /// <param name="node"></param>
        /// <param name="column"></param>
        /// <param name="applyChanges"></param>
        public BeforeCellExitEditModeEventArgs(UltraTreeNode node, UltraTreeNodeColumn column, bool applyChanges)
            : base(node, column)
        {
            // A handler may flip this to keep or roll back the edit without cancelling the exit.
            this.applyChanges = applyChanges;
        }
        #endregion //Constructor

        #region Properties

        #region ApplyChanges

        /// <summary>
        /// Gets or sets a value indicating whether changes made while the cell was in edit mode will be applied when exiting edit mode. Default is True.
        /// </summary>
        /// <value>A bool value of true indicates that changes made in edit mode should be applied; otherwise false and changes should be rolled back.</value>
        public bool ApplyChanges
        {
            get
            {
                return this.applyChanges;
            }
            set
            {
                this.applyChanges = value;
            }
        }

        #endregion //ApplyChanges

        #endregion //Properties
    }
}
