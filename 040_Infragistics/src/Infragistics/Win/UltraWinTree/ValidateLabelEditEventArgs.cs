using System.Diagnostics.CodeAnalysis;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
	/// <summary>
	/// <p class="body">This event is generated after the user has modified the text in an <see cref="Infragistics.Win.UltraWinTree.UltraTreeNode"/>
	/// and the node is attempting to exit the edit mode. (See: <see cref="UltraTreeNode.BeginEdit"/>).</p>
	/// <p class="body">The event is useful for validating the node's text before the editing is terminated.</p>
	/// </summary>
	/// <seealso cref="UltraTree.ValidateLabelEdit"/>
	[ SuppressMessage("Microsoft.Usage", "CA2240", Justification = "Generated Code" ) ]
[ System.Runtime.InteropServices.ComVisible(true) ]
	public class ValidateLabelEditEventArgs : CancelEventArgs
	{
		/// <summary>
		/// Writable through LabelEditText, so a handler can replace the text that leaves edit mode.
		/// </summary>
		private string			labelEditText;
		/// <summary>
		/// Read-only, so the pre-edit text stays available for comparison or restoring.
		/// </summary>
		private string			originalText;
		private UltraTreeNode   node;
		/// <summary>
		/// Starts false; a handler sets it to keep the node editing without cancelling the event
		/// itself.
		/// </summary>
		private bool			stayInEditMode;

		/// <summary>
		/// Initializes a new instance of the ValidateLabelEditEventArgs class.
		/// </summary>
		public ValidateLabelEditEventArgs ( string labelEditText, string originalText, UltraTreeNode node ) 
		{	
			// None of the three arguments is null-checked.
			this.labelEditText = labelEditText;
			this.originalText  = originalText;
			this.node          = node;
		}

		/// <summary>
		/// Gets or sets the modified text.
		/// </summary>
		public string LabelEditText
		{
			get
			{
				return this.labelEditText;
			}
			set
			{
				this.labelEditText = value;
			}
		}

		/// <summary>
		/// Gets the node's original text.
		/// </summary>
		public string OriginalText { get { return this.originalText; } }

		/// <summary>
		/// Gets or sets a value indicating whether the node should stay in edit mode.
		/// </summary>
		public bool StayInEditMode
		{
			get
			{
				return this.stayInEditMode;
			}
			set
			{
				this.stayInEditMode = value;
			}
		}

        /// <summary>
        /// Gets the <see cref="UltraTreeNode"/> that is being edited.
        /// </summary>
		public UltraTreeNode Node { get { return this.node; } } 
	}
}
