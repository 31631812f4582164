using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.PasteError"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.PasteError"/>
    /// </remarks>
    [ComVisible(true)]
	public class PasteErrorEventArgs : NodesEventArgs
    {
        private System.Exception exception;
        /// <summary>
        /// Defaults to true, so the error message is shown unless a handler sets
        /// DisplayErrorMessage to false.
        /// </summary>
        private bool displayErrorMessage = true;

        /// <summary>
        /// Initializes a new <see cref="PasteErrorEventArgs"/>.
        /// </summary>
        /// <param name="nodes">The nodes that are being passed into the event.</param>
        /// <param name="exception">The exception that was unhandled.</param>
        public PasteErrorEventArgs(SelectedNodesCollection nodes, System.Exception exception)
            : base(nodes)
        {
            // Stored without a null check and exposed read-only.
            this.exception = exception;
        }

        /// <summary>
        /// Gets the Exception object that was unhandled.
        /// </summary>
        public System.Exception Exception
        {
            get { return this.exception; }
        }

        /// <summary>
        /// Gets or sets whether to automatically display an error message.
        /// </summary>
        public bool DisplayErrorMessage
        {
            get { return this.displayErrorMessage; }
            set { this.displayErrorMessage = value; }
        }
    }    
}
