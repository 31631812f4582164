using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised after a tool is dropped down.
    /// </summary>
    [ComVisible(true)]
    public class ToolDropdownEventArgs : ToolEventArgs
    {
		/// <summary>
		/// Unlike BeforeToolDropdownEventArgs, this is not cancelable. It reports the drop-down
		/// after it has happened, with the same SourceControl meaning.
		/// </summary>
		private Control sourceControl;
        
        /// <summary>
        /// Initializes a new <see cref="ToolDropdownEventArgs"/>
        /// </summary>
		/// <param name="tool"><see cref="ToolBase"/> object that raised the event</param>
		/// <param name="sourceControl"><see cref="Control"/> that the tool is being displayed on. This can be an <see cref="UltraToolbar"/>, a <see cref="UltraMenuBar"/>, a <see cref="ContextMenu"/> or an <see cref="UltraPopupMenu"/></param>

		public ToolDropdownEventArgs(ToolBase tool, Control sourceControl) : base(tool)
        {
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
