using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Provides information for the <see cref="UltraTree.BeforeSelect"/> event.
    /// </summary>
    /// <remarks>
    /// <seealso cref="UltraTree.BeforeSelect"/>
    /// </remarks>
    [ComVisible(true)]
	public class BeforeSelectEventArgs : CancelEventArgs
    {
        #region Private Vars

        /// <summary>
        /// Fixed at construction; only the range-selection flag below can change afterwards.
        /// </summary>
        private SelectedNodesCollection	newSelections;
		/// <summary>
		/// Defaults to false, so a range selection leaves collapsed descendants out unless the
		/// two-argument constructor or a handler turns it on.
		/// </summary>
		private bool includeCollapsedDescendantsOnRangeSelection = false;
        #endregion Private Vars

        #region Constructor
        /// <summary>
        /// Initializes a new <see cref="BeforeSelectEventArgs"/>.
        /// </summary>
        /// <param name="newSelections">The <see cref="SelectedNodesCollection"/> representing the new selections being passed in the event.</param>
        public BeforeSelectEventArgs(SelectedNodesCollection newSelections)
        {
            this.newSelections = newSelections;
        }
        /// <summary>
        /// Initializes a new <see cref="BeforeSelectEventArgs"/>.
        /// </summary>
        /// <param name="newSelections">The <see cref="SelectedNodesCollection"/> representing the new selections being passed in the event.</param>
        /// <param name="includeCollapsedDescendantsOnRangeSelection">A boolean value indicating whether the selection should include collapsed descendents or not.</param>
        public BeforeSelectEventArgs(SelectedNodesCollection newSelections, bool includeCollapsedDescendantsOnRangeSelection)
			: this(newSelections)

        {
			// The chained constructor stores newSelections first, then this assignment overrides
			// the false default.
			this.includeCollapsedDescendantsOnRangeSelection = includeCollapsedDescendantsOnRangeSelection;
        }
        #endregion Constructor

        #region Properties

        #region Public
        /// <summary>
        /// Gets the <see cref="SelectedNodesCollection"/> object that contains the objects that are getting selected.
        /// </summary>
        public SelectedNodesCollection NewSelections
        {
            get { return this.newSelections; }
        }
		/// <summary>
		/// Gets or sets whether the selection should include collapsed descendents or not. The default value is <b>false</b>.<br />
		/// <seealso cref="UltraTree.ExpandRelationshipBehavior"/>
        /// <seealso cref="UltraTree.ExpandParentDescendantsBehavior"/>
		/// </summary>
		/// <remarks>Since <see cref="UltraTreeNode"/>s can be bound to a data set, it is not possible to know if the nodes that are collapsed under a node that is in our selection range should be selected or not selected. 
		/// <p class="body"> First of all, a parent node might have a few thousand child nodes and when the user is selecting with shift, which then would add all the collapsed child nodes to the selection, the UI might hang if we add all those nodes to the selection. Note that is only an issue when nodes are databound since we need to iterate through all the nodes regardless of the expansion state to select them and check for expansion states.</p> 
		/// <p class="body"> Secondly, it might not be desirable for the user to have cells of nodes that are collapsed and not visible selected. It might lead to confusion.</p></remarks>
		public bool IncludeCollapsedDescendantsOnRangeSelection
		{
			get { return includeCollapsedDescendantsOnRangeSelection; }
			// Setting true can pull every collapsed descendant in the range into the selection,
			// which with bound nodes means walking all of them.
			set { includeCollapsedDescendantsOnRangeSelection = value; }
		}
        #endregion Public

        #endregion Properties
    }
}
