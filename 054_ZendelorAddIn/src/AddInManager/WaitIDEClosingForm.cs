/*
 * Window with no control box that shows a replaceable label and a public progress bar, which
 * callers update from outside while they wait.
 */
namespace Zendelor.AddIn.AddInManager
{
    using System.Windows.Forms;

    internal partial class WaitIDEClosingForm : Form
    {
        #region Constructor

        public WaitIDEClosingForm()
        {
            InitializeComponent();
        }

        #endregion

        #region Public methods

        public void SetLabel(string text)
        {
            this.labelWait.Text = text;
        }

        #endregion

        #region Event handlers

        private void WaitForm_Shown(object sender, System.EventArgs e)
        {
            // TopMost is set and never reset, so the window stays above other windows for as long
            // as it is shown.
            this.TopMost = true;
            this.BringToFront();
        }

        #endregion
    }
}
