// The designer half of CheckClassNameDialog, which is in no folder: the controls the dialog's code uses.
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    partial class CheckClassNameDialog
    {
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.label1 = new System.Windows.Forms.Label();
            this.txtFolderName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtClassName = new System.Windows.Forms.TextBox();
            this.cmdOk = new System.Windows.Forms.Button();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Size = new System.Drawing.Size(80, 20);
            this.label1.Text = "Folder name:";
            this.txtFolderName.Location = new System.Drawing.Point(100, 12);
            this.txtFolderName.Size = new System.Drawing.Size(220, 20);
            this.txtFolderName.ReadOnly = true;
            this.label2.Location = new System.Drawing.Point(12, 45);
            this.label2.Size = new System.Drawing.Size(80, 20);
            this.label2.Text = "Class name:";
            this.txtClassName.Location = new System.Drawing.Point(100, 42);
            this.txtClassName.Size = new System.Drawing.Size(220, 20);
            this.txtClassName.TextChanged += new System.EventHandler(this.txtClassName_TextChanged_1);
            this.cmdOk.Location = new System.Drawing.Point(164, 76);
            this.cmdOk.Size = new System.Drawing.Size(75, 23);
            this.cmdOk.Text = "OK";
            this.cmdOk.Click += new System.EventHandler(this.cmdOk_Click);
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdCancel.Location = new System.Drawing.Point(245, 76);
            this.cmdCancel.Size = new System.Drawing.Size(75, 23);
            this.cmdCancel.Text = "Cancel";
            this.AcceptButton = this.cmdOk;
            this.CancelButton = this.cmdCancel;
            this.ClientSize = new System.Drawing.Size(334, 110);
            this.Controls.AddRange(new System.Windows.Forms.Control[] { this.label1, this.txtFolderName, this.label2, this.txtClassName, this.cmdOk, this.cmdCancel });
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Check class name";
            this.Load += new System.EventHandler(this.CheckClassNameDialog_Load);
            this.Activated += new System.EventHandler(this.CheckClassNameDialog_Activated);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
