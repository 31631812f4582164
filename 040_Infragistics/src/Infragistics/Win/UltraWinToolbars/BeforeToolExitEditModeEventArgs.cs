using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the cancelable event that is raised before the <see cref="EditorTool"/> exits edit mode.
    /// </summary>
    [ComVisible(true)]
    public class BeforeToolExitEditModeEventArgs : CancelableToolEventArgs
    {
		/// <summary>
		/// forceExit and cancelingEditMode are fixed at construction and exposed read-only. Only
		/// RestoreOriginalValue can be changed by a handler.
		/// </summary>
		private bool forceExit;
		private bool cancelingEditMode;
		private bool restoreOriginalValue;

        /// <summary>
        /// Initializes a new <see cref="BeforeToolExitEditModeEventArgs"/>
        /// </summary>
		/// <param name="editorTool"><see cref="ToolBase"/> object that raised the event</param>
        /// <param name="forceExit">Indicates that the event was raised due to the editor tool being removed or the editor being hidden.</param>
		/// <param name="cancelingEditMode">Indicated that the event was raised because escape was pressed or <see cref="AutoEditBeginAction"/> was cancel</param>
        public BeforeToolExitEditModeEventArgs(ToolBase editorTool, bool forceExit, bool cancelingEditMode)
            : base(editorTool)
        {
			this.forceExit = forceExit;
			this.cancelingEditMode = cancelingEditMode;
            // This is the same as the field default. Handlers must set RestoreOriginalValue to
            // true to ask for the original value back.
            this.restoreOriginalValue = false;
        }

        /// <summary>
        /// Forces the editor to exit, configure in the <see cref="UltraToolbarsManager.BeforeToolExitEditMode"/>.
        /// </summary>
        public bool ForceExit
        {
			get { return this.forceExit; }
        }

		/// <summary>
		/// Gets a value indicating whether canceling edit mode action caused the event to be raised, configure in the <see cref="UltraToolbarsManager.BeforeToolExitEditMode"/>.
		/// </summary>
		public bool CancelingEditMode
		{
			get	{ return this.cancelingEditMode; }
		}

        /// <summary>
        /// Determines whether the original value of the control should be restored when exiting the edit mode, configure in the <see cref="UltraToolbarsManager.BeforeToolExitEditMode"/>.
        /// </summary>
        public bool RestoreOriginalValue
        {
            // The value starts false for every instance, so restoring only happens when a handler
            // opts in.
            get { return this.restoreOriginalValue; }
            set { this.restoreOriginalValue = value; }
        }
    }
}
