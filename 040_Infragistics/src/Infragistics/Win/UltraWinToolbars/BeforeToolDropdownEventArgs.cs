using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the cancelable event that is raised before a tool is dropped down to provide a convenient place to make any changes before the tool is shown.
    /// </summary>
    [ComVisible(true)]
    public class BeforeToolDropdownEventArgs : CancelableToolEventArgs
    {
		/// <summary>
		/// Kept exactly as passed. The constructor does not check it, so SourceControl returns
		/// whatever the raiser supplied, including null.
		/// </summary>
		private Control sourceControl;

        /// <summary>
        /// Initializes a new <see cref="BeforeToolDropdownEventArgs"/>
        /// </summary>
		/// <param name="tool"><see cref="ToolBase"/> object that raised the event</param>
		/// <param name="sourceControl"><see cref="Control"/> that the tool is being displayed on. This can be an <see cref="UltraToolbar"/>, a <see cref="UltraMenuBar"/>, a <see cref="ContextMenu"/> or an <see cref="UltraPopupMenu"/></param>

		public BeforeToolDropdownEventArgs(ToolBase tool, Control sourceControl) : base(tool)
        {
			// Set only here. SourceControl has no setter, so handlers cannot redirect the
			// drop-down to another control.
			this.sourceControl = sourceControl;
        }

        /// <summary>
        /// Returns the <see cref="Control"/> for the toolbar that the <see cref="ToolBase"/> is being displayed on
        /// </summary>
        public Control SourceControl
        {
			get { return this.sourceControl; }
        }
    }
}
