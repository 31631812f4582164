using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.AfterCopy"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.AfterCopy"/>
    /// </remarks>
    [ComVisible(true)]
	public class AfterCopyEventArgs : NodesEventArgs
    {
        /// <summary>
        /// Initializes a new <see cref="AfterCopyEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public AfterCopyEventArgs(SelectedNodesCollection nodes) : base(nodes) { }
    }
}
