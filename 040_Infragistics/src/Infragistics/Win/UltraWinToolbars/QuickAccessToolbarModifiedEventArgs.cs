using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the <see cref="UltraToolbarsManager.QuickAccessToolbarModified"/> event.
    /// </summary>
    [ComVisible(true)]
    public class QuickAccessToolbarModifiedEventArgs : EventArgs
    {
        private QuickAccessToolbarChangeType quickAccessToolbarChangeType;
        /// <summary>
        /// tool stays null when the single-argument constructor is used. It is set only when the
        /// change concerns a specific tool.
        /// </summary>
        private ToolBase tool;

        /// <summary>
        /// Initializes a new <see cref="QuickAccessToolbarModifiedEventArgs"/> instance
        /// </summary>
        /// <param name="quickAccessToolbarChangeType">The type of change that has occurred on the <see cref="UltraToolbarsManager.QuickAccessToolbar"/>.</param>
        public QuickAccessToolbarModifiedEventArgs(QuickAccessToolbarChangeType quickAccessToolbarChangeType)
            : this(quickAccessToolbarChangeType, null)
        { }

        /// <summary>
        /// Initializes a new <see cref="QuickAccessToolbarModifiedEventArgs"/> instance
        /// </summary>
        /// <param name="quickAccessToolbarChangeType">The type of change that has occurred on the <see cref="UltraToolbarsManager.QuickAccessToolbar"/>.</param>
        /// <param name="tool">The <see cref="ToolBase"/> affected by the change, when applicable</param>
        public QuickAccessToolbarModifiedEventArgs(QuickAccessToolbarChangeType quickAccessToolbarChangeType, ToolBase tool)
        {
            this.quickAccessToolbarChangeType = quickAccessToolbarChangeType;
            this.tool = tool;
        }

        /// <summary>
        /// The <see cref="QuickAccessToolbarChangeType"/> that describes the type of change being done, not always set.
        /// </summary>
        public QuickAccessToolbarChangeType QuickAccessToolbarChangeType
        {
            // Read-only. Both constructors set it from their first argument.
            get { return this.quickAccessToolbarChangeType; }
        }

        /// <summary>
        /// The <see cref="ToolBase"/> being affected by the change, this may be null if the property is not applicable to the event being raised.
        /// </summary>
        public ToolBase Tool
        {
            // This is null whenever the single-argument constructor was used. Handlers must check
            // it before use.
            get { return this.tool; }
        }
    }
}
