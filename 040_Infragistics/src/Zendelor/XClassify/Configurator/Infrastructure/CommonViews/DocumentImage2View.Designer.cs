namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
	partial class DocumentImage2View
	{
		/// <summary>Required designer variable.</summary>
		private System.ComponentModel.IContainer components = null;

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DocumentImage2View));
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
			this.tsmiTextOriginalImage = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.tsmiTextOCR = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiTextWords = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiTextXTokens = new System.Windows.Forms.ToolStripMenuItem();
			this.btnRotateImage = new System.Windows.Forms.ToolStripButton();
			this.tsddBoundingBoxMode = new System.Windows.Forms.ToolStripDropDownButton();
			this.tsmiBBoxOCR = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiBBoxWords = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmiBBoxXTokens = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.docImageContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.toolStrip1.SuspendLayout();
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
			this.btnRotateImage,
			this.tsddBoundingBoxMode,
			this.toolStripSeparator3});
			this.toolStrip1.Location = new System.Drawing.Point(0, 0);
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.Size = new System.Drawing.Size(501, 25);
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
			this.btnMoveFirstItem.ToolTipText = "First page";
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
			this.btnMovePreviousItem.ToolTipText = "Previous page";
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
			this.txtPositionItem.ToolTipText = "Current page index";
			this.txtPositionItem.Leave += new System.EventHandler(this.txtPositionItem_Leave);
			this.txtPositionItem.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtPositionItem_KeyDown);
			// 
			// lblCountItem
			// 
			this.lblCountItem.Name = "lblCountItem";
			this.lblCountItem.Size = new System.Drawing.Size(35, 22);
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
			this.btnMoveNextItem.ToolTipText = "Next page";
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
			this.btnMoveLastItem.ToolTipText = "Last page";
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
			this.tsmiTextOriginalImage,
			this.toolStripSeparator4,
			this.tsmiTextOCR,
			this.tsmiTextWords,
			this.tsmiTextXTokens});
			this.tsddTextSource.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.DisplaySource_16_16;
			this.tsddTextSource.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsddTextSource.Name = "tsddTextSource";
			this.tsddTextSource.RightToLeft = System.Windows.Forms.RightToLeft.No;
			this.tsddTextSource.Size = new System.Drawing.Size(29, 22);
			this.tsddTextSource.Text = "Show original image vs. synthesised from OCR vs. XTokens";
			this.tsddTextSource.ToolTipText = "Select display source";
			// 
			// tsmiTextImage
			// 
			this.tsmiTextImage.Checked = true;
			this.tsmiTextImage.CheckState = System.Windows.Forms.CheckState.Checked;
			this.tsmiTextImage.Name = "tsmiTextImage";
			this.tsmiTextImage.Size = new System.Drawing.Size(154, 22);
			this.tsmiTextImage.Text = "Image";
			this.tsmiTextImage.ToolTipText = "Show original image";
			this.tsmiTextImage.Click += new System.EventHandler(this.tsmiTextImage_Click);
			// 
			// tsmiTextOriginalImage
			// 
			this.tsmiTextOriginalImage.Name = "showOriginalImageToolStripMenuItem";
			this.tsmiTextOriginalImage.Size = new System.Drawing.Size(154, 22);
			this.tsmiTextOriginalImage.Text = "Original image";
			this.tsmiTextOriginalImage.Click += new System.EventHandler(this.tsmiTextOriginalImage_Click);
			// 
			// toolStripSeparator4
			// 
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			this.toolStripSeparator4.Size = new System.Drawing.Size(151, 6);
			// 
			// tsmiTextOCR
			// 
			this.tsmiTextOCR.Name = "tsmiTextOCR";
			this.tsmiTextOCR.Size = new System.Drawing.Size(154, 22);
			this.tsmiTextOCR.Text = "OCR results";
			this.tsmiTextOCR.ToolTipText = "Show synthesised document considering all OCR results";
			this.tsmiTextOCR.Click += new System.EventHandler(this.tsmiTextOCR_Click);
			// 
			// tsmiTextWords
			// 
			this.tsmiTextWords.Name = "tsmiTextWords";
			this.tsmiTextWords.Size = new System.Drawing.Size(154, 22);
			this.tsmiTextWords.Text = "Universe words";
			this.tsmiTextWords.ToolTipText = "Show synthesised document considering only Universe words";
			this.tsmiTextWords.Click += new System.EventHandler(this.tsmiTextWords_Click);
			// 
			// tsmiTextXTokens
			// 
			this.tsmiTextXTokens.Name = "tsmiTextXTokens";
			this.tsmiTextXTokens.Size = new System.Drawing.Size(154, 22);
			this.tsmiTextXTokens.Text = "XTokens";
			this.tsmiTextXTokens.ToolTipText = "Show synthesised document considering only XToken words";
			this.tsmiTextXTokens.Click += new System.EventHandler(this.tsmiTextXTokens_Click);
			// 
			// btnRotateImage
			// 
			this.btnRotateImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.btnRotateImage.Enabled = false;
			this.btnRotateImage.Image = global::Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Properties.Resources.RotateLeft_16_16;
			this.btnRotateImage.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.btnRotateImage.Name = "btnRotateImage";
			this.btnRotateImage.Size = new System.Drawing.Size(23, 22);
			this.btnRotateImage.Text = "Rotate image";
			this.btnRotateImage.Click += new System.EventHandler(this.btnRotateImage_Click);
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
			this.tsddBoundingBoxMode.ToolTipText = "Show Bounding Boxes";
			// 
			// tsmiBBoxOCR
			// 
			this.tsmiBBoxOCR.CheckOnClick = true;
			this.tsmiBBoxOCR.Name = "tsmiBBoxOCR";
			this.tsmiBBoxOCR.Size = new System.Drawing.Size(154, 22);
			this.tsmiBBoxOCR.Text = "All OCR words";
			this.tsmiBBoxOCR.ToolTipText = "Use all OCR words";
			this.tsmiBBoxOCR.Click += new System.EventHandler(this.tsmiBBoxOCR_Click);
			// 
			// tsmiBBoxWords
			// 
			this.tsmiBBoxWords.CheckOnClick = true;
			this.tsmiBBoxWords.Name = "tsmiBBoxWords";
			this.tsmiBBoxWords.Size = new System.Drawing.Size(154, 22);
			this.tsmiBBoxWords.Text = "Universe words";
			this.tsmiBBoxWords.ToolTipText = "Use universe words";
			this.tsmiBBoxWords.Click += new System.EventHandler(this.tsmiBBoxWords_Click);
			// 
			// tsmiBBoxXTokens
			// 
			this.tsmiBBoxXTokens.CheckOnClick = true;
			this.tsmiBBoxXTokens.Name = "tsmiBBoxXTokens";
			this.tsmiBBoxXTokens.Size = new System.Drawing.Size(154, 22);
			this.tsmiBBoxXTokens.Text = "XTokens";
			this.tsmiBBoxXTokens.ToolTipText = "Use textual XTokens";
			this.tsmiBBoxXTokens.Click += new System.EventHandler(this.tsmiBBoxXTokens_Click);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
			// 
			// docImageContextMenu
			// 
			this.docImageContextMenu.Name = "docImageContextMenu";
			this.docImageContextMenu.Size = new System.Drawing.Size(61, 4);
			this.docImageContextMenu.Closed += new System.Windows.Forms.ToolStripDropDownClosedEventHandler(this.docImageContextMenu_Closed);
			this.docImageContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.docImageContextMenu_Opening);
			// 
			// DocumentImage2View
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.Controls.Add(this.toolStrip1);
			this.DoubleBuffered = true;
			this.Name = "DocumentImage2View";
			this.Size = new System.Drawing.Size(501, 415);
			this.Load += new System.EventHandler(this.DocumentImage2View_Load);
			this.SizeChanged += new System.EventHandler(this.DocumentImage2View_SizeChanged);
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		#endregion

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
		private System.Windows.Forms.ToolStripDropDownButton tsddTextSource;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextImage;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextOCR;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextWords;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextXTokens;
		private System.Windows.Forms.ToolStripDropDownButton tsddBoundingBoxMode;
		private System.Windows.Forms.ToolStripMenuItem tsmiBBoxOCR;
		private System.Windows.Forms.ToolStripMenuItem tsmiBBoxWords;
		private System.Windows.Forms.ToolStripMenuItem tsmiBBoxXTokens;
		private System.Windows.Forms.ToolStripButton btnRotateImage;
		private System.Windows.Forms.ToolStripMenuItem tsmiTextOriginalImage;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
		private System.Windows.Forms.ContextMenuStrip docImageContextMenu;
	}
}
