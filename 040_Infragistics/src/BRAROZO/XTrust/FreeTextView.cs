/*
 * Declares a user control built on the Infragistics UltraUserControl base. It holds a picture box,
 * three panels, a button, a SelectedArea object, a string field meant for clipboard text and a
 * status bar panel. Only fields appear in the class.
 */
#region Using Directives
using System.ComponentModel;
using Com.BrarozoGroup.MW.Common;
using System.Windows.Forms;
using Zendelor;
using Infragistics.Win.UltraWinExplorerBar;
using Infragistics;
using Infragistics.Win;
using Xclassify.SegregateUtility;
using Microsoft.VisualBasic;
using Brarozo.CmSecurity;
using Microsoft.VisualBasic.Compatibility.VB6;
using Brarozo.CAT.TextProcessors;
using BRAROZO.Xclassify.InfoRetrieval;
using X4DViewer;
using Brarozo.CmSecurity.BatesStamp;
#endregion

namespace BRAROZO.XTrust
{
    /// <summary>
    /// Summary description for FreeTextView.
    /// </summary>
    public class FreeTextView : Infragistics.Win.Misc.UltraUserControl
    {
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;

        private System.ComponentModel.IContainer components;
        System.Windows.Forms.Button btnCopyImage;
        SelectedArea oSelectedArea = new SelectedArea();
        /// <summary>
        /// Starts as an empty string rather than null, so code that reads it before any assignment
        /// gets a zero-length string.
        /// </summary>
        string m_sClipboardText = "";
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.StatusBarPanel TxtViewPanelPageCount;
    }
}
