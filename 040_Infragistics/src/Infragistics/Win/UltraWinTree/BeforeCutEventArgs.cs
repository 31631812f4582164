using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforeCut"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeCut"/>
    /// </remarks>
    [ComVisible(true)]
	public class BeforeCutEventArgs : CancelableNodesEventArgs
    {
        /// <summary>
        /// Initializes a new <see cref="BeforeCutEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public BeforeCutEventArgs(SelectedNodesCollection nodes) : base(nodes) { }
    }
}
