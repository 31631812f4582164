using System.Runtime.InteropServices;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the TearawayToolbarCreated event of the <see cref="UltraToolbarsManager"/>
    /// </summary>
    [ComVisible(true)]
    public class TearawayToolbarCreatedEventArgs : ToolbarEventArgs
    {
        /// <summary>
        /// Starts with the value the raiser passes. A handler may overwrite it before the torn-off
        /// toolbar is used.
        /// </summary>
        private bool destroyOnClose;

        /// <summary>
        /// Contains the arguments for the TearawayToolbarCreated event of the <see cref="UltraToolbarsManager"/>
        /// </summary>
        /// <param name="toolbar"><see cref="UltraToolbar"/> being torn off</param>
        /// <param name="destroyOnClose">Configures whether the new <see cref="UltraToolbar"/> should be destroyed when it is closed or if the original toolbar should be restored and used in its place</param>
        public TearawayToolbarCreatedEventArgs(UltraToolbar toolbar, bool destroyOnClose)
            : base(toolbar)
        {
            this.destroyOnClose = destroyOnClose;
        }

        /// <summary>
        /// Configures whether the new <see cref="UltraToolbar"/> should be destroyed when it is closed or if the original toolbar should be restored and used in its place
        /// </summary>
        public bool DestroyOnClose
        {
            get { return this.destroyOnClose; }
            // This is the only writable member. After the handler returns, the current value
            // decides between destroying the new toolbar and restoring the original.
            set { this.destroyOnClose = value; }
        }
    }
}
