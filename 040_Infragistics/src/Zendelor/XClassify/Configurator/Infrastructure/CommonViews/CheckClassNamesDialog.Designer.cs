// The designer half of CheckClassNamesDialog, which is in no folder: the controls the dialog's code uses,
// and the grid's data table.
using System.Data;
using System.Windows.Forms;
using Infragistics.Win.UltraWinGrid;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    partial class CheckClassNamesDialog
    {
        private UltraGrid ultraGrid1;

        public CheckClassNamesDialog()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this._dataSource = new DataTable("Folders");
            this._dataSource.Columns.Add(ColumnNameEnable, typeof(bool));
            this._dataSource.Columns.Add(ColumnNameFolder, typeof(string));
            this._dataSource.Columns.Add(ColumnNameImageCount, typeof(int));
            this._dataSource.Columns.Add(ColumnNameClass, typeof(string));
            this._dataSource.Columns.Add(ColumnNameClassDocCount, typeof(int));
            this.ultraGrid1 = new UltraGrid();
            this.contextMenuStrip = new ContextMenuStrip(this.components);
            this.selectAllToolStripMenuItem = new ToolStripMenuItem("Select all");
            this.deselectAllToolStripMenuItem = new ToolStripMenuItem("Deselect all");
            this.toolStripSeparator1 = new ToolStripSeparator();
            this.assignToToolStripMenuItem = new ToolStripMenuItem("Assign to");
            this.toolStripSeparator2 = new ToolStripSeparator();
            this.checkBox1 = new CheckBox();
            this.cmdOk = new Button();
            this.cmdCancel = new Button();
            this.SuspendLayout();
            this.contextMenuStrip.Items.AddRange(new ToolStripItem[] { this.selectAllToolStripMenuItem, this.deselectAllToolStripMenuItem, this.toolStripSeparator1, this.assignToToolStripMenuItem, this.toolStripSeparator2 });
            this.selectAllToolStripMenuItem.Click += (s, e) => setAllEnabled(true);
            this.deselectAllToolStripMenuItem.Click += (s, e) => setAllEnabled(false);
            this.ultraGrid1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.ultraGrid1.Location = new System.Drawing.Point(12, 12);
            this.ultraGrid1.Size = new System.Drawing.Size(560, 300);
            this.ultraGrid1.ContextMenuStrip = this.contextMenuStrip;
            this.ultraGrid1.DataSource = this._dataSource;
            this.ultraGrid1.Resize += new System.EventHandler(this.ultraGrid1_Resize);
            this.checkBox1.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.checkBox1.Location = new System.Drawing.Point(12, 322);
            this.checkBox1.Size = new System.Drawing.Size(200, 20);
            this.checkBox1.Text = "Select all";
            this.checkBox1.CheckedChanged += (s, e) => setAllEnabled(this.checkBox1.Checked);
            this.cmdOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cmdOk.Location = new System.Drawing.Point(416, 320);
            this.cmdOk.Size = new System.Drawing.Size(75, 23);
            this.cmdOk.Text = "OK";
            this.cmdOk.Click += new System.EventHandler(this.cmdOk_Click);
            this.cmdCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.cmdCancel.DialogResult = DialogResult.Cancel;
            this.cmdCancel.Location = new System.Drawing.Point(497, 320);
            this.cmdCancel.Size = new System.Drawing.Size(75, 23);
            this.cmdCancel.Text = "Cancel";
            this.CancelButton = this.cmdCancel;
            this.ClientSize = new System.Drawing.Size(584, 352);
            this.Controls.AddRange(new Control[] { this.ultraGrid1, this.checkBox1, this.cmdOk, this.cmdCancel });
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Import class folders";
            this.Load += new System.EventHandler(this.CheckClassForm_Load);
            this.ResumeLayout(false);
        }
    }
}
