/*
 * Dialog for picking one debug host row. OK stays disabled until a row is selected, and
 * double-clicking a row closes the dialog with an OK result, just as pressing OK would.
 */
namespace Zendelor.AddIn.AddInManager
{
   using System;
   using System.Windows.Forms;

   [System.Runtime.InteropServices.ComVisible(false)]
   internal partial class SelectDebugHostForm : Form
   {
      public SelectDebugHostForm()
      {
         InitializeComponent();
         this.btOK.Enabled = false;
      }

      #region Event handlers

      private void listHosts_SelectedIndexChanged(object sender, EventArgs e)
      {
         if (this.listHosts.SelectedItems.Count > 0)
            this.btOK.Enabled = true;
         else
            this.btOK.Enabled = false;
      }

      private void SelectDebugHostForm_Shown(object sender, EventArgs e)
      {
         // Turning TopMost on and then off raises the window above others once, without pinning it
         // on top while the user works elsewhere.
         this.TopMost = true;
         this.BringToFront();
         this.TopMost = false;
      }

      private void listHosts_MouseDoubleClick(object sender, MouseEventArgs e)
      {
         // GetItemAt returns null when the double click lands on empty space below the rows, so
         // the dialog stays open in that case.
         ListViewItem hitItem = this.listHosts.GetItemAt(e.X, e.Y);

         if (hitItem != null)
            this.DialogResult = DialogResult.OK;
      }

      #endregion
   }
}
