/*
 * Builds a fixed-size Yes, No, Cancel dialog in code and records the closing button in
 * m_DialogResult, not in the form's own DialogResult.
 */
using System;
using System.Windows.Forms;

namespace Zendelor.AddIn.AddInManager
{
   /// <summary>
   /// Asks whether the changed add-in sources are saved before the IDE closes: Yes saves, No discards, Cancel keeps
   /// the IDE open (AddInIDEEnvironment.CloseIDE).
   /// </summary>
   internal class SaveChangesForm : Form
   {
      /// <summary>
      /// Starts as Cancel, so closing the window without a button reads as Cancel.
      /// </summary>
      internal DialogResult m_DialogResult = DialogResult.Cancel;
      internal Button btYes;
      internal Button btNo;
      internal Button btCancel;

      public SaveChangesForm()
      {
         Text = "Add-in";
         FormBorderStyle = FormBorderStyle.FixedDialog;
         StartPosition = FormStartPosition.CenterScreen;
         MinimizeBox = MaximizeBox = false;
         ClientSize = new System.Drawing.Size(330, 90);
         Controls.Add(new Label { Text = "Save the changes of the add-in?", Left = 12, Top = 12, Width = 300 });
         // Buttons at 12, 117 and 222, each 95 wide, leave 10-pixel gaps.
         btYes = AddButton("Yes", DialogResult.Yes, 12);
         btNo = AddButton("No", DialogResult.No, 117);
         btCancel = AddButton("Cancel", DialogResult.Cancel, 222);
      }

      private Button AddButton(string text, DialogResult result, int left)
      {
         Button b = new Button { Text = text, Left = left, Top = 50, Width = 95 };
         // The result is stored before Close, so callers read it after the form shuts.
         b.Click += (s, e) => { m_DialogResult = result; Close(); };
         Controls.Add(b);
         return b;
      }
   }
}
