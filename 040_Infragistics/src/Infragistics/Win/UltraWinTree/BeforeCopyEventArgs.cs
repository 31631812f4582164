using System.Runtime.InteropServices;


namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforeCopy"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeCopy"/>
    /// </remarks>
    [ComVisible(true)]
	public class BeforeCopyEventArgs : CancelableNodesEventArgs
    {
        /// <summary>
        /// Initializes a new <see cref="BeforeCopyEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        public BeforeCopyEventArgs(SelectedNodesCollection nodes) : base(nodes) { }
    }
}
