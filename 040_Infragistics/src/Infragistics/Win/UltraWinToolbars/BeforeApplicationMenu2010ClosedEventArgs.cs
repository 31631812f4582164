using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// The setup used by the <see cref="UltraToolbarsManager.BeforeApplicationMenu2010Closed"/> event.
    /// </summary>
    [ComVisible(true)]
    public class BeforeApplicationMenu2010ClosedEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Initializes a new event
        /// </summary>
        public BeforeApplicationMenu2010ClosedEventArgs()
            : base()
        {
        }
    }
}
