using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for common events related to task pane toolbars
    /// </summary>
    [ComVisible(true)]
    public class TaskPaneToolbarEventArgs : EventArgs
    {
        /// <summary>
        /// Not derived from ToolbarEventArgs. It exposes the task pane only through TaskPaneToolbar
        /// and has no Toolbar property.
        /// </summary>
        private UltraTaskPaneToolbar taskPane;

        /// <summary>
        /// Initializes a new <see cref="TaskPaneToolbarEventArgs"/>
        /// </summary>
        /// <param name="toolbar">The task pane toolbar that has the event</param>
        public TaskPaneToolbarEventArgs(UltraTaskPaneToolbar toolbar)
        {
            this.taskPane = toolbar;
        }

        /// <summary>
        /// Returns the task pane toolbar that has been created, destroyed, or modified.
        /// </summary>
        public UltraTaskPaneToolbar TaskPaneToolbar
        {
            get { return this.taskPane; }
        }
    }
}
