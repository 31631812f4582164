namespace Zendelor.BlankPageDetection
{
    partial class BlankPageConfig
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BlankPageConfig));
			this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
			this.StatusStrip = new System.Windows.Forms.StatusStrip();
			this.TSSPosition = new System.Windows.Forms.ToolStripStatusLabel();
			this.TSSLIngnoreMaskedPixel = new System.Windows.Forms.ToolStripStatusLabel();
			this.TSSLCountAllPixel = new System.Windows.Forms.ToolStripStatusLabel();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.nudLuminanceThreshold = new System.Windows.Forms.NumericUpDown();
			this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
			this.panel1 = new System.Windows.Forms.Panel();
			this.nudThreshold = new System.Windows.Forms.NumericUpDown();
			this.TSBToolZoom = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
			this.ToolStripPaint = new System.Windows.Forms.ToolStrip();
			this.TSBMaskClear = new System.Windows.Forms.ToolStripButton();
			this.TSBMaskPen = new System.Windows.Forms.ToolStripButton();
			this.TSBMaskRubber = new System.Windows.Forms.ToolStripButton();
			this.TSBToolWidthVerySmall = new System.Windows.Forms.ToolStripButton();
			this.TSBToolWidthSmall = new System.Windows.Forms.ToolStripButton();
			this.TSBToolWidthMedium = new System.Windows.Forms.ToolStripButton();
			this.TSBToolWidthLarge = new System.Windows.Forms.ToolStripButton();
			this.ToolStripMain = new System.Windows.Forms.ToolStrip();
			this.TSBClose = new System.Windows.Forms.ToolStripButton();
			this.TSBSave = new System.Windows.Forms.ToolStripButton();
			this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
			this.TSBPageList = new System.Windows.Forms.ToolStripComboBox();
			this.TSBNewPage = new System.Windows.Forms.ToolStripButton();
			this.TSBDeletePage = new System.Windows.Forms.ToolStripButton();
			this.TSBNewImage = new System.Windows.Forms.ToolStripButton();
			this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
			this.TSBFitPage = new System.Windows.Forms.ToolStripButton();
			this.TSBFitHeight = new System.Windows.Forms.ToolStripButton();
			this.TSBFitWidth = new System.Windows.Forms.ToolStripButton();
			this.TSBZoomIn = new System.Windows.Forms.ToolStripButton();
			this.TSBZoomOut = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton1 = new System.Windows.Forms.ToolStripLabel();
			this.TSBImageZoom = new System.Windows.Forms.ToolStripComboBox();
			this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
			this.TSBImageCut = new System.Windows.Forms.ToolStripButton();
			this.TSBImageMove = new System.Windows.Forms.ToolStripButton();
			this.TSBAutoTest = new System.Windows.Forms.ToolStripButton();
			this.ToolTipAddon = new System.Windows.Forms.ToolTip(this.components);
			this.ImageList = new System.Windows.Forms.ImageList(this.components);
			this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
			this.panel2 = new System.Windows.Forms.Panel();
			this.toolStrip1 = new System.Windows.Forms.ToolStrip();
			this.lblState2 = new System.Windows.Forms.ToolStripLabel();
			this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
			this.toolStripDropDownButton1 = new System.Windows.Forms.ToolStripDropDownButton();
			this.miModeAll = new System.Windows.Forms.ToolStripMenuItem();
			this.miModeMask = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripDropDownButton2 = new System.Windows.Forms.ToolStripDropDownButton();
			this.miGeometryScale = new System.Windows.Forms.ToolStripMenuItem();
			this.miGeometryOnSame = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
			this.StatusStrip.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudLuminanceThreshold)).BeginInit();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudThreshold)).BeginInit();
			this.ToolStripPaint.SuspendLayout();
			this.ToolStripMain.SuspendLayout();
			this.panel2.SuspendLayout();
			this.toolStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// toolStripSeparator4
			// 
			this.toolStripSeparator4.Name = "toolStripSeparator4";
			this.toolStripSeparator4.Size = new System.Drawing.Size(21, 6);
			// 
			// StatusStrip
			// 
			this.StatusStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.TSSPosition,
            this.TSSLIngnoreMaskedPixel,
            this.TSSLCountAllPixel});
			this.StatusStrip.Location = new System.Drawing.Point(0, 485);
			this.StatusStrip.Name = "StatusStrip";
			this.StatusStrip.Size = new System.Drawing.Size(753, 29);
			this.StatusStrip.TabIndex = 8;
			this.StatusStrip.Text = "statusStrip1";
			// 
			// TSSPosition
			// 
			this.TSSPosition.AutoSize = false;
			this.TSSPosition.AutoToolTip = true;
			this.TSSPosition.Name = "TSSPosition";
			this.TSSPosition.Size = new System.Drawing.Size(140, 24);
			this.TSSPosition.Text = "(,)";
			this.TSSPosition.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.TSSPosition.ToolTipText = "Mouse position and pixel value";
			// 
			// TSSLIngnoreMaskedPixel
			// 
			this.TSSLIngnoreMaskedPixel.AutoToolTip = true;
			this.TSSLIngnoreMaskedPixel.Image = ((System.Drawing.Image)(resources.GetObject("TSSLIngnoreMaskedPixel.Image")));
			this.TSSLIngnoreMaskedPixel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.TSSLIngnoreMaskedPixel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSSLIngnoreMaskedPixel.Name = "TSSLIngnoreMaskedPixel";
			this.TSSLIngnoreMaskedPixel.Size = new System.Drawing.Size(74, 24);
			this.TSSLIngnoreMaskedPixel.Text = "unknown";
			this.TSSLIngnoreMaskedPixel.ToolTipText = "Counted pixel (unmasked)";
			// 
			// TSSLCountAllPixel
			// 
			this.TSSLCountAllPixel.AutoToolTip = true;
			this.TSSLCountAllPixel.Image = ((System.Drawing.Image)(resources.GetObject("TSSLCountAllPixel.Image")));
			this.TSSLCountAllPixel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.TSSLCountAllPixel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSSLCountAllPixel.Name = "TSSLCountAllPixel";
			this.TSSLCountAllPixel.Size = new System.Drawing.Size(74, 24);
			this.TSSLCountAllPixel.Text = "unknown";
			this.TSSLCountAllPixel.ToolTipText = "Counted pixel (demaskiert)";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Enabled = false;
			this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F);
			this.label3.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.label3.Location = new System.Drawing.Point(158, 7);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(120, 15);
			this.label3.TabIndex = 10;
			this.label3.Text = "Pixel threshold value";
			this.label3.TextAlign = System.Drawing.ContentAlignment.TopRight;
			this.label3.Visible = false;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F);
			this.label2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.label2.Location = new System.Drawing.Point(7, 7);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(76, 15);
			this.label2.TabIndex = 9;
			this.label2.Text = "Threshold %";
			// 
			// nudLuminanceThreshold
			// 
			this.nudLuminanceThreshold.Enabled = false;
			this.nudLuminanceThreshold.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F);
			this.nudLuminanceThreshold.Location = new System.Drawing.Point(284, 4);
			this.nudLuminanceThreshold.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
			this.nudLuminanceThreshold.Name = "nudLuminanceThreshold";
			this.nudLuminanceThreshold.Size = new System.Drawing.Size(53, 21);
			this.nudLuminanceThreshold.TabIndex = 3;
			this.nudLuminanceThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.ToolTipAddon.SetToolTip(this.nudLuminanceThreshold, "Current setting for the pixel threshold value (1-254)");
			this.nudLuminanceThreshold.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
			this.nudLuminanceThreshold.Visible = false;
			this.nudLuminanceThreshold.ValueChanged += new System.EventHandler(this.NUDLuminanceThreshold_ValueChanged);
			this.nudLuminanceThreshold.KeyDown += new System.Windows.Forms.KeyEventHandler(this.NUDLuminanceThreshold_KeyDown);
			// 
			// toolStripSeparator5
			// 
			this.toolStripSeparator5.Name = "toolStripSeparator5";
			this.toolStripSeparator5.Size = new System.Drawing.Size(21, 6);
			// 
			// panel1
			// 
			this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.panel1.BackColor = System.Drawing.SystemColors.Control;
			this.panel1.Controls.Add(this.label3);
			this.panel1.Controls.Add(this.label2);
			this.panel1.Controls.Add(this.nudLuminanceThreshold);
			this.panel1.Controls.Add(this.nudThreshold);
			this.panel1.Location = new System.Drawing.Point(215, 25);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(508, 30);
			this.panel1.TabIndex = 11;
			// 
			// nudThreshold
			// 
			this.nudThreshold.DecimalPlaces = 2;
			this.nudThreshold.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F);
			this.nudThreshold.Increment = new decimal(new int[] {
            1,
            0,
            0,
            131072});
			this.nudThreshold.Location = new System.Drawing.Point(89, 4);
			this.nudThreshold.Name = "nudThreshold";
			this.nudThreshold.Size = new System.Drawing.Size(63, 21);
			this.nudThreshold.TabIndex = 2;
			this.nudThreshold.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			this.ToolTipAddon.SetToolTip(this.nudThreshold, "Current setting for the threshold (1 - 100 %)");
			this.nudThreshold.ValueChanged += new System.EventHandler(this.NUDThreshold_ValueChanged);
			this.nudThreshold.KeyDown += new System.Windows.Forms.KeyEventHandler(this.NUDThreshold_KeyDown);
			// 
			// TSBToolZoom
			// 
			this.TSBToolZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBToolZoom.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBToolZoom.Name = "TSBToolZoom";
			this.TSBToolZoom.Size = new System.Drawing.Size(21, 4);
			this.TSBToolZoom.Text = "Cut image";
			// 
			// toolStripSeparator6
			// 
			this.toolStripSeparator6.Name = "toolStripSeparator6";
			this.toolStripSeparator6.Size = new System.Drawing.Size(21, 6);
			// 
			// toolStripSeparator1
			// 
			this.toolStripSeparator1.Name = "toolStripSeparator1";
			this.toolStripSeparator1.Size = new System.Drawing.Size(6, 25);
			// 
			// ToolStripPaint
			// 
			this.ToolStripPaint.Dock = System.Windows.Forms.DockStyle.Right;
			this.ToolStripPaint.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.TSBMaskClear,
            this.toolStripSeparator6,
            this.TSBMaskPen,
            this.TSBMaskRubber,
            this.toolStripSeparator4,
            this.TSBToolWidthVerySmall,
            this.TSBToolWidthSmall,
            this.TSBToolWidthMedium,
            this.TSBToolWidthLarge,
            this.toolStripSeparator5,
            this.TSBToolZoom});
			this.ToolStripPaint.Location = new System.Drawing.Point(729, 25);
			this.ToolStripPaint.Name = "ToolStripPaint";
			this.ToolStripPaint.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional;
			this.ToolStripPaint.Size = new System.Drawing.Size(24, 460);
			this.ToolStripPaint.TabIndex = 10;
			this.ToolStripPaint.Text = "toolStrip1";
			this.ToolStripPaint.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.ToolStripPaint_ItemClicked);
			// 
			// TSBMaskClear
			// 
			this.TSBMaskClear.AutoSize = false;
			this.TSBMaskClear.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBMaskClear.Image = ((System.Drawing.Image)(resources.GetObject("TSBMaskClear.Image")));
			this.TSBMaskClear.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBMaskClear.Name = "TSBMaskClear";
			this.TSBMaskClear.Size = new System.Drawing.Size(20, 20);
			this.TSBMaskClear.ToolTipText = "Reset current masking";
			// 
			// TSBMaskPen
			// 
			this.TSBMaskPen.AutoSize = false;
			this.TSBMaskPen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBMaskPen.Image = ((System.Drawing.Image)(resources.GetObject("TSBMaskPen.Image")));
			this.TSBMaskPen.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBMaskPen.Name = "TSBMaskPen";
			this.TSBMaskPen.Size = new System.Drawing.Size(20, 20);
			this.TSBMaskPen.ToolTipText = "Pen";
			// 
			// TSBMaskRubber
			// 
			this.TSBMaskRubber.AutoSize = false;
			this.TSBMaskRubber.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBMaskRubber.Image = ((System.Drawing.Image)(resources.GetObject("TSBMaskRubber.Image")));
			this.TSBMaskRubber.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBMaskRubber.Name = "TSBMaskRubber";
			this.TSBMaskRubber.Size = new System.Drawing.Size(20, 20);
			this.TSBMaskRubber.ToolTipText = "Eraser";
			// 
			// TSBToolWidthVerySmall
			// 
			this.TSBToolWidthVerySmall.AutoSize = false;
			this.TSBToolWidthVerySmall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBToolWidthVerySmall.Image = ((System.Drawing.Image)(resources.GetObject("TSBToolWidthVerySmall.Image")));
			this.TSBToolWidthVerySmall.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBToolWidthVerySmall.Name = "TSBToolWidthVerySmall";
			this.TSBToolWidthVerySmall.Size = new System.Drawing.Size(20, 20);
			this.TSBToolWidthVerySmall.ToolTipText = "Very small die width";
			// 
			// TSBToolWidthSmall
			// 
			this.TSBToolWidthSmall.AutoSize = false;
			this.TSBToolWidthSmall.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBToolWidthSmall.Image = ((System.Drawing.Image)(resources.GetObject("TSBToolWidthSmall.Image")));
			this.TSBToolWidthSmall.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBToolWidthSmall.Name = "TSBToolWidthSmall";
			this.TSBToolWidthSmall.Size = new System.Drawing.Size(20, 20);
			this.TSBToolWidthSmall.ToolTipText = "Small die width";
			// 
			// TSBToolWidthMedium
			// 
			this.TSBToolWidthMedium.AutoSize = false;
			this.TSBToolWidthMedium.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBToolWidthMedium.Image = ((System.Drawing.Image)(resources.GetObject("TSBToolWidthMedium.Image")));
			this.TSBToolWidthMedium.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBToolWidthMedium.Name = "TSBToolWidthMedium";
			this.TSBToolWidthMedium.Size = new System.Drawing.Size(20, 20);
			this.TSBToolWidthMedium.ToolTipText = "Middle die width";
			// 
			// TSBToolWidthLarge
			// 
			this.TSBToolWidthLarge.AutoSize = false;
			this.TSBToolWidthLarge.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBToolWidthLarge.Image = ((System.Drawing.Image)(resources.GetObject("TSBToolWidthLarge.Image")));
			this.TSBToolWidthLarge.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBToolWidthLarge.Name = "TSBToolWidthLarge";
			this.TSBToolWidthLarge.Size = new System.Drawing.Size(20, 20);
			this.TSBToolWidthLarge.ToolTipText = "Large die width";
			// 
			// ToolStripMain
			// 
			this.ToolStripMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.TSBClose,
            this.TSBSave,
            this.toolStripSeparator1,
            this.toolStripLabel1,
            this.TSBPageList,
            this.TSBNewPage,
            this.TSBDeletePage,
            this.TSBNewImage,
            this.toolStripSeparator2,
            this.TSBFitPage,
            this.TSBFitHeight,
            this.TSBFitWidth,
            this.TSBZoomIn,
            this.TSBZoomOut,
            this.toolStripButton1,
            this.TSBImageZoom,
            this.toolStripSeparator3,
            this.TSBImageCut,
            this.TSBImageMove,
            this.TSBAutoTest});
			this.ToolStripMain.Location = new System.Drawing.Point(0, 0);
			this.ToolStripMain.Name = "ToolStripMain";
			this.ToolStripMain.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional;
			this.ToolStripMain.Size = new System.Drawing.Size(753, 25);
			this.ToolStripMain.TabIndex = 9;
			this.ToolStripMain.Text = "toolStrip1";
			this.ToolStripMain.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.ToolStripMain_ItemClicked);
			// 
			// TSBClose
			// 
			this.TSBClose.AutoSize = false;
			this.TSBClose.AutoToolTip = false;
			this.TSBClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBClose.Image = global::Zendelor.BlankPageDetection.Properties.Resources.back_16_16;
			this.TSBClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBClose.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBClose.Name = "TSBClose";
			this.TSBClose.Size = new System.Drawing.Size(20, 20);
			this.TSBClose.ToolTipText = "Close dialog";
			// 
			// TSBSave
			// 
			this.TSBSave.AutoSize = false;
			this.TSBSave.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBSave.Enabled = false;
			this.TSBSave.Image = global::Zendelor.BlankPageDetection.Properties.Resources.SaveProject_16_16;
			this.TSBSave.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBSave.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBSave.Name = "TSBSave";
			this.TSBSave.Size = new System.Drawing.Size(20, 20);
			this.TSBSave.Text = "Save";
			this.TSBSave.Visible = false;
			// 
			// toolStripLabel1
			// 
			this.toolStripLabel1.Name = "toolStripLabel1";
			this.toolStripLabel1.Size = new System.Drawing.Size(35, 22);
			this.toolStripLabel1.Text = "Page:";
			// 
			// TSBPageList
			// 
			this.TSBPageList.AutoToolTip = true;
			this.TSBPageList.DropDownHeight = 400;
			this.TSBPageList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.TSBPageList.DropDownWidth = 121;
			this.TSBPageList.IntegralHeight = false;
			this.TSBPageList.Name = "TSBPageList";
			this.TSBPageList.Size = new System.Drawing.Size(80, 25);
			this.TSBPageList.ToolTipText = "Blank page definitions";
			this.TSBPageList.SelectedIndexChanged += new System.EventHandler(this.TSBPageList_SelectedIndexChanged);
			// 
			// TSBNewPage
			// 
			this.TSBNewPage.AutoSize = false;
			this.TSBNewPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBNewPage.Enabled = false;
			this.TSBNewPage.Image = global::Zendelor.BlankPageDetection.Properties.Resources.FitToPage_16_16;
			this.TSBNewPage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBNewPage.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBNewPage.Name = "TSBNewPage";
			this.TSBNewPage.Size = new System.Drawing.Size(20, 20);
			this.TSBNewPage.ToolTipText = "Scale to whole side";
			this.TSBNewPage.Visible = false;
			this.TSBNewPage.Click += new System.EventHandler(this.TSBNewPage_Click);
			// 
			// TSBDeletePage
			// 
			this.TSBDeletePage.AutoSize = false;
			this.TSBDeletePage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBDeletePage.Enabled = false;
			this.TSBDeletePage.Image = global::Zendelor.BlankPageDetection.Properties.Resources.delete_16_16;
			this.TSBDeletePage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBDeletePage.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBDeletePage.Name = "TSBDeletePage";
			this.TSBDeletePage.Size = new System.Drawing.Size(20, 20);
			this.TSBDeletePage.ToolTipText = "Zoom out";
			this.TSBDeletePage.Visible = false;
			this.TSBDeletePage.Click += new System.EventHandler(this.TSBDeletePage_Click);
			// 
			// TSBNewImage
			// 
			this.TSBNewImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBNewImage.Image = global::Zendelor.BlankPageDetection.Properties.Resources.folder_open_16_16;
			this.TSBNewImage.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBNewImage.Name = "TSBNewImage";
			this.TSBNewImage.Size = new System.Drawing.Size(23, 22);
			this.TSBNewImage.Text = "New Image";
			this.TSBNewImage.ToolTipText = "Exchange blank page image";
			this.TSBNewImage.Click += new System.EventHandler(this.TSBNewImage_Click);
			// 
			// toolStripSeparator2
			// 
			this.toolStripSeparator2.Name = "toolStripSeparator2";
			this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
			// 
			// TSBFitPage
			// 
			this.TSBFitPage.AutoSize = false;
			this.TSBFitPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBFitPage.Image = global::Zendelor.BlankPageDetection.Properties.Resources.FitToPage_16_16;
			this.TSBFitPage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBFitPage.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBFitPage.Name = "TSBFitPage";
			this.TSBFitPage.Size = new System.Drawing.Size(20, 20);
			this.TSBFitPage.ToolTipText = "Scale to whole side";
			// 
			// TSBFitHeight
			// 
			this.TSBFitHeight.AutoSize = false;
			this.TSBFitHeight.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBFitHeight.Image = global::Zendelor.BlankPageDetection.Properties.Resources.FitToHeight_16_16;
			this.TSBFitHeight.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBFitHeight.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBFitHeight.Name = "TSBFitHeight";
			this.TSBFitHeight.Size = new System.Drawing.Size(20, 20);
			this.TSBFitHeight.ToolTipText = "Scale to side height";
			// 
			// TSBFitWidth
			// 
			this.TSBFitWidth.AutoSize = false;
			this.TSBFitWidth.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBFitWidth.Image = global::Zendelor.BlankPageDetection.Properties.Resources.FitToWidth_16_16;
			this.TSBFitWidth.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBFitWidth.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBFitWidth.Name = "TSBFitWidth";
			this.TSBFitWidth.Size = new System.Drawing.Size(20, 20);
			this.TSBFitWidth.ToolTipText = "Scale to side width";
			// 
			// TSBZoomIn
			// 
			this.TSBZoomIn.AutoSize = false;
			this.TSBZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBZoomIn.Image = global::Zendelor.BlankPageDetection.Properties.Resources.ZoomIn_16_16;
			this.TSBZoomIn.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBZoomIn.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBZoomIn.Name = "TSBZoomIn";
			this.TSBZoomIn.Size = new System.Drawing.Size(20, 20);
			this.TSBZoomIn.ToolTipText = "Zoom in";
			// 
			// TSBZoomOut
			// 
			this.TSBZoomOut.AutoSize = false;
			this.TSBZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBZoomOut.Image = global::Zendelor.BlankPageDetection.Properties.Resources.ZoomOut_16_16;
			this.TSBZoomOut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBZoomOut.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBZoomOut.Name = "TSBZoomOut";
			this.TSBZoomOut.Size = new System.Drawing.Size(20, 20);
			this.TSBZoomOut.ToolTipText = "Zoom out";
			// 
			// toolStripButton1
			// 
			this.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
			this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton1.Name = "toolStripButton1";
			this.toolStripButton1.Size = new System.Drawing.Size(37, 22);
			this.toolStripButton1.Text = "Zoom:";
			// 
			// TSBImageZoom
			// 
			this.TSBImageZoom.Name = "TSBImageZoom";
			this.TSBImageZoom.Size = new System.Drawing.Size(121, 25);
			this.TSBImageZoom.SelectedIndexChanged += new System.EventHandler(this.TSBImageZoom_SelectedIndexChanged);
			this.TSBImageZoom.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TSBImageZoom_KeyDown);
			// 
			// toolStripSeparator3
			// 
			this.toolStripSeparator3.Name = "toolStripSeparator3";
			this.toolStripSeparator3.Size = new System.Drawing.Size(6, 25);
			// 
			// TSBImageCut
			// 
			this.TSBImageCut.AutoSize = false;
			this.TSBImageCut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBImageCut.Image = global::Zendelor.BlankPageDetection.Properties.Resources.Image1;
			this.TSBImageCut.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBImageCut.Name = "TSBImageCut";
			this.TSBImageCut.Size = new System.Drawing.Size(20, 20);
			this.TSBImageCut.Text = "Zoom image";
			// 
			// TSBImageMove
			// 
			this.TSBImageMove.AutoSize = false;
			this.TSBImageMove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBImageMove.Image = ((System.Drawing.Image)(resources.GetObject("TSBImageMove.Image")));
			this.TSBImageMove.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBImageMove.Name = "TSBImageMove";
			this.TSBImageMove.Size = new System.Drawing.Size(20, 20);
			this.TSBImageMove.Text = "Move image";
			// 
			// TSBAutoTest
			// 
			this.TSBAutoTest.AutoSize = false;
			this.TSBAutoTest.Checked = true;
			this.TSBAutoTest.CheckState = System.Windows.Forms.CheckState.Checked;
			this.TSBAutoTest.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.TSBAutoTest.Image = global::Zendelor.BlankPageDetection.Properties.Resources.button_accept_16_16;
			this.TSBAutoTest.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.TSBAutoTest.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.TSBAutoTest.Name = "TSBAutoTest";
			this.TSBAutoTest.Size = new System.Drawing.Size(20, 20);
			this.TSBAutoTest.Text = "Autotest";
			// 
			// ImageList
			// 
			this.ImageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImageList.ImageStream")));
			this.ImageList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// openFileDialog1
			// 
			this.openFileDialog1.FileName = "openFileDialog1";
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.toolStrip1);
			this.panel2.Location = new System.Drawing.Point(0, 25);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(221, 30);
			this.panel2.TabIndex = 12;
			// 
			// toolStrip1
			// 
			this.toolStrip1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblState2,
            this.toolStripSeparator7,
            this.toolStripDropDownButton1,
            this.toolStripDropDownButton2,
            this.toolStripSeparator8});
			this.toolStrip1.Location = new System.Drawing.Point(0, 0);
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
			this.toolStrip1.Size = new System.Drawing.Size(221, 30);
			this.toolStrip1.TabIndex = 0;
			this.toolStrip1.Text = "toolStrip1";
			this.toolStrip1.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.toolStrip1_ItemClicked);
			// 
			// lblState2
			// 
			this.lblState2.Image = global::Zendelor.BlankPageDetection.Properties.Resources.ledgrey_16_16;
			this.lblState2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.lblState2.Margin = new System.Windows.Forms.Padding(10, 1, 10, 2);
			this.lblState2.Name = "lblState2";
			this.lblState2.Size = new System.Drawing.Size(16, 27);
			// 
			// toolStripSeparator7
			// 
			this.toolStripSeparator7.Name = "toolStripSeparator7";
			this.toolStripSeparator7.Size = new System.Drawing.Size(6, 30);
			// 
			// toolStripDropDownButton1
			// 
			this.toolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripDropDownButton1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miModeAll,
            this.miModeMask});
			this.toolStripDropDownButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDropDownButton1.Image")));
			this.toolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripDropDownButton1.Margin = new System.Windows.Forms.Padding(10, 1, 10, 2);
			this.toolStripDropDownButton1.Name = "toolStripDropDownButton1";
			this.toolStripDropDownButton1.Size = new System.Drawing.Size(46, 27);
			this.toolStripDropDownButton1.Text = "Mode";
			// 
			// miModeAll
			// 
			this.miModeAll.Checked = true;
			this.miModeAll.CheckState = System.Windows.Forms.CheckState.Checked;
			this.miModeAll.Name = "miModeAll";
			this.miModeAll.Size = new System.Drawing.Size(170, 22);
			this.miModeAll.Text = "All pixel";
			this.miModeAll.Click += new System.EventHandler(this.miModeAll_Click);
			// 
			// miModeMask
			// 
			this.miModeMask.Name = "miModeMask";
			this.miModeMask.Size = new System.Drawing.Size(170, 22);
			this.miModeMask.Text = "Ignore masked pixel";
			this.miModeMask.Click += new System.EventHandler(this.miModeMask_Click);
			// 
			// toolStripDropDownButton2
			// 
			this.toolStripDropDownButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripDropDownButton2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miGeometryScale,
            this.miGeometryOnSame});
			this.toolStripDropDownButton2.Image = ((System.Drawing.Image)(resources.GetObject("toolStripDropDownButton2.Image")));
			this.toolStripDropDownButton2.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripDropDownButton2.Name = "toolStripDropDownButton2";
			this.toolStripDropDownButton2.Size = new System.Drawing.Size(94, 27);
			this.toolStripDropDownButton2.Text = "Page Geometry";
			// 
			// miGeometryScale
			// 
			this.miGeometryScale.Name = "miGeometryScale";
			this.miGeometryScale.Size = new System.Drawing.Size(216, 22);
			this.miGeometryScale.Text = "Scale to fit incoming image";
			this.miGeometryScale.Click += new System.EventHandler(this.miGeometryScale_Click);
			// 
			// miGeometryOnSame
			// 
			this.miGeometryOnSame.Name = "miGeometryOnSame";
			this.miGeometryOnSame.Size = new System.Drawing.Size(216, 22);
			this.miGeometryOnSame.Text = "Apply on same geometry only";
			this.miGeometryOnSame.Click += new System.EventHandler(this.miGeometryOnSame_Click);
			// 
			// toolStripSeparator8
			// 
			this.toolStripSeparator8.Margin = new System.Windows.Forms.Padding(10, 0, 0, 0);
			this.toolStripSeparator8.Name = "toolStripSeparator8";
			this.toolStripSeparator8.Size = new System.Drawing.Size(6, 30);
			// 
			// BlankPageConfig
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.ToolStripPaint);
			this.Controls.Add(this.ToolStripMain);
			this.Controls.Add(this.StatusStrip);
			this.Controls.Add(this.panel1);
			this.Name = "BlankPageConfig";
			this.Size = new System.Drawing.Size(753, 514);
			this.StatusStrip.ResumeLayout(false);
			this.StatusStrip.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudLuminanceThreshold)).EndInit();
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.nudThreshold)).EndInit();
			this.ToolStripPaint.ResumeLayout(false);
			this.ToolStripPaint.PerformLayout();
			this.ToolStripMain.ResumeLayout(false);
			this.ToolStripMain.PerformLayout();
			this.panel2.ResumeLayout(false);
			this.panel2.PerformLayout();
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.StatusStrip StatusStrip;
        private System.Windows.Forms.ToolStripStatusLabel TSSPosition;
        private System.Windows.Forms.ToolStripStatusLabel TSSLIngnoreMaskedPixel;
        private System.Windows.Forms.ToolStripStatusLabel TSSLCountAllPixel;
        private System.Windows.Forms.ToolStripButton TSBToolWidthVerySmall;
		private System.Windows.Forms.ToolStripButton TSBMaskRubber;
		private System.Windows.Forms.ToolStripButton TSBToolWidthSmall;
        private System.Windows.Forms.ToolTip ToolTipAddon;
		private System.Windows.Forms.ToolStripButton TSBMaskPen;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ToolStripButton TSBToolWidthMedium;
		private System.Windows.Forms.NumericUpDown nudLuminanceThreshold;
		private System.Windows.Forms.ToolStripButton TSBToolWidthLarge;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.NumericUpDown nudThreshold;
		private System.Windows.Forms.ToolStripButton TSBToolZoom;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
		private System.Windows.Forms.ToolStripButton TSBMaskClear;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
		private System.Windows.Forms.ToolStripButton TSBFitPage;
		private System.Windows.Forms.ToolStripButton TSBClose;
		private System.Windows.Forms.ToolStripButton TSBSave;
		private System.Windows.Forms.ToolStrip ToolStripPaint;
		private System.Windows.Forms.ToolStripButton TSBFitHeight;
		private System.Windows.Forms.ToolStrip ToolStripMain;
		private System.Windows.Forms.ToolStripButton TSBFitWidth;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
		private System.Windows.Forms.ToolStripButton TSBZoomIn;
		private System.Windows.Forms.ToolStripButton TSBZoomOut;
		private System.Windows.Forms.ToolStripLabel toolStripButton1;
		private System.Windows.Forms.ToolStripComboBox TSBImageZoom;
		private System.Windows.Forms.ToolStripButton TSBImageCut;
		private System.Windows.Forms.ToolStripButton TSBImageMove;
		private System.Windows.Forms.ToolStripButton TSBAutoTest;
		private System.Windows.Forms.ImageList ImageList;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
		private System.Windows.Forms.ToolStripButton TSBNewPage;
		private System.Windows.Forms.ToolStripComboBox TSBPageList;
		private System.Windows.Forms.ToolStripButton TSBDeletePage;
		private System.Windows.Forms.ToolStripLabel toolStripLabel1;
		private System.Windows.Forms.OpenFileDialog openFileDialog1;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ToolStrip toolStrip1;
		private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton1;
		private System.Windows.Forms.ToolStripMenuItem miModeAll;
		private System.Windows.Forms.ToolStripMenuItem miModeMask;
		private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton2;
		private System.Windows.Forms.ToolStripMenuItem miGeometryScale;
		private System.Windows.Forms.ToolStripMenuItem miGeometryOnSame;
		private System.Windows.Forms.ToolStripLabel lblState2;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
		private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
		private System.Windows.Forms.ToolStripButton TSBNewImage;
	}
}
