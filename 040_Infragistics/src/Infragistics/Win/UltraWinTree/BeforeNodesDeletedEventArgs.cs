using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforeNodesDeleted"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeNodesDeleted"/>
    /// </remarks>
    [ComVisible(true)]
	public class BeforeNodesDeletedEventArgs : CancelEventArgs
    {
        /// <summary>
        /// The array is held by reference without a null check. The property has no setter, but its
        /// elements can still be changed.
        /// </summary>
        private UltraTreeNode[] nodes;
        /// <summary>
        /// Starts as the caller's choice. A handler can switch the confirmation prompt on or off,
        /// independently of Cancel.
        /// </summary>
        private bool displayPromptMsg;

        /// <summary>
        /// Initializes a new <see cref="BeforeNodesDeletedEventArgs"/>.
        /// </summary>
        /// <param name="nodes">An array of <see cref="UltraTreeNode"/> objects that represent the nodes that are being deleted.</param>
        /// <param name="displayPromptMsg">A boolean value that determines whether or not a delete confirmation dialog box should be displayed.</param>
        public BeforeNodesDeletedEventArgs(UltraTreeNode[] nodes, bool displayPromptMsg)
        {
            this.nodes = nodes;
            this.displayPromptMsg = displayPromptMsg;
        }
        /// <summary>
        /// Gets an array of <see cref="UltraTreeNode"/> objects that represent the nodes that are being deleted.
        /// </summary>
        public UltraTreeNode[] Nodes
        {
            get { return this.nodes; }
        }

        /// <summary>
        /// Gets or sets a boolean value that determines whether or not a delete confirmation dialog box should be displayed.
        /// </summary>
        public bool DisplayPromptMsg
        {
            get { return this.displayPromptMsg; }
            set { this.displayPromptMsg = value; }
        }
    }
}
