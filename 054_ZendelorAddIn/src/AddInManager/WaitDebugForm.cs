/*
 * Dialog shown while waiting for a debug instance; any close of it, whether by Cancel or
 * otherwise, sets m_bCancelWaitForDebugging on the linked AddInIDEEnvironment.
 */
using System;
using System.Windows.Forms;

namespace Zendelor.AddIn.AddInManager
{
    internal partial class WaitDebugForm : Form
    {
        /// <summary>
        /// Must be assigned before the form closes, because both close handlers dereference it.
        /// </summary>
        internal AddInIDEEnvironment m_AddInIDEEnvironment;
        public WaitDebugForm()
        {
            m_AddInIDEEnvironment = null;
            InitializeComponent();
        } 

        public void SetLabel(string text)
        {
            labelWait.Text = text;
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            m_AddInIDEEnvironment.m_bCancelWaitForDebugging = true;
            this.Close();
        }

        private void WaitForm_Shown(object sender, EventArgs e)
        {
            // TopMost keeps the dialog above other windows once it is shown.
            this.TopMost = true;
            this.BringToFront();
        }

        private void WaitForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            m_AddInIDEEnvironment.m_bCancelWaitForDebugging = true;
        }
    }
}
