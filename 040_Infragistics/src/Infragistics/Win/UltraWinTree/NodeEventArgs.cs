using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for events that are only passed information about UltraTreeNodes.
    /// </summary>
    [ComVisible(true)]
    public class NodeEventArgs : System.EventArgs
    {
        /// <summary>
        /// Set only by the constructor, with no null check. These args carry no Cancel, unlike
        /// CancelableNodeEventArgs.
        /// </summary>
        private UltraTreeNode treeNode;

        /// <summary>
        /// Initializes a new <see cref="NodeEventArgs"/>.
        /// </summary>
        /// <param name="treeNode">The <see cref="UltraTreeNode"/> representing the node being passed into the event.</param>
        public NodeEventArgs(UltraTreeNode treeNode)
        {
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
