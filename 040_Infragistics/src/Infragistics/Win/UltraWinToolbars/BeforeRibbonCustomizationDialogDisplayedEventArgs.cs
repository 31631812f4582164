using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Set of arguments for the <see cref="UltraToolbarsManager"/>.<see cref="UltraToolbarsManager.BeforeRibbonCustomizationDialogDisplayed"/> event
    /// </summary>
    [ComVisible(true)]
    public class BeforeRibbonCustomizationDialogDisplayedEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Fixed at construction. Handlers can only cancel the dialog through the inherited Cancel,
        /// not change its type.
        /// </summary>
        private RibbonCustomizationType ribbonCustomizationType;
        
        /// <summary>
        /// Intializes a new event-arg instance
        /// </summary>
        public BeforeRibbonCustomizationDialogDisplayedEventArgs(RibbonCustomizationType ribbonCustomizationType)
        {
            this.ribbonCustomizationType = ribbonCustomizationType;
        }

        /// <summary>
        /// The <see cref="RibbonCustomizationType"/> of dialog about to be displayed
        /// </summary>
        public RibbonCustomizationType RibbonCustomizationType
        {
            get { return this.ribbonCustomizationType; }
        }
    }

    /// <summary>
    /// Set of arguments for the <see cref="UltraToolbarsManager"/>.<see cref="UltraToolbarsManager.AfterRibbonCustomizationDialogClosed"/> event
    /// </summary>
    [ComVisible(true)]
    public class AfterRibbonCustomizationDialogClosedEventArgs : EventArgs
    {
        /// <summary>
        /// This type is not cancelable because the dialog has already closed. The result is
        /// read-only and only reports how it ended.
        /// </summary>
        private DialogResult dialogResult;

        /// <summary>
        /// Intializes a new event-arg instance
        /// </summary>
        public AfterRibbonCustomizationDialogClosedEventArgs(DialogResult dialogResult)
        {
            this.dialogResult = dialogResult;
        }

        /// <summary>
        /// The <see cref="DialogResult"/> of the dialog that was closed
        /// </summary>
        public DialogResult DialogResult
        {
            get { return this.dialogResult; }
        }
    }
}
