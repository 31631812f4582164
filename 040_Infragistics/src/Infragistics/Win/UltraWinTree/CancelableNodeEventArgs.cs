using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforeActiveNodeChanged"/>,
    /// <see cref="UltraTree.BeforeNodeActivated"/>,
    /// and <see cref="UltraTree.BeforeNodeDeactivated"/> events.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeActiveNodeChanged"/>
    /// <seealso cref="UltraTree.BeforeNodeActivated"/>
    /// <seealso cref="UltraTree.BeforeNodeDeactivated"/>
    /// </remarks>
    [ComVisible(true)]
    public class CancelableNodeEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Set only by the constructor and exposed read-only. A handler can cancel through Cancel
        /// but cannot swap the node.
        /// </summary>
        private UltraTreeNode treeNode;
        /// <summary>
        /// Initializes a new <see cref="CancelableNodeEventArgs"/>.
        /// </summary>
        /// <param name="treeNode">The <see cref="UltraTreeNode"/> representing the node being passed in the event.</param>
        public CancelableNodeEventArgs(UltraTreeNode treeNode)
        {
            // Cancel starts false, from CancelEventArgs' default constructor.
            this.treeNode = treeNode;
        }
        /// <summary>
        /// Gets the <see cref="UltraTreeNode"/> that is being passed into the event.
        /// </summary>
        public UltraTreeNode TreeNode
        {
            get { return this.treeNode; }
        }
    }
}
