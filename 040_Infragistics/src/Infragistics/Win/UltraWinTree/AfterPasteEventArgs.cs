using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{  
    /// <summary>
    /// Provides information for the <see cref="UltraTree.AfterPaste"/> event.
    /// </summary>
    [ComVisible(true)]
	public class AfterPasteEventArgs : NodesEventArgs
    {
        #region Private Var

        /// <summary>
        /// Never set by the constructor, so it starts false until a handler sets SelectPastedNodes.
        /// </summary>
        private bool selectPastedNodes;

        #endregion Private Var

        #region Constructor
        /// <summary>
        /// Initializes a new <see cref="AfterPasteEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public AfterPasteEventArgs(SelectedNodesCollection nodes) : base(nodes) { }
        #endregion Constructor

        #region Properties

        #region Public
        /// <summary>
        /// Gets or sets whether the pasted nodes should be selected.
        /// </summary>
        /// <seealso cref="SelectionType"/>
        /// <seealso cref="UltraTreeColumnSet.SelectionType"/>
        /// <seealso cref="ColumnSettings"/>
        /// <seealso cref="TreeColumnSettings"/>
        public bool SelectPastedNodes
        {
            get { return this.selectPastedNodes; }
            set { this.selectPastedNodes = value; }
        }

        #endregion Public

        #endregion Properties
    }
}
