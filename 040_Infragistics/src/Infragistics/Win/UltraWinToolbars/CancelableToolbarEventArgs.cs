using System.Runtime.InteropServices;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the cancelable event that is raised before a toolbar is shown.
    /// </summary>
    [ComVisible(true)]
    public class CancelableToolbarEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Cancel comes from CancelEventArgs and starts false. The toolbar is fixed at construction
        /// and has no setter.
        /// </summary>
        private UltraToolbar toolbar;

        /// <summary>
        /// Initializes a new <see cref="CancelableToolbarEventArgs"/>
        /// </summary>
        /// <param name="toolbar">The <see cref="UltraToolbar"/> being shown</param>
        public CancelableToolbarEventArgs(UltraToolbar toolbar)
        {
            this.toolbar = toolbar;
        }

        /// <summary>
        /// Returns the <see cref="UltraToolbar"/> that is being shown
        /// </summary>
        public UltraToolbar Toolbar
        {
            get { return this.toolbar; }
        }
    }
}
