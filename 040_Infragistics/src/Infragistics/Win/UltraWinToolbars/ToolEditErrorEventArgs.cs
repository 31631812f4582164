using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when an error occurs updating the value of the <see cref="EditorTool"/>.
    /// </summary>
    [ComVisible(true)]
    public class ToolEditErrorEventArgs : ToolEventArgs
    {
		private bool forceExit;
		private bool stayInEditMode;
		private bool restoreOriginalValue;
		private string errorMessage;
		private Exception exception;
        /// <summary>
        /// This is the only field given a non-default start. Unless a handler clears it, the
        /// message is shown, while StayInEditMode and RestoreOriginalValue start false.
        /// </summary>
        private bool showErrorMessage = true;
        private bool cancelingEditMode;

        /// <summary>
        /// Initializes a new <see cref="ToolEditErrorEventArgs"/>
        /// </summary>
		/// <param name="tool"><see cref="ToolBase"/> object that raised the error</param>
        /// <param name="exception">The <see cref="Exception"/> that occurred.</param>
        /// <param name="forceExit">Indicates that the event was raised due to the editor tool being removed or the editor being hidden,
		/// configurable via <see cref="UltraToolbarsManager.ToolEditError"/></param>
        /// <param name="errorMessage">Message displayed to the user if no event handler is provided</param>
		/// <param name="cancelingEditMode">Indicated that the event was raised because escape was pressed or <see cref="AutoEditBeginAction"/> was cancel</param>
        public ToolEditErrorEventArgs(ToolBase tool, bool forceExit, Exception exception, string errorMessage, bool cancelingEditMode)
            : base(tool)
        {
			// The parameter order differs from the documentation order. forceExit comes before
			// exception, and stayInEditMode and restoreOriginalValue are never set here.
			this.forceExit = forceExit;
			this.exception = exception;
			this.errorMessage = errorMessage;
            this.cancelingEditMode = cancelingEditMode;
        }

		/// <summary>
		/// Gets a value indicating whether canceling edit mode action caused the event to be raised, configure in the <see cref="UltraToolbarsManager.ToolEditError"/>.
		/// </summary>
		public bool CancelingEditMode
		{
			get { return this.cancelingEditMode; }
		}

		/// <summary>
		/// Returns the <see cref="Exception"/> that occurred when attempting to update the value of the editor; This is configure in the <see cref="UltraToolbarsManager.ToolEditError"/>.
		/// </summary>
		public Exception Exception
		{
			get	{ return this.exception; }
		}

		/// <summary>
		/// Message displayed to the user if no event handler is provided; This is configure in the <see cref="UltraToolbarsManager.ToolEditError"/>.
		/// </summary>
		public string ErrorText
		{
			// ErrorText is backed by errorMessage. Setting it replaces the message shown to the
			// user.
			get { return this.errorMessage; }
			set { this.errorMessage = value; }
		}

        /// <summary>
        /// Forces the editor to exit, configure in the <see cref="UltraToolbarsManager.ToolEditError"/>.
        /// </summary>
        public bool ForceExit
        {
			// Read-only. It reflects why the error arose, and a handler cannot change it.
			get { return this.forceExit; }
        }

        /// <summary>
        /// Determines whether the original value of the control should be restored when exiting the edit mode, configure in the <see cref="UltraToolbarsManager.ToolEditError"/>.
        /// </summary>
        public bool RestoreOriginalValue
        {
			get	{ return this.restoreOriginalValue; }
            set { this.restoreOriginalValue = value; }
        }

		/// <summary>
		/// Determines whether the error message should be displayed to the user
		/// </summary>
		public bool ShowErrorMessage
		{
			get	{ return this.showErrorMessage; }
			set { this.showErrorMessage = value; }
		}

		/// <summary>
		/// Determines whether the <see cref="EditorTool"/> should remain in edit mode or not.
		/// </summary>
		public bool StayInEditMode
		{
			// Starts false. A handler sets it to true to keep the editor in edit mode after the
			// error.
			get	{ return this.stayInEditMode; }
			set { this.stayInEditMode = value; }
		}
    }
}
