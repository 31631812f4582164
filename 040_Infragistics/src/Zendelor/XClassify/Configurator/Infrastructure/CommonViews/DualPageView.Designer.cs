
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
	partial class DualPageView
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DualPageView));
			this.toolStrip1 = new System.Windows.Forms.ToolStrip();
			this.btnMoveFirstItem = new System.Windows.Forms.ToolStripButton();
			this.btnMovePreviousItem = new System.Windows.Forms.ToolStripButton();
			this.bindingNavigatorSeparator = new System.Windows.Forms.ToolStripSeparator();
			this.txtPositionItem = new System.Windows.Forms.ToolStripTextBox();
			this.lblCountItem = new System.Windows.Forms.ToolStripLabel();
			this.bindingNavigatorSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.btnMoveNextItem = new System.Windows.Forms.ToolStripButton();
			this.btnMoveLastItem = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.btnScapeOpt = new System.Windows.Forms.ToolStripButton();
			this.btnScaleHeight = new System.Windows.Forms.ToolStripButton();
			this.btnScaleWidth = new System.Windows.Forms.ToolStripButton();
			this.btnScaleIn = new System.Windows.Forms.ToolStripButton();
			this.btnScaleOut = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.tsddTextSource = new System.Windows.Forms.ToolStripDropDownButton();
			this.tsmiTextImage = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiTextOCR = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiTextWords = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiTextXTokens = new System.Windows.Forms.ToolStripMenuItem();
			this.tsddBoundingBoxMode = new System.Windows.Forms.ToolStripDropDownButton();
			this.tsmiBBoxOCR = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiBBoxWords = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiBBoxXTokens = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.btnImageDisplayMode = new System.Windows.Forms.ToolStripSplitButton();
			this.tsmiImageQualityLow = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiImageQualityHigh = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiImageQualityAuto = new System.Windows.Forms.ToolStripMenuItem();
			this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
			this.dtxViewerRight = new DTXViewer();
			this.dtxViewerLeft = new DTXViewer();
			this.btnShowOriginalImage = new System.Windows.Forms.ToolStripButton();
			this.toolStrip1.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// toolStrip1
			// 
			this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnMoveFirstItem,
            this.btnMovePreviousItem,
            this.bindingNavigatorSeparator,
            this.txtPositionItem,
            this.lblCountItem,
            this.bindingNavigatorSeparator1,
            this.btnMoveNextItem,
            this.btnMoveLastItem,
            this.toolStripSeparator1,
            this.btnScapeOpt,
            this.btnScaleHeight,
            this.btnScaleWidth,
            this.btnScaleIn,
            this.btnScaleOut,
            this.toolStripSeparator2,
            this.tsddTextSource,
            this.tsddBoundingBoxMode,
            this.toolStripSeparator3,
            this.btnImageDisplayMode,
            this.btnShowOriginalImage});
			this.toolStrip1.Location = new System.Drawing.Point(0, 0);
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.Size = new System.Drawing.Size(465, 25);
			this.toolStrip1.TabIndex = 1;
			this.toolStrip1.Text = "toolStrip1";
			// 
			// btnMoveFirstItem
			// 
			this.btnMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnMoveFirstItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveFirstItem.Image")));
			this.btnMoveFirstItem.Name = "btnMoveFirstItem";
			this.btnMoveFirstItem.RightToLeftAutoMirrorImage = true;
			this.btnMoveFirstItem.Size = new System.Drawing.Size(23, 22);
			this.btnMoveFirstItem.Text = "Move first";
			this.btnMoveFirstItem.Click += new System.EventHandler(this.btnMoveFirstItem_Click);
			// 
			// btnMovePreviousItem
			// 
			this.btnMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnMovePreviousItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMovePreviousItem.Image")));
			this.btnMovePreviousItem.Name = "btnMovePreviousItem";
			this.btnMovePreviousItem.RightToLeftAutoMirrorImage = true;
			this.btnMovePreviousItem.Size = new System.Drawing.Size(23, 22);
			this.btnMovePreviousItem.Text = "Move previous";
			this.btnMovePreviousItem.Click += new System.EventHandler(this.btnMovePreviousItem_Click);
			// 
			// bindingNavigatorSeparator
			// 
			this.bindingNavigatorSeparator.Name = "bindingNavigatorSeparator";
			this.bindingNavigatorSeparator.Size = new System.Drawing.Size(6, 25);
			// 
			// txtPositionItem
			// 
			this.txtPositionItem.AccessibleName = "Position";
			this.txtPositionItem.AutoSize = false;
			this.txtPositionItem.Name = "txtPositionItem";
			this.txtPositionItem.Size = new System.Drawing.Size(50, 21);
			this.txtPositionItem.Text = "0";
			this.txtPositionItem.ToolTipText = "Current position";
			this.txtPositionItem.Leave += new System.EventHandler(this.txtPositionItem_Leave);
			this.txtPositionItem.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtPositionItem_KeyDown);
			// 
			// lblCountItem
			// 
			this.lblCountItem.Name = "lblCountItem";
			this.lblCountItem.Size = new System.Drawing.Size(36, 22);
			this.lblCountItem.Text = "of {0}";
			this.lblCountItem.ToolTipText = "Total number of items";
			// 
			// bindingNavigatorSeparator1
			// 
			this.bindingNavigatorSeparator1.Name = "bindingNavigatorSeparator1";
			this.bindingNavigatorSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// btnMoveNextItem
			// 
			this.btnMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnMoveNextItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveNextItem.Image")));
			this.btnMoveNextItem.Name = "btnMoveNextItem";
			this.btnMoveNextItem.RightToLeftAutoMirrorImage = true;
			this.btnMoveNextItem.Size = new System.Drawing.Size(23, 22);
			this.btnMoveNextItem.Text = "Move next";
			this.btnMoveNextItem.Click += new System.EventHandler(this.btnMoveNextItem_Click);
			// 
			// btnMoveLastItem
			// 
			this.btnMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnMoveLastItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveLastItem.Image")));
			this.btnMoveLastItem.Name = "btnMoveLastItem";
			this.btnMoveLastItem.RightToLeftAutoMirrorImage = true;
			this.btnMoveLastItem.Size = new System.Drawing.Size(23, 22);
			this.btnMoveLastItem.Text = "Move last";
			this.btnMoveLastItem.Click += new System.EventHandler(this.btnMoveLastItem_Click);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// btnScapeOpt
			// 
			this.btnScapeOpt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnScapeOpt.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.FitToPage_16_16;
			this.btnScapeOpt.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnScapeOpt.Name = "btnScapeOpt";
			this.btnScapeOpt.Size = new System.Drawing.Size(23, 22);
			this.btnScapeOpt.Text = "Fit to window";
			this.btnScapeOpt.Click += new System.EventHandler(this.btnScapeOpt_Click);
			// 
			// btnScaleHeight
			// 
			this.btnScaleHeight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnScaleHeight.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.FitToHeight_16_16;
			this.btnScaleHeight.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnScaleHeight.Name = "btnScaleHeight";
			this.btnScaleHeight.Size = new System.Drawing.Size(23, 22);
			this.btnScaleHeight.Text = "Fit to height";
			this.btnScaleHeight.Click += new System.EventHandler(this.btnScaleHeight_Click);
			// 
			// btnScaleWidth
			// 
			this.btnScaleWidth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnScaleWidth.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.FitToWidth_16_16;
			this.btnScaleWidth.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnScaleWidth.Name = "btnScaleWidth";
			this.btnScaleWidth.Size = new System.Drawing.Size(23, 22);
			this.btnScaleWidth.Text = "Fit to width";
			this.btnScaleWidth.Click += new System.EventHandler(this.btnScaleWidth_Click);
			// 
			// btnScaleIn
			// 
			this.btnScaleIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnScaleIn.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.ZoomIn_16_16;
			this.btnScaleIn.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnScaleIn.Name = "btnScaleIn";
			this.btnScaleIn.Size = new System.Drawing.Size(23, 22);
			this.btnScaleIn.Text = "Zoom in";
			this.btnScaleIn.Click += new System.EventHandler(this.btnScaleIn_Click);
			// 
			// btnScaleOut
			// 
			this.btnScaleOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnScaleOut.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.ZoomOut_16_16;
			this.btnScaleOut.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnScaleOut.Name = "btnScaleOut";
			this.btnScaleOut.Size = new System.Drawing.Size(23, 22);
			this.btnScaleOut.Text = "Zoom out";
			this.btnScaleOut.Click += new System.EventHandler(this.btnScaleOut_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
			// 
			// tsddTextSource
			// 
			this.tsddTextSource.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsddTextSource.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiTextImage,
            this.tsmiTextOCR,
            this.tsmiTextWords,
            this.tsmiTextXTokens});
			this.tsddTextSource.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.DisplaySource_16_16;
			this.tsddTextSource.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsddTextSource.Name = "tsddTextSource";
			this.tsddTextSource.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.tsddTextSource.Size = new System.Drawing.Size(29, 22);
			this.tsddTextSource.Text = "Show original image vs. synthesised from OCR vs. XTokens";
			// 
			// tsmiTextImage
			// 
			this.tsmiTextImage.Checked = true;
			this.tsmiTextImage.CheckState = System.Windows.Forms.CheckState.Checked;
			this.tsmiTextImage.Name = "tsmiTextImage";
			this.tsmiTextImage.Size = new System.Drawing.Size(159, 22);
			this.tsmiTextImage.Text = "Image";
			this.tsmiTextImage.ToolTipText = "Show original image";
			this.tsmiTextImage.Click += new System.EventHandler(this.tsmiTextImage_Click);
			// 
			// tsmiTextOCR
			// 
			this.tsmiTextOCR.Name = "tsmiTextOCR";
			this.tsmiTextOCR.Size = new System.Drawing.Size(159, 22);
			this.tsmiTextOCR.Text = "OCR results";
			this.tsmiTextOCR.ToolTipText = "Show synthesised OCR results";
			this.tsmiTextOCR.Click += new System.EventHandler(this.tsmiTextOCR_Click);
			// 
			// tsmiTextWords
			// 
			this.tsmiTextWords.Name = "tsmiTextWords";
			this.tsmiTextWords.Size = new System.Drawing.Size(159, 22);
			this.tsmiTextWords.Text = "Universe words";
			this.tsmiTextWords.ToolTipText = "Show universe words";
			this.tsmiTextWords.Click += new System.EventHandler(this.tsmiTextWords_Click);
			// 
			// tsmiTextXTokens
			// 
			this.tsmiTextXTokens.Name = "tsmiTextXTokens";
			this.tsmiTextXTokens.Size = new System.Drawing.Size(159, 22);
			this.tsmiTextXTokens.Text = "XTokens";
			this.tsmiTextXTokens.ToolTipText = "Show textual XTokens";
			this.tsmiTextXTokens.Click += new System.EventHandler(this.tsmiTextXTokens_Click);
			// 
			// tsddBoundingBoxMode
			// 
			this.tsddBoundingBoxMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.tsddBoundingBoxMode.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiBBoxOCR,
            this.tsmiBBoxWords,
            this.tsmiBBoxXTokens});
			this.tsddBoundingBoxMode.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.ShowBoundingBoxes_16_16;
			this.tsddBoundingBoxMode.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsddBoundingBoxMode.Name = "tsddBoundingBoxMode";
			this.tsddBoundingBoxMode.Size = new System.Drawing.Size(29, 22);
			this.tsddBoundingBoxMode.Text = "toolStripDropDownButton1";
			this.tsddBoundingBoxMode.ToolTipText = "Show bounding boxes";
			// 
			// tsmiBBoxOCR
			// 
			this.tsmiBBoxOCR.CheckOnClick = true;
			this.tsmiBBoxOCR.Name = "tsmiBBoxOCR";
			this.tsmiBBoxOCR.Size = new System.Drawing.Size(159, 22);
			this.tsmiBBoxOCR.Text = "All OCR words";
			this.tsmiBBoxOCR.ToolTipText = "Use all OCR words";
			this.tsmiBBoxOCR.Click += new System.EventHandler(this.tsmiBBoxOCR_Click);
			// 
			// tsmiBBoxWords
			// 
			this.tsmiBBoxWords.CheckOnClick = true;
			this.tsmiBBoxWords.Name = "tsmiBBoxWords";
			this.tsmiBBoxWords.Size = new System.Drawing.Size(159, 22);
			this.tsmiBBoxWords.Text = "Universe words";
			this.tsmiBBoxWords.ToolTipText = "Use universe words";
			this.tsmiBBoxWords.Click += new System.EventHandler(this.tsmiBBoxWords_Click);
			// 
			// tsmiBBoxXTokens
			// 
			this.tsmiBBoxXTokens.CheckOnClick = true;
			this.tsmiBBoxXTokens.Name = "tsmiBBoxXTokens";
			this.tsmiBBoxXTokens.Size = new System.Drawing.Size(159, 22);
			this.tsmiBBoxXTokens.Text = "XTokens";
			this.tsmiBBoxXTokens.ToolTipText = "Use textual XTokens";
			this.tsmiBBoxXTokens.Click += new System.EventHandler(this.tsmiBBoxXTokens_Click);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
			// 
			// btnImageDisplayMode
			// 
			this.btnImageDisplayMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnImageDisplayMode.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiImageQualityLow,
            this.tsmiImageQualityHigh,
            this.tsmiImageQualityAuto});
			this.btnImageDisplayMode.Image = ((System.Drawing.Image)(resources.GetObject("btnImageDisplayMode.Image")));
			this.btnImageDisplayMode.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnImageDisplayMode.Name = "btnImageDisplayMode";
			this.btnImageDisplayMode.Size = new System.Drawing.Size(32, 22);
			this.btnImageDisplayMode.Text = "Display mode";
			this.btnImageDisplayMode.ToolTipText = "Display quality";
			// 
			// tsmiImageQualityLow
			// 
			this.tsmiImageQualityLow.Name = "tsmiImageQualityLow";
			this.tsmiImageQualityLow.Size = new System.Drawing.Size(169, 22);
			this.tsmiImageQualityLow.Text = "Low quality (fast)";
			this.tsmiImageQualityLow.ToolTipText = "Low quality display mode";
			this.tsmiImageQualityLow.Click += new System.EventHandler(this.lowInterpalationToolStripMenuItem_Click);
			// 
			// tsmiImageQualityHigh
			// 
			this.tsmiImageQualityHigh.Name = "tsmiImageQualityHigh";
			this.tsmiImageQualityHigh.Size = new System.Drawing.Size(169, 22);
			this.tsmiImageQualityHigh.Text = "High quality";
			this.tsmiImageQualityHigh.ToolTipText = "High quality display mode";
			this.tsmiImageQualityHigh.Click += new System.EventHandler(this.hightInterpalationToolStripMenuItem_Click);
			// 
			// tsmiImageQualityAuto
			// 
			this.tsmiImageQualityAuto.Name = "tsmiImageQualityAuto";
			this.tsmiImageQualityAuto.Size = new System.Drawing.Size(169, 22);
			this.tsmiImageQualityAuto.Text = "Auto";
			this.tsmiImageQualityAuto.ToolTipText = "Auto - switch to high quality mode if image displayed more than 3 seconds";
			this.tsmiImageQualityAuto.Click += new System.EventHandler(this.autoToolStripMenuItem_Click);
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.ColumnCount = 2;
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
			this.tableLayoutPanel1.Controls.Add(this.dtxViewerRight, 1, 0);
			this.tableLayoutPanel1.Controls.Add(this.dtxViewerLeft, 0, 0);
			this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 25);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 1;
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
			this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 381F));
			this.tableLayoutPanel1.Size = new System.Drawing.Size(465, 381);
			this.tableLayoutPanel1.TabIndex = 3;
			// 
			// dtxViewerRight
			// 
			this.dtxViewerRight.BackColor = System.Drawing.SystemColors.Control;
			this.dtxViewerRight.BlockImage = false;
			this.dtxViewerRight.BoundingBoxMode = DTXViewer.BoundingBoxSource.None;
			this.dtxViewerRight.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dtxViewerRight.ImageInterpolationMode = DTXViewer.InterpalationMode.Low;
			this.dtxViewerRight.Location = new System.Drawing.Point(235, 3);
			this.dtxViewerRight.Name = "dtxViewerRight";
			this.dtxViewerRight.PageIndex = 0;
			this.dtxViewerRight.Size = new System.Drawing.Size(227, 375);
			this.dtxViewerRight.TabIndex = 3;
			this.dtxViewerRight.TextSourceMode = DTXViewer.TextSource.Image;
			this.dtxViewerRight.Zoom = 1F;
			// 
			// dtxViewerLeft
			// 
			this.dtxViewerLeft.BackColor = System.Drawing.SystemColors.Control;
			this.dtxViewerLeft.BlockImage = false;
			this.dtxViewerLeft.BoundingBoxMode = DTXViewer.BoundingBoxSource.None;
			this.dtxViewerLeft.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dtxViewerLeft.ImageInterpolationMode = DTXViewer.InterpalationMode.Low;
			this.dtxViewerLeft.Location = new System.Drawing.Point(3, 3);
			this.dtxViewerLeft.Name = "dtxViewerLeft";
			this.dtxViewerLeft.PageIndex = 0;
			this.dtxViewerLeft.Size = new System.Drawing.Size(226, 375);
			this.dtxViewerLeft.TabIndex = 2;
			this.dtxViewerLeft.TextSourceMode = DTXViewer.TextSource.Image;
			this.dtxViewerLeft.Zoom = 1F;
			this.dtxViewerLeft.PreviewKeyDown += new System.Windows.Forms.PreviewKeyDownEventHandler(this.dtxViewer_PreviewKeyDown);
			this.dtxViewerLeft.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dtxViewer_KeyDown);
			// 
			// btnShowOriginalImage
			// 
			this.btnShowOriginalImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnShowOriginalImage.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.thumbnail;
			this.btnShowOriginalImage.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnShowOriginalImage.Name = "btnShowOriginalImage";
			this.btnShowOriginalImage.Size = new System.Drawing.Size(23, 22);
			this.btnShowOriginalImage.Text = "Show original image";
			this.btnShowOriginalImage.Click += new System.EventHandler(this.btnShowOriginalImage_Click);
			// 
			// DualPageView
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Controls.Add(this.tableLayoutPanel1);
			this.Controls.Add(this.toolStrip1);
			this.DoubleBuffered = true;
			this.Name = "DualPageView";
			this.Size = new System.Drawing.Size(465, 406);
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

		private DTXViewer dtxViewerLeft;
		private System.Windows.Forms.ToolStrip toolStrip1;
		private System.Windows.Forms.ToolStripButton btnMoveFirstItem;
		private System.Windows.Forms.ToolStripButton btnMovePreviousItem;
		private System.Windows.Forms.ToolStripSeparator bindingNavigatorSeparator;
		private System.Windows.Forms.ToolStripTextBox txtPositionItem;
		private System.Windows.Forms.ToolStripLabel lblCountItem;
		private System.Windows.Forms.ToolStripSeparator bindingNavigatorSeparator1;
		private System.Windows.Forms.ToolStripButton btnMoveNextItem;
		private System.Windows.Forms.ToolStripButton btnMoveLastItem;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripButton btnScapeOpt;
		private System.Windows.Forms.ToolStripButton btnScaleHeight;
		private System.Windows.Forms.ToolStripButton btnScaleWidth;
		private System.Windows.Forms.ToolStripButton btnScaleIn;
		private System.Windows.Forms.ToolStripButton btnScaleOut;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripSplitButton btnImageDisplayMode;
		private System.Windows.Forms.ToolStripMenuItem tsmiImageQualityLow;
		private System.Windows.Forms.ToolStripMenuItem tsmiImageQualityHigh;
		private System.Windows.Forms.ToolStripMenuItem tsmiImageQualityAuto;
		private System.Windows.Forms.ToolStripDropDownButton tsddTextSource;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextImage;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextOCR;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextWords;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextXTokens;
		private System.Windows.Forms.ToolStripDropDownButton tsddBoundingBoxMode;
		private System.Windows.Forms.ToolStripMenuItem tsmiBBoxOCR;
		private System.Windows.Forms.ToolStripMenuItem tsmiBBoxWords;
		private System.Windows.Forms.ToolStripMenuItem tsmiBBoxXTokens;
		private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
		private DTXViewer dtxViewerRight;
		private System.Windows.Forms.ToolStripButton btnShowOriginalImage;
	}
}
