/*
 * The designer-managed half of a WinForms user control: InitializeComponent adds a single
 * RichTextBox, docked to fill the control, and wires its TextChanged, DoubleClick, KeyDown and
 * MouseDown events to the txtResult_ handlers. Dispose releases the designer component container,
 * then the base control.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Diagnostics;
using Infragistics.Win.UltraWinListView;
using Infragistics.Win;
using System.Xml.XPath;
using Infragistics.Win.UltraWinEditors;

using Infragistics.Win.Printing;
using System.Drawing.Printing;
using Infragistics.Win.UltraWinGrid;

using BRAROZO.Law.WebUserControlBase;

namespace Bradato.XClassify.UI
{
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    partial class FreeTextView : System.Windows.Forms.UserControl
    {
        //UserControl 則會覆寫 Dispose 以清除元件清單。
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                // The container is disposed only on an explicit Dispose (disposing true), and the
                // finally still runs base.Dispose if this throws.
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        //必須為 Windows Form 設計工具所需的
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.txtResult = new System.Windows.Forms.RichTextBox();
            ((System.ComponentModel.ISupportInitialize)this.tabMain).BeginInit();
            this.tabMain.SuspendLayout();
            this.grpResultType.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabMain
            // 
            this.tabMain.SelectedTabIndex = 0;
            // 
            // txtResult
            // 
            this.txtResult.BackColor = System.Drawing.SystemColors.Info;
            this.txtResult.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtResult.Location = new System.Drawing.Point(0, 0);
            this.txtResult.Name = "txtResult";
            this.txtResult.Size = new System.Drawing.Size(1129, 898);
            this.txtResult.TabIndex = 0;
            this.txtResult.Text = "";
            this.txtResult.TextChanged += new System.EventHandler(this.txtResult_TextChanged);
            this.txtResult.DoubleClick += new System.EventHandler(this.txtResult_DoubleClick);
            this.txtResult.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtResult_KeyDown);
            this.txtResult.MouseDown += new System.Windows.Forms.MouseEventHandler(this.txtResult_MouseDown);
            // 
            // FreeTextView
            // 
            this.Controls.Add(this.txtResult);
            this.Name = "FreeTextView";
            this.Size = new System.Drawing.Size(1129, 898);
            ((System.ComponentModel.ISupportInitialize)(this.tabMain)).EndInit();
            this.tabMain.ResumeLayout(false);
            this.grpResultType.ResumeLayout(false);
            this.grpResultType.PerformLayout();
            this.ResumeLayout(false);

        }

        private RichTextBox txtResult;
    }
}
