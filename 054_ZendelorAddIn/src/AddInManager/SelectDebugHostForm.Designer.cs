namespace Zendelor.AddIn.AddInManager
{
   partial class SelectDebugHostForm
   {
      private System.ComponentModel.IContainer components = null;

      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Windows Form Designer generated code

      private void InitializeComponent()
      {
         System.Windows.Forms.ListViewGroup listViewGroup1 = new System.Windows.Forms.ListViewGroup("Attach to running addin process...", System.Windows.Forms.HorizontalAlignment.Left);
         System.Windows.Forms.ListViewGroup listViewGroup2 = new System.Windows.Forms.ListViewGroup("Load current addin for debugging...", System.Windows.Forms.HorizontalAlignment.Left);
         System.Windows.Forms.ListViewGroup listViewGroup3 = new System.Windows.Forms.ListViewGroup("Wait for debug process to attach...", System.Windows.Forms.HorizontalAlignment.Left);
         System.Windows.Forms.ListViewGroup listViewGroup4 = new System.Windows.Forms.ListViewGroup("Wait for debug process to load current addin into...", System.Windows.Forms.HorizontalAlignment.Left);
         System.Windows.Forms.ListViewItem listViewItem1 = new System.Windows.Forms.ListViewItem(new string[] {
            "Test1",
            "Rechnungen",
            "0815"}, -1);
         System.Windows.Forms.ListViewItem listViewItem2 = new System.Windows.Forms.ListViewItem(new string[] {
            "Test2",
            "Rechnungen",
            "4711"}, -1);
         System.Windows.Forms.ListViewItem listViewItem3 = new System.Windows.Forms.ListViewItem(new string[] {
            "Test3",
            "Rechnungen",
            "1234"}, -1);
         System.Windows.Forms.ListViewItem listViewItem4 = new System.Windows.Forms.ListViewItem(new string[] {
            "Test4",
            "Rechnungen",
            "4567"}, -1);
         System.Windows.Forms.ListViewItem listViewItem5 = new System.Windows.Forms.ListViewItem("Wait for next instance");
         System.Windows.Forms.ListViewItem listViewItem6 = new System.Windows.Forms.ListViewItem("Wait for next instance");
         this.btCancel = new System.Windows.Forms.Button();
         this.btOK = new System.Windows.Forms.Button();
         this.label1 = new System.Windows.Forms.Label();
         this.listHosts = new System.Windows.Forms.ListView();
         this.colName = new System.Windows.Forms.ColumnHeader();
         this.ColClient = new System.Windows.Forms.ColumnHeader();
         this.colConnection = new System.Windows.Forms.ColumnHeader();
         this.SuspendLayout();
         // 
         // btCancel
         // 
         this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
         this.btCancel.Location = new System.Drawing.Point(409, 336);
         this.btCancel.Name = "btCancel";
         this.btCancel.Size = new System.Drawing.Size(75, 23);
         this.btCancel.TabIndex = 1;
         this.btCancel.Text = "&Cancel";
         this.btCancel.UseVisualStyleBackColor = true;
         // 
         // btOK
         // 
         this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
         this.btOK.Location = new System.Drawing.Point(328, 336);
         this.btOK.Name = "btOK";
         this.btOK.Size = new System.Drawing.Size(75, 23);
         this.btOK.TabIndex = 0;
         this.btOK.Text = "&Ok";
         this.btOK.UseVisualStyleBackColor = true;
         // 
         // label1
         // 
         this.label1.AutoSize = true;
         this.label1.Location = new System.Drawing.Point(12, 9);
         this.label1.Name = "label1";
         this.label1.Size = new System.Drawing.Size(70, 13);
         this.label1.TabIndex = 3;
         this.label1.Text = "Debug hosts:";
         // 
         // listHosts
         // 
         this.listHosts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName,
            this.ColClient,
            this.colConnection});
         this.listHosts.FullRowSelect = true;
         listViewGroup1.Header = "Attach to running addin process...";
         listViewGroup1.Name = "grpAttach";
         listViewGroup2.Header = "Load current addin for debugging...";
         listViewGroup2.Name = "grpSpecial";
         listViewGroup3.Header = "Wait for debug process to attach...";
         listViewGroup3.Name = "grpWaitAttach";
         listViewGroup4.Header = "Wait for debug process to load current addin into...";
         listViewGroup4.Name = "grpWaitSpecial";
         this.listHosts.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
            listViewGroup1,
            listViewGroup2,
            listViewGroup3,
            listViewGroup4});
         listViewItem1.Group = listViewGroup1;
         listViewItem2.Group = listViewGroup1;
         listViewItem3.Group = listViewGroup2;
         listViewItem4.Group = listViewGroup2;
         listViewItem5.Group = listViewGroup3;
         listViewItem6.Group = listViewGroup4;
         this.listHosts.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem1,
            listViewItem2,
            listViewItem3,
            listViewItem4,
            listViewItem5,
            listViewItem6});
         this.listHosts.Location = new System.Drawing.Point(15, 30);
         this.listHosts.MultiSelect = false;
         this.listHosts.Name = "listHosts";
         this.listHosts.Size = new System.Drawing.Size(469, 300);
         this.listHosts.TabIndex = 4;
         this.listHosts.UseCompatibleStateImageBehavior = false;
         this.listHosts.View = System.Windows.Forms.View.Details;
         this.listHosts.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.listHosts_MouseDoubleClick);
         this.listHosts.SelectedIndexChanged += new System.EventHandler(this.listHosts_SelectedIndexChanged);
         // 
         // colName
         // 
         this.colName.Text = "Host";
         this.colName.Width = 260;
         // 
         // ColClient
         // 
         this.ColClient.Text = "Client";
         this.ColClient.Width = 120;
         // 
         // colConnection
         // 
         this.colConnection.Text = "Connection";
         this.colConnection.Width = 80;
         // 
         // SelectDebugHostForm
         // 
         this.AcceptButton = this.btOK;
         this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.CancelButton = this.btCancel;
         this.ClientSize = new System.Drawing.Size(496, 371);
         this.Controls.Add(this.listHosts);
         this.Controls.Add(this.label1);
         this.Controls.Add(this.btOK);
         this.Controls.Add(this.btCancel);
         this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
         this.MaximizeBox = false;
         this.MinimizeBox = false;
         this.Name = "SelectDebugHostForm";
         this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
         this.Text = "Select debug host...";
         this.Shown += new System.EventHandler(this.SelectDebugHostForm_Shown);
         this.ResumeLayout(false);
         this.PerformLayout();
      }

      #endregion

      private System.Windows.Forms.Button btCancel;
      private System.Windows.Forms.Button btOK;
      private System.Windows.Forms.Label label1;
      private System.Windows.Forms.ColumnHeader colName;
      private System.Windows.Forms.ColumnHeader ColClient;
      private System.Windows.Forms.ColumnHeader colConnection;
      internal System.Windows.Forms.ListView listHosts;
   }
}
