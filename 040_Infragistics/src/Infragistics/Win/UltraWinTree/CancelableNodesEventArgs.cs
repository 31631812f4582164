using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Use as base class for all cancelable node group events such as BeforeSelect.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeCopy"/>
    /// <seealso cref="UltraTree.BeforeCut"/>
    /// <seealso cref="UltraTree.BeforeSelect"/>
	/// </remarks>
    [ComVisible(true)]
	public class CancelableNodesEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Set only by the constructor and exposed read-only. Handlers may cancel but cannot
        /// replace the collection.
        /// </summary>
        private SelectedNodesCollection nodes;

        /// <summary>
        /// Initializes a new <see cref="CancelableNodesEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public CancelableNodesEventArgs(SelectedNodesCollection nodes)
        {
            // Stored without a null check.
            this.nodes = nodes;
        }

        /// <summary>
        /// Gets the <see cref="SelectedNodesCollection"/> object that contains the nodes that are being passed into the event.
        /// </summary>
        public SelectedNodesCollection Nodes
        {
            get { return this.nodes; }
        }
    }
}
