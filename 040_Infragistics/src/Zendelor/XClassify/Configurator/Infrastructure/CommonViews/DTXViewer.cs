/*
 * Shows one page of a loaded TIFF document in a scrolling panel, drawn either as the page image or
 * as text from OCR words, word tokens or XTokens, with optional bounding boxes and custom regions
 * on top. Loading methods pass data to an XDocument. Selecting a page fetches an XPage, and
 * RecalculatePictureBox sizes and places it in the panel from the shared zoom factor and view
 * mode. The PictureBox Paint handler draws only what meets the clip area, scaling page coordinates
 * by that zoom. Mouse handlers either drag-scroll the panel or draw a cut rectangle that becomes a
 * new zoom and scroll position on release, and hovering shows a tooltip for the word, XTokens and
 * regions under the pointer. In Auto interpolation a 500 ms timer repaints in high quality after a
 * page is shown.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

using Zendelor.DRecoResult.Interop;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    /// <summary>
    /// Summary description for DTXViewer.
    /// </summary>
    public class DTXViewer : System.Windows.Forms.UserControl
    {
        #region Diagnostics
        /// <summary>
        /// Win32 debug output API: text goes to an attached debugger or a debug-output viewer, not
        /// to the .NET Trace listeners.
        /// </summary>
        [DllImport("kernel32.dll", CharSet=CharSet.Ansi, EntryPoint = "OutputDebugString")]
        private static extern void OutputDebugString(string lpOutputString);

        /// <summary>
        /// Writes one prefixed line that names only the calling method.
        /// </summary>
        private void safeTrace(string source)
        {
            OutputDebugString(
                "SolutionDesigner::CommonViews::DTXViewer: " +
                source + Environment.NewLine
                );
        } 

        /// <summary>
        /// Writes a prefixed line of the form "source: message", used by the paint, clipboard and
        /// tooltip paths.
        /// </summary>
        private void safeTrace(string source, string message)
        {
            OutputDebugString(
                "SolutionDesigner::CommonViews::DTXViewer: " +
                source + ": " + message + Environment.NewLine
                );
        } 
        #endregion

        #region Declarations
        /// <summary>
        /// Retrieves system metrics.
        /// </summary>
        private static int getSystemMetrics(int nIndex)
            => nIndex == SM_CXVSCROLL ? SystemInformation.VerticalScrollBarWidth : SystemInformation.HorizontalScrollBarHeight;
        /// <summary>
        /// Width of a vertical scrollbar.
        /// </summary>
        private const int SM_CXVSCROLL = 2;
        /// <summary>
        /// Height of a horizontal scrollbar.
        /// </summary>
        private const int SM_CYHSCROLL = 3;
        /// <summary>
        /// Raised by RefreshTimer_Tick after the control has repainted with high-quality
        /// interpolation.
        /// </summary>
        public event System.EventHandler OnHqImageReloaded;
        /// <summary>
        /// Chooses the layer PictureBox_Paint draws: the page image or exactly one of the text
        /// sources, never both.
        /// </summary>
        private TextSource _textSourceMode = TextSource.Image;
        /// <summary>
        /// Flag set of bounding-box overlays; values combine, e.g. Words | OCR = 6 draws orange
        /// word-token boxes and green OCR boxes.
        /// </summary>
        private BoundingBoxSource _boundingBoxSource = BoundingBoxSource.None;
        /// <summary>
        /// When true, Paint draws only a window-coloured frame and RecalculatePictureBox returns
        /// without resizing or moving anything.
        /// </summary>
        private bool _blockImage = false;
        /// <summary>
        /// Set only around the Zoom change in PictureBox_MouseUp, so RecalculatePictureBox skips
        /// its own Refresh and the picture is refreshed once, after the new scroll position is
        /// applied.
        /// </summary>
        private bool _blockScroll = false;
        /// <summary>
        /// Decides whether a left drag scrolls the panel or draws a cut rectangle; MouseAction also
        /// swaps the cursor when it changes.
        /// </summary>
        private MouseActionMode _mouseActionMode = MouseActionMode.MoveImage;
        /// <summary>
        /// Font family and style used for every text layer; both are handed to XWord.DrawText
        /// together with _stringFormat and _textPath. The family is disposed in MyDispose.
        /// </summary>
        private FontFamily _fontFamily = new System.Drawing.FontFamily("Arial");
        private FontStyle _fontStyle = FontStyle.Regular;
        /// <summary>
        /// Text brush for the OCR layer on screen; the clipboard image uses black instead.
        /// </summary>
        private Brush _OCRBrush;
        /// <summary>
        /// Text brush for the word-token layer on screen.
        /// </summary>
        private Brush _WordsBrush;
        /// <summary>
        /// Fill for custom regions whose type draws no text; alpha 50 of 255 gives a roughly 20%
        /// opaque yellow.
        /// </summary>
        private Brush _RectFillBrush;
        private StringFormat _stringFormat = new StringFormat();
        /// <summary>
        /// One path object shared by all DrawText calls instead of one per word.
        /// </summary>
        private GraphicsPath _textPath = new GraphicsPath();
        /// <summary>
        /// Text brush per XToken type id. An entry is added only the first time an id is
        /// registered, so a later call with the same id keeps the first brush. Paint and the
        /// clipboard image index it directly, so every drawn type id must be registered first.
        /// </summary>
        private Dictionary<int, Brush> _xtokenBrushDictionary = new Dictionary<int, Brush>();
        /// <summary>
        /// Bounding-box pen per XToken type id, first registration wins; Paint rewrites every pen's
        /// width to the current border size.
        /// </summary>
        private Dictionary<int, Pen> _xtokenBBoxPenDictionary = new Dictionary<int, Pen>();
        /// <summary>
        /// Filled only by LoadCustomRegions; in Paint an id that is missing here counts as "draw
        /// text".
        /// </summary>
        private Dictionary<int, bool> _xtokenDrawTextDictionary = new Dictionary<int, bool>();

        /// <summary>
        /// Raised during drag-scrolling with the new scroll offset in the X and Y of the event
        /// args, so another viewer can follow it through SetScrollPosition.
        /// </summary>
        public event MouseEventHandler ScrollPositionChanged;

        /// <summary>
        /// Tooltip text last shown; the tooltip is shown again only when the text changes, not on
        /// every mouse move.
        /// </summary>
        private string _lastText;
        /// <summary>
        /// The loaded document; created here and disposed and set to null in MyDispose, after which
        /// the null checks in most methods make them do nothing.
        /// </summary>
        private XDocument _xDocument = new XDocument();
        /// <summary>
        /// Page on display; null until showPageImage or GetImageForClipboard fetches one, and
        /// cleared by LoadDocument.
        /// </summary>
        private XPage _xPage;
        private int _pageIndex = 0;
        /// <summary>
        /// True while RecalculatePictureBox resizes and moves the PictureBox, so paints raised in
        /// between draw only a frame and nested recalculations return at once.
        /// </summary>
        private bool _IgnorePaintEvent = false;
        /// <summary>
        /// Screen pixels per page pixel: at 0.5 a 2000 px wide page is shown 1000 px wide.
        /// recalculateZoom overwrites it in every mode except CutOut.
        /// </summary>
        private float _zoom = 0.5f;
        /// <summary>
        /// Tells recalculateZoom how to derive _zoom; CutOut keeps whatever value the Zoom setter
        /// stored.
        /// </summary>
        private ImageViewMode _imageViewMode = ImageViewMode.HorizontalFit;
        private InterpalationMode _InterpolationMode = InterpalationMode.Auto;
        /// <summary>
        /// Set by the refresh timer to force high interpolation; cleared again when showPageImage
        /// shows a page in Image mode.
        /// </summary>
        private bool _paintHQ = false;
        /// <summary>
        /// Left-button press position in PictureBox coordinates; Point.Empty is the "not set"
        /// marker.
        /// </summary>
        private Point _clickPosition = System.Drawing.Point.Empty;
        /// <summary>
        /// End of the current cut drag in PictureBox coordinates.
        /// </summary>
        private Point _currentMousePosition = System.Drawing.Point.Empty;
        /// <summary>
        /// Cut rectangle currently outlined, in PictureBox coordinates; Paint draws it in CutImage
        /// mode.
        /// </summary>
        private Rectangle _lastRect;
        private Point _maxCutMousePosition = System.Drawing.Point.Empty;
        /// <summary>
        /// Panel scroll offset as positive numbers (AutoScrollPosition negated), kept between drags
        /// so each drag continues from the last offset.
        /// </summary>
        private Point _scrollPosition = Point.Empty;
        private Panel panContainer;
        private PictureBox PictureBox;
        /// <summary>
        /// Makes the paint-exception message box appear only once per control; later exceptions
        /// only go to Trace.
        /// </summary>
        private bool _argExceptionOnPaintShown = false;
        /// <summary>
        /// One-shot timer: showPageImage starts it and its Tick handler stops it before repainting.
        /// </summary>
        private System.Windows.Forms.Timer refreshTimer;
        private System.Windows.Forms.ToolTip toolTipWord;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Text layer choices; Image draws the bitmap, the other three draw recognised text in its
        /// bounding boxes.
        /// </summary>
        public enum TextSource
        {
            Image,
            OCR,
            Words,
            XTokens
        }

        [Flags]
        public enum BoundingBoxSource
        {
            None = 0,
            OCR = 1,
            Words = 2,
            XTokens = 4
        }

        /// <summary>
        /// How recalculateZoom sets the zoom: Full is 1, the three fit modes fit width, height or
        /// both to the panel, and CutOut keeps the zoom set from outside.
        /// </summary>
        public enum ImageViewMode
        {
            CutOut = 0,
            HorizontalFit = 1,
            VertikalFit = 2,
            WindowFit = 3,
            Full = 4
        }

        /// <summary>
        /// Auto paints low quality first and switches to high quality when the refresh timer fires.
        /// </summary>
        public enum InterpalationMode
        {
            High = 0,
            Low = 1,
            Auto = 2
        }

        /// <summary>
        /// Left-drag behaviour: drawing a zoom rectangle or scrolling the image.
        /// </summary>
        public enum MouseActionMode
        {
            CutImage = 0,
            MoveImage = 1
        }

        /// <summary>
        /// Only stores the mode; no repaint or relayout follows until the next paint.
        /// </summary>
        public TextSource TextSourceMode
        {
            get { return _textSourceMode; }
            set { _textSourceMode = value; }
        }

        /// <summary>
        /// Only stores the flags; the overlays change on the next paint.
        /// </summary>
        public BoundingBoxSource BoundingBoxMode
        {
            get { return _boundingBoxSource; }
            set { _boundingBoxSource = value; }
        }

        /// <summary>
        /// Only stores the flag; neither a repaint nor a relayout is triggered here.
        /// </summary>
        public bool BlockImage
        {
            get { return _blockImage; }
            set { _blockImage = value; }
        }
        #endregion

        #region Constructor & Destructor
        /// <summary>
        /// Constructor
        /// </summary>
        public DTXViewer()
        {
            // Has to run before the following lines, which use PictureBox.
            InitializeComponent();
            this.SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
            PictureBox.BackColor = System.Drawing.Color.White;
            // Centres each word's text in its box both across and down.
            _stringFormat.Alignment = StringAlignment.Center; 
            _stringFormat.LineAlignment = StringAlignment.Center; 
            _OCRBrush = Brushes.DarkBlue;
            _WordsBrush = Brushes.DarkBlue;
            _RectFillBrush = new SolidBrush(Color.FromArgb(50, 255, 255, 0));
        }

        /// <summary>
        /// Releases the document and the GDI+ objects the control owns; after it _xDocument is null
        /// and _xPage is cleared.
        /// </summary>
        private void MyDispose(bool disposing)
        {
            _pageIndex = 0;
            if (_xDocument != null)
            {
                _xDocument.Dispose();
                _xDocument = null;
            }
            _xPage = null;
            _textPath.Dispose();
            _fontFamily.Dispose();
            _stringFormat.Dispose();
        }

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
            // Runs after base.Dispose, so child controls and components are already released when
            // the document is freed.
            MyDispose(disposing);
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.panContainer = new System.Windows.Forms.Panel();
            this.PictureBox = new System.Windows.Forms.PictureBox();
            this.refreshTimer = new System.Windows.Forms.Timer(this.components);
            this.toolTipWord = new System.Windows.Forms.ToolTip(this.components);
            this.panContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox)).BeginInit();
            this.SuspendLayout();
            // panContainer
            this.panContainer.AutoScroll = true;
            this.panContainer.Controls.Add(this.PictureBox);
            this.panContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panContainer.Location = new System.Drawing.Point(0, 0);
            this.panContainer.Name = "panContainer";
            this.panContainer.Size = new System.Drawing.Size(149, 102);
            this.panContainer.TabIndex = 0;
            this.panContainer.Resize += new System.EventHandler(this.panel1_Resize);
            // PictureBox
            this.PictureBox.Location = new System.Drawing.Point(3, 13);
            this.PictureBox.Name = "PictureBox";
            this.PictureBox.Size = new System.Drawing.Size(100, 50);
            this.PictureBox.TabIndex = 0;
            this.PictureBox.TabStop = false;
            this.PictureBox.MouseMove += new System.Windows.Forms.MouseEventHandler(this.PictureBox_MouseMove);
            this.PictureBox.MouseDown += new System.Windows.Forms.MouseEventHandler(this.PictureBox_MouseDown);
            this.PictureBox.Paint += new System.Windows.Forms.PaintEventHandler(this.PictureBox_Paint);
            this.PictureBox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.PictureBox_MouseUp);
            // refreshTimer
            this.refreshTimer.Interval = 500;
            this.refreshTimer.Tick += new System.EventHandler(this.RefreshTimer_Tick);
            // DTXViewer
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panContainer);
            this.DoubleBuffered = true;
            this.Name = "DTXViewer";
            this.Size = new System.Drawing.Size(149, 102);
            this.KeyUp += new System.Windows.Forms.KeyEventHandler(this.DTXViewer_KeyUp);
            this.panContainer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>
        /// Forwards to the document; the page on display, zoom and scroll position are left as they
        /// are.
        /// </summary>
        public void Reset()
        {
            if (_xDocument != null)
            {
                _xDocument.Reset();
            }
        }

        public void ShowErrorImage()
        {
            // Only sets the PictureBox's own Image property; _xPage and the document stay
            // unchanged.
            PictureBox.Image = PictureBox.ErrorImage;
        }

        #region xDocument 
        /// <summary>
        /// These read-only properties pass straight through to the document with no null check.
        /// </summary>
        public int PageCount
        {
            get { return _xDocument.PageCount; }
        }

        public bool FreetextLoaded
        {
            get { return _xDocument.FreetextLoaded; }
        }

        public string FreetextId
        {
            get { return _xDocument.FreetextId; }
        }

        public bool WordsLoaded
        {
            get { return _xDocument.WordsLoaded; }
        }

        public bool XTokensLoaded
        {
            get { return _xDocument.XTokensLoaded; }
        }

        public MouseActionMode MouseAction
        {
            get { return _mouseActionMode; }
            // Besides storing the mode, switches the cursor: cross for cutting, default arrow
            // otherwise.
            set
            {
                _mouseActionMode = value;
                if (_mouseActionMode == MouseActionMode.CutImage)
                {
                    Cursor = Cursors.Cross;
                }
                else
                {
                    Cursor = Cursors.Default;
                }
            }
        }

        public int PageIndex
        {
            get { return _pageIndex; }
            // An index at or past PageCount is ignored and the current page stays; a valid index
            // is stored and the page shown at once.
            set
            {
                int newPageIndex = value;
                if (_xDocument != null && newPageIndex < _xDocument.PageCount)
                {
                    _pageIndex = newPageIndex;
                    showPageImage();
                }
            }
        }
        #endregion

        #region xDocument functions
        /// <summary>
        /// Hides the PictureBox so the page reappears only when a later RecalculatePictureBox, e.g.
        /// from PageIndex or a panel resize, makes it visible again.
        /// </summary>
        public void ResetImage(bool showOriginalImage)
        {
            if (_xDocument != null)
            {
                _xDocument.ResetPageImages(showOriginalImage);
                PictureBox.Visible = false;
            }
        }

        /// <summary>
        /// Same hiding as ResetImage, so the rotated page shows after the next relayout.
        /// </summary>
        public void RotateImageManually()
        {
            if (_xDocument != null && _xPage != null)
            {
                _xPage.RotateImageManually();
                PictureBox.Visible = false;
            }
        }

        /// <summary>
        /// Starts at page 0 with no current page, so Paint draws only a frame until PageIndex is
        /// set; the first page is not shown here. The result is that of LoadFromTiffFile.
        /// </summary>
        public bool LoadDocument(string FilePath)
        {
            _pageIndex = 0;
            _xPage = null;

            if (_xDocument.LoadFromTiffFile(FilePath))
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Sets freetext. Parameter fillStruct must be 'false' if the given word list has already been filled by an XMLClient.
        /// </summary>
        /// <param name="ftResult">Freetext data structure.</param>
        /// <param name="freetextId">Freetext Id.</param>
        /// <param name="showOriginalImage">Show original image. Don't read page images.</param>
        /// <param name="fillStruct">Indicates, if words must be added to the freetext data structure.<para>Must be 'false' if the given word list has already been filled by an XMLClient.</para></param>
        /// <returns>true/false.</returns>
        public bool SetFreetext(Pages ftResult, string freetextId, bool showOriginalImage, bool fillStruct)
        {
            // Without a document nothing is loaded and false is returned.
            if (_xDocument == null)
            {
                return false;
            }
            else
            {
                return _xDocument.LoadFreetext(ftResult, freetextId, showOriginalImage, fillStruct);
            }
        }

        public bool LoadXTokenUniverseWords(List<TokenHitInfo> tokenList)
        {
            if (_xDocument != null)
            {
                return _xDocument.LoadXTokenUniverseWords(tokenList);
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Registers the brush and pen for the type id the first time it appears, then passes the
        /// tokens to the document. Paint looks both up by id, so this registration has to happen
        /// before XTokens of that type are drawn.
        /// </summary>
        public bool LoadXTokens(List<TokenHitInfo> tokenList, int xtokenTypeId, Brush brush, Pen pen)
        {
            if (_xDocument != null)
            {
                if (!_xtokenBrushDictionary.ContainsKey(xtokenTypeId))
                {
                    _xtokenBrushDictionary.Add(xtokenTypeId, brush);
                }
                if (!_xtokenBBoxPenDictionary.ContainsKey(xtokenTypeId))
                {
                    _xtokenBBoxPenDictionary.Add(xtokenTypeId, pen);
                }
                return _xDocument.LoadXTokens(tokenList, xtokenTypeId);
            }
            else
            {
                return false;
            }
        }

        public void ClearCustomRegions(int xtokenTypeId)
        {
            if (_xDocument != null)
            {
                _xDocument.ClearCustomRegions(xtokenTypeId);
            } 
        }

        /// <summary>
        /// Like LoadXTokens, but the pen is built from the region colour at width 2 (Paint later
        /// rewrites the width) and the DrawText flag is stored as well. Only the first registration
        /// of an id sets its brush, pen and flag.
        /// </summary>
        public void LoadCustomRegions(CustomRegions regions, int xtokenTypeId)
        {
            if (_xDocument != null)
            {
                if (!_xtokenBrushDictionary.ContainsKey(xtokenTypeId))
                {
                    _xtokenBrushDictionary.Add(xtokenTypeId, regions.Brush);
                }
                if (!_xtokenBBoxPenDictionary.ContainsKey(xtokenTypeId))
                {
                    _xtokenBBoxPenDictionary.Add(xtokenTypeId, new Pen(regions.PenColor, 2.0F));
                }
                if (!_xtokenDrawTextDictionary.ContainsKey(xtokenTypeId))
                {
                    _xtokenDrawTextDictionary.Add(xtokenTypeId, regions.DrawText);
                }
                
                _xDocument.LoadCustomRegions(regions.Regions, xtokenTypeId);
            }
        }

        #endregion

        #region paint
        /// <summary>
        /// In Image mode drops back to low quality and stops the timer, fetches the page, relays it
        /// out and, in Auto mode, starts the timer again; the high-quality repaint therefore
        /// follows 500 ms after the last page change, and fast page switching keeps putting it off.
        /// </summary>
        private void showPageImage()
        {
            if (_xDocument != null)
            {
                if (_textSourceMode == TextSource.Image)
                {
                    _paintHQ = false;
                    refreshTimer.Stop();
                }
                _xPage = _xDocument.GetPage(_pageIndex);
                RecalculatePictureBox();
                if ((_textSourceMode == TextSource.Image) && (_InterpolationMode == InterpalationMode.Auto))
                {
                    refreshTimer.Start();
                }
            }
        }

        public void RotateCurrentImageIfNeeded()
        {
            if (_xPage != null)
            {
                _xPage.RotateImageIfNeeded();
            }
        }

        /// <summary>
        /// Derives _zoom from the panel size and the page size for the current view mode; CutOut
        /// leaves it alone, and nothing changes while no page image is loaded.
        /// </summary>
        private void recalculateZoom()
        {
            int vscroll;
            int hscroll;
            if ((_xPage != null) && (_xPage.PageImage != null))
            {
                if (_imageViewMode == ImageViewMode.Full)
                {
                    _zoom = 1;
                }
                else if (_imageViewMode == ImageViewMode.HorizontalFit)
                {
                    // Leaves room for a vertical scrollbar only when the page is taller than wide.
                    // Example: panel 817 wide, page 1600 × 2200, scrollbar 17 gives (817 − 17) /
                    // 1600 = 0.5.
                    vscroll = (_xPage.Width < _xPage.Height) ? getSystemMetrics(SM_CXVSCROLL) : 0;
                    _zoom = (panContainer.Size.Width - vscroll) / (float)_xPage.Width;
                }
                else if (_imageViewMode == ImageViewMode.VertikalFit)
                {
                    // Mirror of the width fit: room for a horizontal scrollbar only for landscape
                    // pages.
                    hscroll = (_xPage.Height < _xPage.Width) ? getSystemMetrics(SM_CYHSCROLL) : 0;
                    _zoom = (panContainer.Size.Height - hscroll) / (float)_xPage.Height;
                }
                else if (_imageViewMode == ImageViewMode.WindowFit)
                {
                    // Both factors are computed and the smaller one is used so the whole page
                    // fits. Example: panel 800 × 600, page 1600 × 1000, scrollbar 17: scaleX = 800
                    // / 1600 = 0.5, scaleY = 583 / 1000 = 0.583, so zoom becomes 0.5.
                    vscroll = (_xPage.Width < _xPage.Height) ? getSystemMetrics(SM_CXVSCROLL) : 0;
                    float scaleX = (panContainer.Size.Width - vscroll) / (float)_xPage.Width;
                    hscroll = (_xPage.Height < _xPage.Width) ? getSystemMetrics(SM_CYHSCROLL) : 0;
                    float scaleY = (panContainer.Size.Height - hscroll) / (float)_xPage.Height;
                    // use minimum of scaling factors
                    _zoom = (scaleX < scaleY) ? scaleX : scaleY;
                }
            }
        }

        public ImageViewMode ImageMode
        {
            get { return _imageViewMode; }
        }

        public float Zoom
        {
            get { return _zoom; }
            // Exactly 1 selects Full and any other value CutOut, and this mode change happens even
            // when the value is then rejected. A value that would make either page side exceed
            // 13000 px is ignored: a 2600 px tall page at 5.1 gives 13260 and keeps the old zoom.
            set
            {
                _imageViewMode = (value == 1) ? ImageViewMode.Full : ImageViewMode.CutOut;
                if ((_xPage != null) && ((_xPage.Height * value > 13000) || (_xPage.Width * value > 13000)))
                {
                    return;
                }
                _zoom = value;
                RecalculatePictureBox();
            }
        }

        public void ZoomHorizontal()
        {
            // The mode is stored in any case, but the layout is recalculated only when a page
            // image is loaded; otherwise the mode applies when the next page is shown.
            _imageViewMode = ImageViewMode.HorizontalFit;
            if (_xPage != null && _xPage.PageImage != null)
            {
                RecalculatePictureBox();
            }
        }

        public void ZoomVertikal()
        {
            _imageViewMode = ImageViewMode.VertikalFit;
            if (_xPage != null && _xPage.PageImage != null)
            {
                RecalculatePictureBox();
            }
        }

        public void ZoomFit()
        {
            _imageViewMode = ImageViewMode.WindowFit;
            if (_xPage != null && _xPage.PageImage != null)
            {
                RecalculatePictureBox();
            }
        }

        /// <summary>
        /// A change re-shows the current page only while the picture is visible, which also stops
        /// or restarts the high-quality timer for the new mode.
        /// </summary>
        public InterpalationMode ImageInterpolationMode
        {
            get { return _InterpolationMode; }
            set
            {
                _InterpolationMode = value;
                if (PictureBox.Visible)
                {
                    showPageImage();
                }
            }
        }

        /// <summary>
        /// Rotates a rectangle by a given angle.
        /// </summary>
        /// <param name="r">The rectangle.</param>
        /// <param name="angle">The angle by which the rectangle is rotated</param>
        /// <returns>The rotated rectangle.</returns>
        private Rectangle internalRotateRectangle(Rectangle r, float angle)
        {
            // move all four points of the rectangle

            // this points are needed
            Point[] points = new Point[4];

            // do the matrix manipulation
            points[0] = new Point(r.Left, r.Top);
            points[1] = new Point(r.Width, r.Top);
            points[2] = new Point(r.Left, r.Height);
            points[3] = new Point(r.Width, r.Height);

            Matrix m = new Matrix();
            m.RotateAt(angle, new System.Drawing.Point(r.Width / 2, r.Height / 2), MatrixOrder.Append);
            m.TransformPoints(points);

            // get minimum rectangle
            int xmin = Math.Min(
                Math.Min(
                Math.Min(points[0].X, points[1].X),
                points[2].X),
                points[3].X);
            int ymax = Math.Max(
                Math.Max(
                Math.Max(points[0].Y, points[1].Y),
                points[2].Y),
                points[3].Y);

            // get maximum rectangle
            int xmax = Math.Max(
                Math.Max(
                Math.Max(points[0].X, points[1].X),
                points[2].X),
                points[3].X);
            int ymin = Math.Min(
                Math.Min(
                Math.Min(points[0].Y, points[1].Y),
                points[2].Y),
                points[3].Y);


            return new Rectangle(
                new Point(xmin, ymax), 
                new Size(xmax - xmin, ymax - ymin)
                );
        }

        /// <summary>
        /// The position is in page pixels, as PointToImage returns it. The word under it comes
        /// first, followed by one entry for each XToken there. A current page is needed, since
        /// _xPage is used without a check.
        /// </summary>
        public List<DocImageViewEventArgs.DocumentRegion> GetSelectedDocumentRegions(System.Drawing.Point position)
        {
            List<DocImageViewEventArgs.DocumentRegion> selectedDocumentRegions = new List<DocImageViewEventArgs.DocumentRegion>();

            // get word under the mouse pointer
            XWord xword = _xDocument.GetXWord(_pageIndex, position);
            if (xword != null)
            {
                selectedDocumentRegions.Add(new DocImageViewEventArgs.DocumentRegion(_pageIndex, xword.Text, string.Empty, xword.BoundingBox));
            }

            // get xtoken under the mouse pointer
            List<XWord> xtokenList = _xPage.GetXTokensFromPoint(position);
            if (xtokenList.Count > 0)
            {
                foreach (XWord xtoken in xtokenList)
                {
                    selectedDocumentRegions.Add(new DocImageViewEventArgs.DocumentRegion(_pageIndex, xtoken.Text, xtoken.XTokenName, xtoken.BoundingBox));
                }
            }

            return selectedDocumentRegions;
        }

        #region image for clipboard
        /// <summary>
        /// Returns image for clipboard.
        /// </summary>
        public Image GetImageForClipboard(int pageIndex)
        {
            // Also makes that page the viewer's current page and index without a relayout, so
            // later paints draw it at the old size and position.
            _xPage = _xDocument.GetPage(pageIndex);
            _pageIndex = pageIndex;
            return GetImageForClipboard();
        }

        /// <summary>
        /// Returns image for clipboard.
        /// </summary>
        public Image GetImageForClipboard()
        {
            // Renders the whole current page at 1:1 into a new bitmap of the page image size: the
            // image, or the selected text layer in black (XTokens in their registered brush). No
            // overlays or regions are drawn. Any exception is logged and null returned.
            try
            {
                Image image = new Bitmap(_xPage.PageImage.Width, _xPage.PageImage.Height);
                Graphics graphics = Graphics.FromImage(image);
                graphics.InterpolationMode = InterpolationMode.Low;

                // This local hides the field, so drawing here uses scale 1 and the on-screen zoom
                // stays unchanged.
                float _zoom = 1;
                Rectangle renderRect = new Rectangle(0, 0, _xPage.PageImage.Width, _xPage.PageImage.Height);

                using (Pen renderPen = new System.Drawing.Pen(Color.White))
                {
                    // White background first so the text modes give black text on white.
                    graphics.FillRectangle(Brushes.White, renderRect);
                }

                if (_textSourceMode == TextSource.Image)
                {
                    Image pageImage = _xPage.PageImage;
                    if (pageImage != null)
                    {
                        graphics.DrawImage(pageImage, renderRect, 0, 0, renderRect.Width, renderRect.Height, GraphicsUnit.Pixel);
                    }
                }
                if (_textSourceMode == TextSource.OCR)
                {
                    foreach (XWord word in _xPage.Words)
                    {
                        word.DrawText(graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, Brushes.Black);
                    }
                }
                if (_textSourceMode == TextSource.Words)
                {
                    foreach (XWord wordToken in _xPage.WordTokens)
                    {
                        wordToken.DrawText(graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, Brushes.Black);
                    }
                }
                if (_textSourceMode == TextSource.XTokens)
                {
                    foreach (XWord xtoken in _xPage.XTokens)
                    {
                        xtoken.DrawText(graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, _xtokenBrushDictionary[xtoken.XTokenTypeId]);
                    }
                }

                graphics.Dispose();
                return image;
            }
            catch (Exception ex)
            {
                safeTrace("GetImageForClipboard", "exception occurs\r\n" + ex.ToString());
            }

            return null;
        }
        #endregion

        /// <summary>
        /// Draws the visible part of the page. First come the checks for blocked, missing or moving
        /// pages, then the image or one text layer, the cut rectangle, the custom regions, and
        /// finally the selected bounding boxes. Only items that meet the clip bounds are drawn.
        /// </summary>
        private void PictureBox_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
        {
            if (_blockImage)
            {
                using (Pen p = new Pen(SystemColors.Window))
                {
                    e.Graphics.DrawRectangle(p, new Rectangle(PictureBox.Location, PictureBox.Size));
                }
                return;
            }

            try
            {
                // Border width is 2 plus the whole part of the zoom, capped at 5: zoom 0.5 gives
                // 2, 1.5 gives 3, and 4 would give 6 but is capped to 5.
                int borderSize = 2 + (int)_zoom;
                if (borderSize > 5)
                {
                    borderSize = 5;
                }
                // Updates every registered pen, which serve the region outlines and the XToken
                // boxes alike.
                foreach (Pen pen in _xtokenBBoxPenDictionary.Values)
                {
                    if (pen.Width != borderSize)
                    {
                        pen.Width = borderSize;
                    }
                }

                if (_InterpolationMode == InterpalationMode.High || _paintHQ)
                {
                    e.Graphics.InterpolationMode = InterpolationMode.High;
                }
                else
                {
                    e.Graphics.InterpolationMode = InterpolationMode.Low;
                }

                // The clip bounds are in PictureBox coordinates, which are page pixels times
                // _zoom.
                Rectangle renderRect = new Rectangle((int)e.Graphics.VisibleClipBounds.X, (int)e.Graphics.VisibleClipBounds.Y, (int)e.Graphics.VisibleClipBounds.Width, (int)e.Graphics.VisibleClipBounds.Height);
                if (_xPage == null)
                {
                    using (Pen p = new Pen(SystemColors.Window))
                    {
                        e.Graphics.DrawRectangle(p, new Rectangle(PictureBox.Location, PictureBox.Size));
                    }
                    return;
                }
                if (_IgnorePaintEvent)
                {
                    using (Pen p = new Pen(SystemColors.Window))
                    {
                        e.Graphics.DrawRectangle(p, new Rectangle(PictureBox.Location, PictureBox.Size));
                    }
                    return;
                }

                if (_textSourceMode == TextSource.Image)
                {
                    // Maps the clip area back to page pixels so only the visible part of the
                    // bitmap is scaled: clip x 400 at zoom 0.5 reads from source x 800.
                    double X = e.Graphics.VisibleClipBounds.X / _zoom;
                    double Y = e.Graphics.VisibleClipBounds.Y / _zoom;
                    double width = e.Graphics.VisibleClipBounds.Width / _zoom;
                    double height = e.Graphics.VisibleClipBounds.Height / _zoom;

                    Image image = _xPage.PageImage;
                    if (image != null)
                    {
                        e.Graphics.DrawImage(image, renderRect, (float)X, (float)Y, (float)width, (float)height, GraphicsUnit.Pixel);
                    }
                }

                if (_textSourceMode == TextSource.OCR)
                {
                    foreach (XWord word in _xPage.Words)
                    {
                        // Words outside the clip area are skipped, so a small invalidated strip
                        // redraws only the words in it.
                        if (e.Graphics.VisibleClipBounds.IntersectsWith(word.ScaledBoundingBox(_zoom)))
                        {
                            word.DrawText(e.Graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, _OCRBrush);
                        }
                    }
                }
                if (_textSourceMode == TextSource.Words)
                {
                    foreach (XWord wordToken in _xPage.WordTokens)
                    {
                        if (e.Graphics.VisibleClipBounds.IntersectsWith(wordToken.ScaledBoundingBox(_zoom)))
                        {
                            wordToken.DrawText(e.Graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, _WordsBrush);
                        }
                    }
                }
                if (_textSourceMode == TextSource.XTokens)
                {
                    foreach (XWord xtoken in _xPage.XTokens)
                    {
                        if (e.Graphics.VisibleClipBounds.IntersectsWith(xtoken.ScaledBoundingBox(_zoom)))
                        {
                            xtoken.DrawText(e.Graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, _xtokenBrushDictionary[xtoken.XTokenTypeId]);
                        }
                    }
                }

                // Outlines the cut rectangle as a closed five-point polyline in grey.
                if (_mouseActionMode == MouseActionMode.CutImage)
                {
                    Point[] cutRect = new Point[5];
                    cutRect[0] = _lastRect.Location;
                    cutRect[1] = new Point(_lastRect.Left, _lastRect.Bottom);
                    cutRect[2] = new Point(_lastRect.Right, _lastRect.Bottom);
                    cutRect[3] = new Point(_lastRect.Right, _lastRect.Top);
                    cutRect[4] = _lastRect.Location;
                    Pen p = new Pen(Color.Gray);
                    e.Graphics.DrawLines(p, cutRect);
                    p.Dispose();
                }

                borderSize = 2 + (int)_zoom;
                if (borderSize > 5)
                {
                    borderSize = 5;
                }
                // Custom regions are drawn in every text mode. If their type draws text, or no
                // flag is registered, the text goes in the type's brush with Brushes.Cyan as the
                // extra brush. Otherwise the box is filled pale yellow and outlined with the
                // type's pen. The brush or pen lookup needs the id registered.
                foreach (XWord customRegion in _xPage.CustomRegions)
                {
                    if (e.Graphics.VisibleClipBounds.IntersectsWith(customRegion.ScaledBoundingBox(_zoom)))
                    {
                        if (!_xtokenDrawTextDictionary.ContainsKey(customRegion.XTokenTypeId) || _xtokenDrawTextDictionary[customRegion.XTokenTypeId])
                        {
                            customRegion.DrawText(e.Graphics, _zoom, _textPath, _fontFamily, _fontStyle, _stringFormat, _xtokenBrushDictionary[customRegion.XTokenTypeId], Brushes.Cyan);
                        }
                        else
                        {
                            e.Graphics.FillRectangle(_RectFillBrush, customRegion.ScaledBoundingBox(_zoom));
                            e.Graphics.DrawRectangle(_xtokenBBoxPenDictionary[customRegion.XTokenTypeId], customRegion.ScaledBoundingBox(_zoom));
                        }
                    }
                }

                // Keyed by the page-pixel bounding box so a box already drawn for an XToken is not
                // drawn again as a word token or OCR word; Rectangle compares by value, so equal
                // boxes match. The order XTokens, then words, then OCR decides which colour wins.
                Hashtable boundingBoxesPainted = new Hashtable();
                // draw XToken bounding boxes
                if ((_boundingBoxSource & BoundingBoxSource.XTokens) != 0)
                {
                    borderSize = 2 + (int)_zoom;
                    if (borderSize > 5)
                    {
                        borderSize = 5;
                    }
                    using (Pen p = new System.Drawing.Pen(Color.Red, borderSize))
                    {
                        foreach (XWord xtoken in _xPage.XTokens)
                        {
                            if (!boundingBoxesPainted.Contains(xtoken.BoundingBox))
                            {
                                // Each XToken box uses the pen registered for its type id.
                                e.Graphics.DrawRectangle(_xtokenBBoxPenDictionary[xtoken.XTokenTypeId], xtoken.ScaledBoundingBox(_zoom));
                                boundingBoxesPainted.Add(xtoken.BoundingBox, null);
                            }
                        }
                    }
                }
                // draw Wordtoken bounding boxes
                if ((_boundingBoxSource & BoundingBoxSource.Words) != 0)
                {
                    borderSize = 2 + (int)_zoom;
                    if (borderSize > 5)
                    {
                        borderSize = 5;
                    }
                    using (Pen p = new System.Drawing.Pen(Color.Orange, borderSize))
                    {
                        foreach (XWord wordToken in _xPage.WordTokens)
                        {
                            if (!boundingBoxesPainted.Contains(wordToken.BoundingBox))
                            {
                                e.Graphics.DrawRectangle(p, wordToken.ScaledBoundingBox(_zoom));
                                boundingBoxesPainted.Add(wordToken.BoundingBox, null);
                            }
                        }
                    }
                }
                // draw OCR bounding boxes
                if ((_boundingBoxSource & BoundingBoxSource.OCR) != 0)
                {
                    // OCR boxes use a 1 px green pen regardless of zoom.
                    using (Pen p = new System.Drawing.Pen(Color.Green))
                    {
                        foreach (XWord word in _xPage.Words)
                        {
                            if (!boundingBoxesPainted.Contains(word.BoundingBox))
                            {
                                e.Graphics.DrawRectangle(p, word.ScaledBoundingBox(_zoom));
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Every exception is written to debug output. The first one also opens a message
                // box owned by the parent form, and later ones only go to Trace, so a failing
                // paint loop doesn't keep opening dialogs.
                safeTrace("PictureBox_Paint", "exception occurs\r\n" + ex.ToString());
                if (_argExceptionOnPaintShown)
                {
                    System.Diagnostics.Trace.WriteLine("XClassify::CommonViews::DTXViewer: exception occurs\r\n" + ex.ToString());
                }
                else
                {
                    _argExceptionOnPaintShown = true;
                    MessageBox.Show(ParentForm, "Exception occurs:" + Environment.NewLine + ex.ToString(), "DTXViewer", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
        }
        #endregion

        #region Mouse events
        /// <summary>
        /// Hides the picture when there is no page, and returns unchanged when the document has no
        /// pages, during a recalculation, or while blocked. Otherwise it recomputes the zoom, sizes
        /// the PictureBox to page × zoom, centres it or aligns it with the scroll offset, shows it,
        /// refreshes unless scrolling is blocked, and records the scroll offset.
        /// </summary>
        public void RecalculatePictureBox()
        {
            if (_xDocument == null || _xPage == null)
            { 
                PictureBox.Visible = false;
                return;
            }

            if (_xDocument.PageCount == 0 || _IgnorePaintEvent || _blockImage)
            {
                return;
            }
            recalculateZoom();
            SuspendLayout();
            // Guards against nested calls and paints while size and location change.
            _IgnorePaintEvent = true;

            Size size = new Size((int)(_xPage.Width * _zoom), (int)(_xPage.Height * _zoom));

            // Sizes above 12000 px on either side are not applied; the guard and layout are
            // restored first so later calls aren't blocked.
            if (size.Height > 12000 || size.Width > 12000)
            {
                _IgnorePaintEvent = false;
                ResumeLayout();
                return;
            }

            // A horizontal scrollbar is expected only when the picture is wider than the panel,
            // and it reduces the height available for centring; the vertical case works the same
            // way for width.
            int hscroll = (size.Width <= panContainer.Width) ? 0 : getSystemMetrics(SM_CYHSCROLL);
            int availableHeight = panContainer.Height - hscroll;
            int vscroll = (size.Height <= panContainer.Height) ? 0 : getSystemMetrics(SM_CXVSCROLL);
            int availableWidth = panContainer.Width - vscroll;

            // Centres the picture: panel 800 × 600, picture 400 × 300 and no scrollbars give x =
            // 200, y = 150. A negative result means the picture is larger than the panel on that
            // axis.
            int y = (int)((availableHeight - size.Height) / 2d);
            int x = (int)((availableWidth - size.Width + 0) / 2d);

            PictureBox.Size = size;
            int hs = panContainer.HorizontalScroll.Value;
            if (x < 0)
            {
                // Places the picture at minus the current scroll value so it lines up with the
                // panel's present scroll offset.
                x = -1 * hs;
            }
            int vs = panContainer.VerticalScroll.Value;
            if (y < 0)
            {
                y = -1 * vs;
            }
            PictureBox.Location = new Point(x, y);

            _IgnorePaintEvent = false;
            if (!PictureBox.Visible)
            {
                PictureBox.Visible = true;
            }
            ResumeLayout();
            if (!_blockScroll)
            {
                PictureBox.Refresh();
            }
            // Records the offset so the next drag starts from where the panel actually is.
            _scrollPosition = new Point(-panContainer.AutoScrollPosition.X, -panContainer.AutoScrollPosition.Y);
        }

        private void panel1_Resize(object sender, System.EventArgs e)
        {
            // A resize recomputes the zoom in the fit modes and centres the picture again.
            RecalculatePictureBox();
        }

        /// <summary>
        /// Turns two drag corners into a rectangle with non-negative size. Example: (50,80) and
        /// (10,20) give top-left (10,20), size 40 × 60. When both X values are equal neither branch
        /// runs and the result is an empty rectangle at (0,0).
        /// </summary>
        private Rectangle rectangleFromPoints(System.Drawing.Point a, System.Drawing.Point b)
        {
            Point leftTop = new System.Drawing.Point(0, 0), rightBottom = new System.Drawing.Point(0, 0);

            if (a.X < b.X)
            {
                if (a.Y < b.Y)
                {
                    leftTop = a;
                    rightBottom = b;
                }
                else
                {
                    leftTop = new System.Drawing.Point(a.X, b.Y);
                    rightBottom = new System.Drawing.Point(b.X, a.Y);
                }
            }
            else if (b.X < a.X)
            {
                if (a.Y < b.Y)
                {
                    leftTop = new System.Drawing.Point(b.X, a.Y);
                    rightBottom = new System.Drawing.Point(a.X, b.Y);
                }
                else
                {
                    leftTop = b;
                    rightBottom = a;
                }
            }

            

            int Width = rightBottom.X - leftTop.X;
            int Height = rightBottom.Y - leftTop.Y;

            return  new Rectangle(leftTop, new Size(Width, Height));
        }

        /// <summary>
        /// Converts a screen point into page pixels: client point (300,200) at zoom 0.5 gives
        /// (600,400).
        /// </summary>
        public System.Drawing.Point PointToImage(System.Drawing.Point pt)
        {
            Point clientPoint = PictureBox.PointToClient(pt);
            return new System.Drawing.Point((int)(clientPoint.X / _zoom), (int)(clientPoint.Y / _zoom));
        }

        /// <summary>
        /// With the left button down, either scrolls the panel by the drag distance or updates the
        /// cut rectangle. With no button down, shows a tooltip for what is under the pointer.
        /// </summary>
        private void PictureBox_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                if (_mouseActionMode == MouseActionMode.MoveImage)
                {
                    // x-Achse: move image
                    int valueX = _scrollPosition.X + _clickPosition.X - e.X;
                    // Offset = last offset + distance dragged left, clamped to the scrollbar
                    // range. Example: offset 100, pressed at x 300, now at 250 gives 150.
                    if (panContainer.HorizontalScroll.Minimum <= valueX
                        && panContainer.HorizontalScroll.Maximum >= valueX)
                    {
                        _scrollPosition.X = valueX;
                    }
                    else if (panContainer.HorizontalScroll.Minimum > valueX)
                    {
                        _scrollPosition.X = panContainer.HorizontalScroll.Minimum;
                    }                     
                    else if (panContainer.HorizontalScroll.Maximum < valueX)
                    {
                        _scrollPosition.X = panContainer.HorizontalScroll.Maximum;
                    }

                    
                    // y-Achse: move image
                    int valueY = _scrollPosition.Y + _clickPosition.Y - e.Y;
                    if (panContainer.VerticalScroll.Minimum <= valueY
                        && panContainer.VerticalScroll.Maximum >= valueY)
                    {
                        _scrollPosition.Y = valueY;
                    }
                    else if (panContainer.VerticalScroll.Minimum > valueY)
                    {
                        _scrollPosition.Y = panContainer.VerticalScroll.Minimum;
                    }
                    else if (panContainer.VerticalScroll.Maximum < valueY)
                    {
                        _scrollPosition.Y = panContainer.VerticalScroll.Maximum;
                    }
                    

                    PictureBox.SuspendLayout();
                    // AutoScrollPosition takes positive values even though its getter reports
                    // negative ones.
                    panContainer.AutoScrollPosition = _scrollPosition;

                    if (ScrollPositionChanged != null)
                    {
                        this.ScrollPositionChanged(this, new MouseEventArgs(MouseButtons.Left, 1, _scrollPosition.X, _scrollPosition.Y, 0));
                    }

                    PictureBox.ResumeLayout();
                }
                else if (_mouseActionMode == MouseActionMode.CutImage)
                {
                    // A drag is only outlined once a press point is set, and a press or pointer at
                    // exactly (0,0) reads as unset.
                    _currentMousePosition = e.Location;
                    if (_clickPosition != Point.Empty && _currentMousePosition != Point.Empty)
                    {
                        Rectangle newRect = rectangleFromPoints(_clickPosition, _currentMousePosition);
                        if (newRect != _lastRect)
                        {
                            // Invalidates the old rectangle grown by 10 px so its outline is
                            // erased, then the new one grown the same way so it is drawn.
                            _lastRect.Inflate(10, 10);
                            PictureBox.Invalidate(_lastRect);
                            _lastRect = newRect;
                            Rectangle rectRedraw = _lastRect;
                            rectRedraw.Inflate(10, 10);
                            PictureBox.Invalidate(rectRedraw);
                        }
                    }
                }
            }
            else if (e.Button == MouseButtons.None)
            {
                // Tooltips are only built when the page shows recognised data rather than its
                // original image.
                if (_xPage != null && !_xPage.ShowOriginalImage)
                {
                    toolTipWord.ShowAlways = false;
                    string text = String.Empty;

                    // get word under the mouse pointer
                    Point position = new System.Drawing.Point((int)(e.X / _zoom), (int)(e.Y / _zoom));
                    // The position is converted to page pixels so it matches the stored bounding
                    // boxes.
                    string word = _xDocument.GetWord(_pageIndex, position);
                    
                    // get xtoken under the mouse pointer
                    List<XWord> xtokenList = _xPage.GetXTokensFromPoint(position);
                    // Two forms are built: "word (Name1,Name2,)" when every token text equals the
                    // word, otherwise a multi-line list with "Name: text" per token. Example: word
                    // "Invoice" and one token named DocType with text "Invoice" give "Invoice
                    // (DocType)".
                    if (xtokenList.Count > 0)
                    {
                        if (string.IsNullOrEmpty(word))
                        {
                            word = xtokenList[0].Text;
                        }
                        string s = word + " (";
                        string s1 = "Word: " + word;
                        bool more = false;
                        foreach (XWord xtoken in xtokenList)
                        {
                            if (!xtoken.XTokenName.Equals(xtoken.Text, StringComparison.OrdinalIgnoreCase))
                            {
                                s += xtoken.XTokenName + ",";
                                s1 += Environment.NewLine + xtoken.XTokenName + ": " + xtoken.Text;
                            }
                            else
                            {
                                s1 += Environment.NewLine + xtoken.Text;
                            }
                            if (!xtoken.Text.Equals(word, StringComparison.OrdinalIgnoreCase))
                            {
                                more = true;
                            }
                        }
                        // Substring drops the trailing comma before the closing bracket is added.
                        text = (!more) ? s.Substring(0, s.Length-1) + ")" : s1;
                    }
                    // Each custom region gets its own line, with its text only when it differs
                    // from the word, followed by its type name in brackets.
                    List<XWord> customRegionList = _xPage.GetCustomRegionsFromPoint(position);
                    if (customRegionList.Count > 0)
                    {
                        string regions = String.Empty;
                        foreach (XWord customRegion in customRegionList)
                        {
                            if (!string.IsNullOrEmpty(regions))
                            {
                                regions += Environment.NewLine;
                            }
                            if (!customRegion.Text.Equals(word, StringComparison.OrdinalIgnoreCase))
                            {
                                regions += customRegion.Text + " ";
                            }
                            regions += "(" + customRegion.XTokenName + ")";
                        }
                        if (!string.IsNullOrEmpty(text))
                        {
                            text += Environment.NewLine;
                        }
                        text += regions;
                    }

                    // Falls back to the bare word when no token or region text was built.
                    if (String.IsNullOrEmpty(text))
                    {
                        text = word;
                    }
                    // Empty text hides the tooltip and clears _lastText, so the same text can be
                    // shown again later.
                    if (text.Length > 0)
                    {
                        if (_lastText != text)
                        {
                            _lastText = text;
                            toolTipWord.IsBalloon = false;
                            safeTrace("PictureBox_MouseMove", "tooltip " + text);
                            // Offset up and to the left so the tooltip sits above the pointer.
                            toolTipWord.Show(text, PictureBox, e.X - 20, e.Y - 30);
                        }
                    } 
                    else
                    {
                        _lastText = String.Empty;
                        toolTipWord.Hide(PictureBox);
                    }
                }
            }
        }

        /// <summary>
        /// Moves the panel without raising ScrollPositionChanged, so a viewer following another one
        /// does not echo the move back.
        /// </summary>
        public void SetScrollPosition(Point scrollPosition)
        {
            _scrollPosition = scrollPosition;
            PictureBox.SuspendLayout();
            panContainer.AutoScrollPosition = _scrollPosition;
            PictureBox.ResumeLayout();
        }

        /// <summary>
        /// Releasing the left button restores the arrow cursor after a drag-scroll. In CutImage
        /// mode it zooms to the selected rectangle and scrolls its top-left corner to the panel's
        /// top-left.
        /// </summary>
        private void PictureBox_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                if (_mouseActionMode != MouseActionMode.CutImage)
                {
                    this.Cursor = Cursors.Default;
                }

                if (_mouseActionMode == MouseActionMode.CutImage)
                {
                    // The cut area is applied when both ends of the drag are set, or when they
                    // differ, and the drag rectangle is not empty. A click at exactly (0,0) counts
                    // as "no click", because Point.Empty is the "not set" marker.
                    if (((_clickPosition != Point.Empty && _currentMousePosition != Point.Empty) || _clickPosition != _currentMousePosition)
                        && _lastRect.Width > 0 && _lastRect.Height > 0)
                    {
                        // Top-left of the selection in page pixels.
                        PointF p = new PointF((float)_lastRect.Left / _zoom, (float)_lastRect.Top / _zoom);
                        RectangleF r = new RectangleF(_lastRect.Left / _zoom, _lastRect.Top / _zoom, _lastRect.Right / _zoom - _lastRect.Left / _zoom, _lastRect.Bottom / _zoom - _lastRect.Top / _zoom);
                        // Ratio of the current picture size to the selection size in page pixels,
                        // the smaller of the two. Example: picture 800 × 1100 and a selection of
                        // 400 × 300 page pixels give 2 and 3.67, so the new zoom is 2.
                        float scalingH = PictureBox.Size.Width / r.Width;
                        float scalingW = PictureBox.Size.Height / r.Height;
                        float scaling = (scalingH < scalingW) ? scalingH : scalingW;

                        _imageViewMode = ImageViewMode.CutOut;
                        // Suppresses the refresh inside RecalculatePictureBox until the scroll
                        // position below is applied.
                        _blockScroll = true;
                        Zoom = scaling;
                        _blockScroll = false;

                        _currentMousePosition = _clickPosition = Point.Empty; // mustfirst
                        _lastRect = Rectangle.Empty;

                        // Scrolls to the selection's top-left at the resulting zoom: (400,600) at
                        // zoom 2 gives (800,1200). If Zoom rejected the value, the old zoom is
                        // used.
                        SetScrollPosition(new Point((int)((p.X) * _zoom), (int)((p.Y) * _zoom)));

                        PictureBox.Refresh();
                    }
                }
            }
        }

        /// <summary>
        /// In move mode the drag start is recorded and the hand cursor set only when the picture is
        /// larger than the panel on some axis; in cut mode the start is always recorded.
        /// </summary>
        private void PictureBox_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                if (_mouseActionMode == MouseActionMode.MoveImage)
                {
                    if (PictureBox.Size.Height > panContainer.Size.Height || PictureBox.Size.Width > panContainer.Size.Width)
                    {
                        this.Cursor = Cursors.Hand;
                        _clickPosition.X = e.X;
                        _clickPosition.Y = e.Y;
                    }
                }
                else if (_mouseActionMode == MouseActionMode.CutImage)
                {
                    this.Cursor = Cursors.Cross;
                    _clickPosition.X = e.X;
                    _clickPosition.Y = e.Y;
                }
            }
        }
        #endregion

        /// <summary>
        /// Each key release moves the picture 10 px and sets the vertical scrollbar to match its
        /// new offset.
        /// </summary>
        private void DTXViewer_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Up)
            {
                // up
                if (PictureBox.Top <= -10)
                {
                    PictureBox.Top = PictureBox.Top + 10;
                    panContainer.VerticalScroll.Value = -1 * PictureBox.Top;
                }
            }

            if (e.KeyCode == Keys.Down)
            {
                // down
                if (PictureBox.Top <= 0 && panContainer.PointToScreen(new Point(0, panContainer.Size.Height)).Y < PictureBox.PointToScreen(new Point(0, PictureBox.Height)).Y + 10)
                {
                    PictureBox.Top = PictureBox.Top - 10;
                    panContainer.VerticalScroll.Value = -1 * PictureBox.Top;
                }
            }
        }

        /// <summary>
        /// Fires once: it stops itself, switches to high-quality painting, repaints the whole
        /// control and then tells listeners.
        /// </summary>
        private void RefreshTimer_Tick(object sender, EventArgs e)
        {
            refreshTimer.Stop();
            _paintHQ = true;
            this.Refresh();

            if (OnHqImageReloaded != null)
            {
                OnHqImageReloaded(this, EventArgs.Empty);
            }
        }
    }
}
