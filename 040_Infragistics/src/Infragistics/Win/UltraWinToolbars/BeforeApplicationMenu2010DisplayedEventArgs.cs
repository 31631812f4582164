using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// The setup used by the <see cref="UltraToolbarsManager.BeforeApplicationMenu2010Displayed"/> event.
    /// </summary>
    [ComVisible(true)]
    public class BeforeApplicationMenu2010DisplayedEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Typed as PopupToolBase, so any popup tool can be assigned, not only a GalleryTool or
        /// ListTool.
        /// </summary>
        private PopupToolBase activeContentTool;

        /// <summary>
        /// Initializes a new event args
        /// </summary>
        /// <param name="activeContentTool">The <see cref="GalleryTool"/> or <see cref="ListTool"/> whose items are initially to be displayed in the pane area</param>
        public BeforeApplicationMenu2010DisplayedEventArgs(PopupToolBase activeContentTool)
        {
            this.activeContentTool = activeContentTool;
        }

        /// <summary>
        /// Gets or sets the <see cref="GalleryTool"/> or <see cref="ListTool"/> whose items are initially to be displayed in the pane area. Optional.
        /// </summary>
        public PopupToolBase ActiveContentTool
        {
            get { return this.activeContentTool; }
            // A handler can swap the initial content tool or set null, since the setting is
            // optional. Cancel comes from CancelEventArgs.
            set { this.activeContentTool = value; }
        }
    }
}
