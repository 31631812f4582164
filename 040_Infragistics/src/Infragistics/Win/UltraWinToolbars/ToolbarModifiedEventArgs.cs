using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the ToolbarModified event of the <see cref="UltraToolbarsManager"/>
    /// </summary>
    [ComVisible(true)]
    public class ToolbarModifiedEventArgs : ToolbarEventArgs
    {
        /// <summary>
        /// The property summary calls this a bitwise flag value, so one event may carry several
        /// changes. Test individual bits rather than comparing for equality.
        /// </summary>
        ToolbarChangeType toolbarChangeType;

        /// <summary>
        /// Initializes a new <see cref="ToolbarModifiedEventArgs"/>
        /// </summary>
        /// <param name="toolbar">The toolbar that has been modified</param>
        /// <param name="toolbarChangeType">The <see cref="ToolbarChangeType"/> parameters that triggered the event</param>
        public ToolbarModifiedEventArgs(UltraToolbar toolbar, ToolbarChangeType toolbarChangeType)
            : base(toolbar)
        {
            this.toolbarChangeType = toolbarChangeType;
        }

        /// <summary>
        /// Returns bitwise flag representing the changes that have been made to the toolbar
        /// </summary>
        public ToolbarChangeType ToolbarChangeType
        {
            get { return this.toolbarChangeType; }
        }
    }
}
