using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for common events related to toolbars
    /// </summary>
    [ComVisible(true)]
    public class ToolbarEventArgs : EventArgs
    {
        /// <summary>
        /// Base of TearawayToolbarCreatedEventArgs and ToolbarModifiedEventArgs. The toolbar is
        /// fixed at construction.
        /// </summary>
        private UltraToolbar toolbar;

        /// <summary>
        /// Initializes a new <see cref="ToolbarEventArgs"/>
        /// </summary>
        /// <param name="toolbar">The toolbar that has been created, destroyed, or modified</param>
        public ToolbarEventArgs(UltraToolbar toolbar)
        {
            this.toolbar = toolbar;
        }

        /// <summary>
        /// Returns the toolbar that as been created, destroyed, or modified.
        /// </summary>
        public UltraToolbar Toolbar
        {
            get { return this.toolbar; }
        }
    }
}
