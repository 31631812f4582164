using System;
using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when a <see cref="RibbonGroup"/> is being created, destroyed, or changed.
    /// </summary>
    [ComVisible(true)]
    public class RibbonGroupEventArgs : EventArgs
    {
        /// <summary>
        /// One args type serves creation, destruction and change events. Nothing here says which
        /// occurred, so that depends on the event being handled.
        /// </summary>
        private RibbonGroup group;

        /// <summary>
        /// Initializes a new <see cref="RibbonGroupEventArgs"/>
        /// </summary>
        /// <param name="group">The <see cref="RibbonGroup"/> that was created, destroyed, or changed.</param>
        public RibbonGroupEventArgs(RibbonGroup group)
            : base()
        {
            this.group = group;
        }

        /// <summary>
        /// Returns the <see cref="RibbonGroup"/> that was created, destroyed, or changed.
        /// </summary>
        public RibbonGroup Group
        {
            // Read-only. The group is fixed when the args are built.
            get { return this.group; }
        }
    }
}
