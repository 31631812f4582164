using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforePaste"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforePaste"/>
    /// </remarks>
    [ComVisible(true)]
	public class BeforePasteEventArgs : CancelableNodesEventArgs
    {
        #region Private Variables

        /// <summary>
        /// Both paste targets are writable, so a handler can redirect the paste to another parent
        /// or position as well as cancel it.
        /// </summary>
        private UltraTreeNode parentNode;
        private int index;

        #endregion Private Variables

        #region Constructor
        /// <summary>
        /// Initializes a new <see cref="BeforePasteEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        /// <param name="parentNode">The <see cref="UltraTreeNode"/> that the nodes will be parented to.</param>
        /// <param name="index">The position in the <see cref="Nodes"/> collection of the parentNode that the node will be pasted at.</param>
        public BeforePasteEventArgs(SelectedNodesCollection nodes, UltraTreeNode parentNode, int index)
            : base(nodes)
        {
            this.parentNode = parentNode;
            // Stored as given; no range check against the parent's Nodes is made here.
            this.index = index;
        }
        #endregion Constructor

        #region Properties

        #region Public

        /// <summary>
        /// Gets or sets the parent node of the nodes being pasted.
        /// </summary>
        public UltraTreeNode ParentNode
        {
            get { return this.parentNode; }
            set { this.parentNode = value; }
        }

        /// <summary>
        /// Gets or sets the index of the position in the parent node's node collection at which the selected nodes should be pasted.
        /// </summary>
        public int Index
        {
            get { return this.index; }
            // Any int is accepted here, including negative values or values past the end of the
            // collection.
            set { this.index = value; }
        }

        #endregion Public

        #endregion Properties
    }
}
