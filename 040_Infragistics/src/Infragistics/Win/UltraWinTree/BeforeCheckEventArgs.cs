using System.Runtime.InteropServices;
using System.Windows.Forms;


namespace Infragistics.Win.UltraWinTree
{ 
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforeCheck"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeCheck"/>
    /// </remarks>
    [ComVisible(true)]
	public class BeforeCheckEventArgs : CancelableNodeEventArgs
    {
        /// <summary>
        /// Not set by the constructor, so it starts as CheckState.Unchecked, the enum's zero value,
        /// until assigned.
        /// </summary>
        private CheckState newValue;

        /// <summary>
        /// Initializes a new <see cref="BeforeCheckEventArgs"/>.
        /// </summary>
        /// <param name="treeNode">The <see cref="UltraTreeNode"/> representing the node being passed in the event.</param>
        public BeforeCheckEventArgs(UltraTreeNode treeNode) : base(treeNode) {}

        /// <summary>
        /// Gets or sets the new check state.
        /// </summary>
        public CheckState NewValue
        {
            get { return this.newValue; }
            set { this.newValue = value; }
        }
    }
}
