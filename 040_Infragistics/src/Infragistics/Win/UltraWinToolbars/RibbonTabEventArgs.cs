using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when a <see cref="RibbonTab"/> is being created, destroyed, or changed.
    /// </summary>
    [ComVisible(true)]
    public class RibbonTabEventArgs : EventArgs
    {
        /// <summary>
        /// One args type covers a tab being created, destroyed or changed. The event raised tells
        /// which.
        /// </summary>
        private RibbonTab tab;

        /// <summary>
        /// Initializes a new <see cref="RibbonTabEventArgs"/>
        /// </summary>
        /// <param name="tab">The <see cref="RibbonTab"/> that was created, destroyed, or changed.</param>
        public RibbonTabEventArgs(RibbonTab tab)
            : base()
        {
            this.tab = tab;
        }

        /// <summary>
        /// Returns the <see cref="RibbonTab"/> that was created, destroyed, or changed.
        /// </summary>
        public RibbonTab Tab
        {
            // Read-only. The tab is fixed at construction.
            get { return this.tab; }
        }
    }
}
