using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.AfterCopy"/>, <see cref="UltraTree.AfterCut"/>, and <see cref="UltraTree.AfterPaste"/> events.
    /// </summary>
    [ComVisible(true)]
    public class NodesEventArgs : System.EventArgs
    {
        /// <summary>
        /// Stored as given with no null check; the property returns this same instance.
        /// </summary>
        private SelectedNodesCollection nodes;

        /// <summary>
        /// Initializes a new <see cref="NodesEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public NodesEventArgs(SelectedNodesCollection nodes)
        {
            this.nodes = nodes;
        }
        /// <summary>
        /// The <see cref="SelectedNodesCollection"/> object that contains the nodes that are being passed into the event.
        /// </summary>
        public SelectedNodesCollection Nodes
        {
            get { return this.nodes; }
        }
    }
}
