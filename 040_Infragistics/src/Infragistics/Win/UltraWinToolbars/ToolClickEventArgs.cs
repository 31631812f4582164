using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when a tool is clicked.
    /// </summary>
    [ComVisible(true)]
    public class ToolClickEventArgs : ToolEventArgs
    {
        private ListToolItem listToolItem;

        /// <summary>
        /// Initializes a new <see cref="ToolClickEventArgs"/>
        /// </summary>
        /// <param name="tool"><see cref="ToolBase"/> object that raised the event</param>
        /// <param name="listToolItem">Will contain a reference to the <see cref="ListToolItem"/> object that represents the item in the list that was clicked for a <see cref="ListTool"/>.</param>
        public ToolClickEventArgs(ToolBase tool, ListToolItem listToolItem)
            : base(tool)
        {
            // Meaningful only for a ListTool click. It is stored unchecked, so for other tools it
            // holds whatever the raiser passed.
            this.listToolItem = listToolItem;
        }

		/// <summary>
		/// Will contain a reference to the <see cref="ListToolItem"/> object that represents the item in the list that was clicked for a <see cref="ListTool"/>.
		/// </summary>
		public ListToolItem ListToolItem
		{
			get { return this.listToolItem; }
		}
    }
}
