namespace FreeTextView
{
    partial class Form1
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tsMenuFileOpen = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.tsMenuFileExit = new System.Windows.Forms.ToolStripMenuItem();
            this.editToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.tsMenuCopyText = new System.Windows.Forms.ToolStripMenuItem();
            this.tsMenuCopyImage = new System.Windows.Forms.ToolStripMenuItem();
            this.tsMenuCopyInfo = new System.Windows.Forms.ToolStripMenuItem();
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
            this.btnShowImage = new System.Windows.Forms.ToolStripButton();
            this.btnBoundingBoxes = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.btnImageDisplayMode = new System.Windows.Forms.ToolStripSplitButton();
            this.tsmiImageQualityLow = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiImageQualityHigh = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiImageQualityAuto = new System.Windows.Forms.ToolStripMenuItem();
            this.btnShowOriginalImage = new System.Windows.Forms.ToolStripButton();
            this.btnRotateImage = new System.Windows.Forms.ToolStripButton();
            this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
            this.tscbReco = new System.Windows.Forms.ToolStripComboBox();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.dragAndDropFileComponent1 = new DragAndDropFileControlLibrary.DragAndDropFileComponent(this.components);
            this.dtxViewer = new Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer();
            this.docImageContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsCtxCopyImage = new System.Windows.Forms.ToolStripMenuItem();
            this.tsCtxCopyText = new System.Windows.Forms.ToolStripMenuItem();
            this.tsCtxCopyWord = new System.Windows.Forms.ToolStripMenuItem();
            this.menuStrip1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dragAndDropFileComponent1)).BeginInit();
            this.docImageContextMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.editToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(726, 24);
            this.menuStrip1.TabIndex = 0;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsMenuFileOpen,
            this.toolStripSeparator4,
            this.tsMenuFileExit});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "&File";
            // 
            // tsMenuFileOpen
            // 
            this.tsMenuFileOpen.Image = ((System.Drawing.Image)(resources.GetObject("tsMenuFileOpen.Image")));
            this.tsMenuFileOpen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsMenuFileOpen.Name = "tsMenuFileOpen";
            this.tsMenuFileOpen.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.O | System.Windows.Forms.Keys.Control)));
            this.tsMenuFileOpen.Size = new System.Drawing.Size(198, 22);
            this.tsMenuFileOpen.Text = "&Open";
            this.tsMenuFileOpen.Click += new System.EventHandler(this.tsMenuFileOpen_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(195, 6);
            // 
            // tsMenuFileExit
            // 
            this.tsMenuFileExit.Name = "tsMenuFileExit";
            this.tsMenuFileExit.Size = new System.Drawing.Size(198, 22);
            this.tsMenuFileExit.Text = "E&xit";
            this.tsMenuFileExit.Click += new System.EventHandler(this.tsMenuFileExit_Click);
            // 
            // editToolStripMenuItem
            // 
            this.editToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator6,
            this.tsMenuCopyText,
            this.tsMenuCopyImage,
            this.tsMenuCopyInfo});
            this.editToolStripMenuItem.Name = "editToolStripMenuItem";
            this.editToolStripMenuItem.Size = new System.Drawing.Size(59, 20);
            this.editToolStripMenuItem.Text = "&Actions";
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            this.toolStripSeparator6.Size = new System.Drawing.Size(293, 6);
            // 
            // tsMenuCopyText
            // 
            this.tsMenuCopyText.Image = ((System.Drawing.Image)(resources.GetObject("tsMenuCopyText.Image")));
            this.tsMenuCopyText.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsMenuCopyText.Name = "tsMenuCopyText";
            this.tsMenuCopyText.Size = new System.Drawing.Size(296, 22);
            this.tsMenuCopyText.Text = "&Copy text to the clipboard";
            this.tsMenuCopyText.Click += new System.EventHandler(this.tsMenuCopyText_Click);
            // 
            // tsMenuCopyImage
            // 
            this.tsMenuCopyImage.Name = "tsMenuCopyImage";
            this.tsMenuCopyImage.Size = new System.Drawing.Size(296, 22);
            this.tsMenuCopyImage.Text = "Copy image to the clipboard";
            this.tsMenuCopyImage.Click += new System.EventHandler(this.tsMenuCopyImage_Click);
            // 
            // tsMenuCopyInfo
            // 
            this.tsMenuCopyInfo.Name = "tsMenuCopyInfo";
            this.tsMenuCopyInfo.Size = new System.Drawing.Size(296, 22);
            this.tsMenuCopyInfo.Text = "Copy details to the clipboard";
            this.tsMenuCopyInfo.Click += new System.EventHandler(this.tsMenuCopyInfo_Click);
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
            this.btnShowImage,
            this.btnBoundingBoxes,
            this.toolStripSeparator3,
            this.btnImageDisplayMode,
            this.btnShowOriginalImage,
            this.btnRotateImage,
            this.toolStripLabel1,
            this.tscbReco});
            this.toolStrip1.Location = new System.Drawing.Point(0, 24);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(726, 27);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 2;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // btnMoveFirstItem
            // 
            this.btnMoveFirstItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnMoveFirstItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveFirstItem.Image")));
            this.btnMoveFirstItem.Name = "btnMoveFirstItem";
            this.btnMoveFirstItem.RightToLeftAutoMirrorImage = true;
            this.btnMoveFirstItem.Size = new System.Drawing.Size(23, 24);
            this.btnMoveFirstItem.Text = "Move first";
            this.btnMoveFirstItem.Click += new System.EventHandler(this.btnMoveFirstItem_Click);
            // 
            // btnMovePreviousItem
            // 
            this.btnMovePreviousItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnMovePreviousItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMovePreviousItem.Image")));
            this.btnMovePreviousItem.Name = "btnMovePreviousItem";
            this.btnMovePreviousItem.RightToLeftAutoMirrorImage = true;
            this.btnMovePreviousItem.Size = new System.Drawing.Size(23, 24);
            this.btnMovePreviousItem.Text = "Move previous";
            this.btnMovePreviousItem.Click += new System.EventHandler(this.btnMovePreviousItem_Click);
            // 
            // bindingNavigatorSeparator
            // 
            this.bindingNavigatorSeparator.Name = "bindingNavigatorSeparator";
            this.bindingNavigatorSeparator.Size = new System.Drawing.Size(6, 27);
            // 
            // txtPositionItem
            // 
            this.txtPositionItem.AccessibleName = "Position";
            this.txtPositionItem.AutoSize = false;
            this.txtPositionItem.Name = "txtPositionItem";
            this.txtPositionItem.Size = new System.Drawing.Size(50, 21);
            this.txtPositionItem.Text = "0";
            this.txtPositionItem.ToolTipText = "Current position";
            this.txtPositionItem.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtPositionItem_KeyDown);
            this.txtPositionItem.Click += new System.EventHandler(this.txtPositionItem_Leave);
            // 
            // lblCountItem
            // 
            this.lblCountItem.Name = "lblCountItem";
            this.lblCountItem.Size = new System.Drawing.Size(35, 24);
            this.lblCountItem.Text = "of {0}";
            this.lblCountItem.ToolTipText = "Total number of items";
            // 
            // bindingNavigatorSeparator1
            // 
            this.bindingNavigatorSeparator1.Name = "bindingNavigatorSeparator1";
            this.bindingNavigatorSeparator1.Size = new System.Drawing.Size(6, 27);
            // 
            // btnMoveNextItem
            // 
            this.btnMoveNextItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnMoveNextItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveNextItem.Image")));
            this.btnMoveNextItem.Name = "btnMoveNextItem";
            this.btnMoveNextItem.RightToLeftAutoMirrorImage = true;
            this.btnMoveNextItem.Size = new System.Drawing.Size(23, 24);
            this.btnMoveNextItem.Text = "Move next";
            this.btnMoveNextItem.Click += new System.EventHandler(this.btnMoveNextItem_Click);
            // 
            // btnMoveLastItem
            // 
            this.btnMoveLastItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnMoveLastItem.Image = ((System.Drawing.Image)(resources.GetObject("btnMoveLastItem.Image")));
            this.btnMoveLastItem.Name = "btnMoveLastItem";
            this.btnMoveLastItem.RightToLeftAutoMirrorImage = true;
            this.btnMoveLastItem.Size = new System.Drawing.Size(23, 24);
            this.btnMoveLastItem.Text = "Move last";
            this.btnMoveLastItem.Click += new System.EventHandler(this.btnMoveLastItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 27);
            // 
            // btnScapeOpt
            // 
            this.btnScapeOpt.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScapeOpt.Image = global::FreeTextView.Properties.Resources.newToolStripButton;
            this.btnScapeOpt.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScapeOpt.Name = "btnScapeOpt";
            this.btnScapeOpt.Size = new System.Drawing.Size(23, 24);
            this.btnScapeOpt.Text = "Fit to window";
            this.btnScapeOpt.Click += new System.EventHandler(this.btnScapeOpt_Click);
            // 
            // btnScaleHeight
            // 
            this.btnScaleHeight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScaleHeight.Image = global::FreeTextView.Properties.Resources.t2_ZoomHeight_32;
            this.btnScaleHeight.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScaleHeight.Name = "btnScaleHeight";
            this.btnScaleHeight.Size = new System.Drawing.Size(23, 24);
            this.btnScaleHeight.Text = "Fit to height";
            this.btnScaleHeight.Click += new System.EventHandler(this.btnScaleHeight_Click);
            // 
            // btnScaleWidth
            // 
            this.btnScaleWidth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScaleWidth.Image = global::FreeTextView.Properties.Resources.t2_ZoomWidth_32;
            this.btnScaleWidth.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScaleWidth.Name = "btnScaleWidth";
            this.btnScaleWidth.Size = new System.Drawing.Size(23, 24);
            this.btnScaleWidth.Text = "Fit to width";
            this.btnScaleWidth.Click += new System.EventHandler(this.btnScaleWidth_Click);
            // 
            // btnScaleIn
            // 
            this.btnScaleIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScaleIn.Image = global::FreeTextView.Properties.Resources.t1_ZoomIn_32;
            this.btnScaleIn.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScaleIn.Name = "btnScaleIn";
            this.btnScaleIn.Size = new System.Drawing.Size(23, 24);
            this.btnScaleIn.Text = "Zoom in";
            this.btnScaleIn.Click += new System.EventHandler(this.btnScaleIn_Click);
            // 
            // btnScaleOut
            // 
            this.btnScaleOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnScaleOut.Image = global::FreeTextView.Properties.Resources.t1_ZoomOut_32;
            this.btnScaleOut.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnScaleOut.Name = "btnScaleOut";
            this.btnScaleOut.Size = new System.Drawing.Size(23, 24);
            this.btnScaleOut.Text = "Zoom out";
            this.btnScaleOut.Click += new System.EventHandler(this.btnScaleOut_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 27);
            // 
            // btnShowImage
            // 
            this.btnShowImage.CheckOnClick = true;
            this.btnShowImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnShowImage.Image = global::FreeTextView.Properties.Resources.view_text;
            this.btnShowImage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShowImage.Name = "btnShowImage";
            this.btnShowImage.Size = new System.Drawing.Size(23, 24);
            this.btnShowImage.Text = "Image vs. OCR";
            this.btnShowImage.ToolTipText = "Show original image vs. synthesised from OCR";
            this.btnShowImage.Click += new System.EventHandler(this.btnShowImage_Click);
            // 
            // btnBoundingBoxes
            // 
            this.btnBoundingBoxes.CheckOnClick = true;
            this.btnBoundingBoxes.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnBoundingBoxes.Image = global::FreeTextView.Properties.Resources.flashkard1;
            this.btnBoundingBoxes.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnBoundingBoxes.Name = "btnBoundingBoxes";
            this.btnBoundingBoxes.Size = new System.Drawing.Size(23, 24);
            this.btnBoundingBoxes.Text = "BBox";
            this.btnBoundingBoxes.ToolTipText = "Show bounding boxes";
            this.btnBoundingBoxes.Click += new System.EventHandler(this.btnBoundingBoxes_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 27);
            // 
            // btnImageDisplayMode
            // 
            this.btnImageDisplayMode.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnImageDisplayMode.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiImageQualityLow,
            this.tsmiImageQualityHigh,
            this.tsmiImageQualityAuto});
            this.btnImageDisplayMode.Image = global::FreeTextView.Properties.Resources.btnImageDisplayMode_Image;
            this.btnImageDisplayMode.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnImageDisplayMode.Name = "btnImageDisplayMode";
            this.btnImageDisplayMode.Size = new System.Drawing.Size(32, 24);
            this.btnImageDisplayMode.Text = "Display mode";
            this.btnImageDisplayMode.ToolTipText = "Display quality";
            // 
            // tsmiImageQualityLow
            // 
            this.tsmiImageQualityLow.Name = "tsmiImageQualityLow";
            this.tsmiImageQualityLow.Size = new System.Drawing.Size(164, 22);
            this.tsmiImageQualityLow.Text = "Low quality (fast)";
            this.tsmiImageQualityLow.ToolTipText = "Low quality display mode";
            // 
            // tsmiImageQualityHigh
            // 
            this.tsmiImageQualityHigh.Name = "tsmiImageQualityHigh";
            this.tsmiImageQualityHigh.Size = new System.Drawing.Size(164, 22);
            this.tsmiImageQualityHigh.Text = "High quality";
            this.tsmiImageQualityHigh.ToolTipText = "High quality display mode";
            // 
            // tsmiImageQualityAuto
            // 
            this.tsmiImageQualityAuto.Name = "tsmiImageQualityAuto";
            this.tsmiImageQualityAuto.Size = new System.Drawing.Size(164, 22);
            this.tsmiImageQualityAuto.Text = "Auto";
            this.tsmiImageQualityAuto.ToolTipText = "Auto - switch to high quality mode if image displayed more than 3 seconds";
            // 
            // btnShowOriginalImage
            // 
            this.btnShowOriginalImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnShowOriginalImage.Image = global::FreeTextView.Properties.Resources.thumbnail;
            this.btnShowOriginalImage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnShowOriginalImage.Name = "btnShowOriginalImage";
            this.btnShowOriginalImage.Size = new System.Drawing.Size(23, 24);
            this.btnShowOriginalImage.Text = "Show original image";
            this.btnShowOriginalImage.Click += new System.EventHandler(this.btnShowOriginalImage_Click);
            // 
            // btnRotateImage
            // 
            this.btnRotateImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.btnRotateImage.Enabled = false;
            this.btnRotateImage.Image = global::FreeTextView.Properties.Resources.rotate_cw;
            this.btnRotateImage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRotateImage.Name = "btnRotateImage";
            this.btnRotateImage.Size = new System.Drawing.Size(23, 24);
            this.btnRotateImage.Text = "Rotate image";
            this.btnRotateImage.Click += new System.EventHandler(this.btnRotateImage_Click);
            // 
            // toolStripLabel1
            // 
            this.toolStripLabel1.Name = "toolStripLabel1";
            this.toolStripLabel1.Size = new System.Drawing.Size(51, 24);
            this.toolStripLabel1.Text = "Freetext:";
            // 
            // tscbReco
            // 
            this.tscbReco.AutoToolTip = true;
            this.tscbReco.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscbReco.DropDownWidth = 300;
            this.tscbReco.Name = "tscbReco";
            this.tscbReco.Size = new System.Drawing.Size(200, 27);
            this.tscbReco.SelectedIndexChanged += new System.EventHandler(this.tscbReco_SelectedIndexChanged);
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1});
            this.statusStrip1.Location = new System.Drawing.Point(0, 468);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(726, 22);
            this.statusStrip1.TabIndex = 4;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(711, 17);
            this.toolStripStatusLabel1.Spring = true;
            // 
            // dragAndDropFileComponent1
            // 
            this.dragAndDropFileComponent1.HostingForm = this;
            this.dragAndDropFileComponent1.FileDropped += new DragAndDropFileControlLibrary.FileDroppedEventHandler(this.dragAndDropFileComponent1_FileDropped);
            // 
            // dtxViewer
            // 
            this.dtxViewer.BackColor = System.Drawing.SystemColors.Control;
            this.dtxViewer.BlockImage = false;
            this.dtxViewer.BoundingBoxMode = Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer.BoundingBoxSource.None;
            this.dtxViewer.ContextMenuStrip = this.docImageContextMenu;
            this.dtxViewer.Cursor = System.Windows.Forms.Cursors.Default;
            this.dtxViewer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dtxViewer.ImageInterpolationMode = Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer.InterpalationMode.High;
            this.dtxViewer.Location = new System.Drawing.Point(0, 51);
            this.dtxViewer.MouseAction = Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer.MouseActionMode.MoveImage;
            this.dtxViewer.Name = "dtxViewer";
            this.dtxViewer.PageIndex = 0;
            this.dtxViewer.Size = new System.Drawing.Size(726, 439);
            this.dtxViewer.TabIndex = 3;
            this.dtxViewer.TextSourceMode = Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer.TextSource.OCR;
            this.dtxViewer.Zoom = 1F;
            // 
            // docImageContextMenu
            // 
            this.docImageContextMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsCtxCopyImage,
            this.tsCtxCopyText,
            this.tsCtxCopyWord});
            this.docImageContextMenu.Name = "docImageContextMenu";
            this.docImageContextMenu.Size = new System.Drawing.Size(296, 70);
            this.docImageContextMenu.Opening += new System.ComponentModel.CancelEventHandler(this.docImageContextMenu_Opening);
            // 
            // tsCtxCopyImage
            // 
            this.tsCtxCopyImage.Name = "tsCtxCopyImage";
            this.tsCtxCopyImage.Size = new System.Drawing.Size(295, 22);
            this.tsCtxCopyImage.Text = "Copy image to the clipboard";
            this.tsCtxCopyImage.Click += new System.EventHandler(this.tsMenuCopyImage_Click);
            // 
            // tsCtxCopyText
            // 
            this.tsCtxCopyText.Name = "tsCtxCopyText";
            this.tsCtxCopyText.Size = new System.Drawing.Size(295, 22);
            this.tsCtxCopyText.Text = "Copy text to the clipboard";
            this.tsCtxCopyText.Click += new System.EventHandler(this.tsMenuCopyText_Click);
            // 
            // tsCtxCopyWord
            // 
            this.tsCtxCopyWord.Name = "tsCtxCopyWord";
            this.tsCtxCopyWord.Size = new System.Drawing.Size(295, 22);
            this.tsCtxCopyWord.Text = "tsCtxCopyWord";
            this.tsCtxCopyWord.Click += new System.EventHandler(this.tsCtxCopyWord_Click);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(726, 490);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.dtxViewer);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.menuStrip1);
            this.DataBindings.Add(new System.Windows.Forms.Binding("Location", global::FreeTextView.Properties.Settings.Default, "FormLocation", true, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged));
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = global::FreeTextView.Properties.Settings.Default.FormLocation;
            this.MainMenuStrip = this.menuStrip1;
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Freetext Viewer";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form1_FormClosing);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dragAndDropFileComponent1)).EndInit();
            this.docImageContextMenu.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.MenuStrip menuStrip1;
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

        private Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DTXViewer dtxViewer;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem tsMenuFileOpen;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripMenuItem tsMenuFileExit;
        private System.Windows.Forms.ToolStripMenuItem editToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.ToolStripMenuItem tsMenuCopyText;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
        private DragAndDropFileControlLibrary.DragAndDropFileComponent dragAndDropFileComponent1;
        private System.Windows.Forms.ToolStripButton btnShowImage;
        private System.Windows.Forms.ToolStripButton btnBoundingBoxes;
        private System.Windows.Forms.ToolStripComboBox tscbReco;
        private System.Windows.Forms.ToolStripLabel toolStripLabel1;
        private System.Windows.Forms.ToolStripButton btnShowOriginalImage;
        private System.Windows.Forms.ToolStripButton btnRotateImage;
        private System.Windows.Forms.ToolStripMenuItem tsMenuCopyImage;
        private System.Windows.Forms.ContextMenuStrip docImageContextMenu;
        private System.Windows.Forms.ToolStripMenuItem tsCtxCopyWord;
        private System.Windows.Forms.ToolStripMenuItem tsCtxCopyImage;
        private System.Windows.Forms.ToolStripMenuItem tsCtxCopyText;
        private System.Windows.Forms.ToolStripMenuItem tsMenuCopyInfo;
    }
}
