using System.Runtime.InteropServices;


namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.AfterCut"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.AfterCut"/>
    /// </remarks>
    [ComVisible(true)]
	public class AfterCutEventArgs : NodesEventArgs
    {
        /// <summary>
        /// Initializes a new <see cref="AfterCutEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public AfterCutEventArgs(SelectedNodesCollection nodes) : base(nodes) { }
    }
}
