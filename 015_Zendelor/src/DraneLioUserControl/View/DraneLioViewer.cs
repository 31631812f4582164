using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.IO;
using System.Collections.Generic;
using System.Drawing.Drawing2D;
using Zendelor.DraneLioUserControl.DGraphics;
using Zendelor.DraneLioUserControl.BusinessEntities;
// DraneLio Plugin
using Zendelor.DraneLio.Plugin.Interface;
using System.Reflection;
using GDI32 = Zendelor.Imaging.WindowsAPI.GDI;

namespace Zendelor.DraneLioUserControl.View
{
    /// <summary>
    /// The control's only children are the two scrollbars; the page, its shadow and all overlays
    /// are drawn by the control itself in its Paint handler.
    /// </summary>
    public class DraneLioViewer : UserControl
    {
        #region Nested Types
        /// <summary>
        /// In the ImageMode setter, values 1 to 8 (HorizontalFit to BottomRight) form the range
        /// that can become the fallback minimum mode. Default and CutOut hit the early return in
        /// calculateImageAttributesByImageMode, so they keep the current zoom. FitPage, FitHeight
        /// and FitWidth share values with WindowFit, VertikalFit and HorizontalFit, so they compare
        /// equal to them.
        /// </summary>
        public enum ImageViewMode
        {
            Default = -1,
            CutOut = 0,
            HorizontalFit = 1,
            VertikalFit = 2,
            WindowFit = 3,
            Full = 4,
            TopLeft = 5,
            TopRight = 6,
            BottomLeft = 7,
            BottomRight = 8,
            FitPage = WindowFit, FitHeight = VertikalFit, FitWidth = HorizontalFit
        }

        /// <summary>
        /// High and Low fix the interpolation used to draw the page. Auto draws with Low while the
        /// view changes, and with High once refreshTimer has fired and set _AutoHightOn.
        /// </summary>
        public enum ImageInterpolationMode
        {
            High = 0,
            Low = 1,
            Auto = 2
        }

        /// <summary>
        /// Sets what a drag inside the image does. MoveImage pans through the scroll position;
        /// CutImage draws a dashed rubber band and zooms into it on mouse up. None sets the cursor
        /// to null over the image.
        /// </summary>
        public enum MouseActionMode
        {
            None = -1,
            CutImage = 0,
            MoveImage = 1
        }

        #endregion //nested types
        #region Constants
        /// <summary>
        /// Largest zoom that isZoomValid accepts; 20 shows each page pixel as 20 display pixels.
        /// </summary>
        private const float CS_ZoomMaximum = 20f;

        /// <summary>
        /// The members carry the arrow-key virtual-key codes as values, but scroll() only compares
        /// them with each other, so the numbers do not matter to the scrolling.
        /// </summary>
        public enum ScrollDirection
        {
            Left = VK_LEFT,
            Up = VK_UP,
            Right = VK_RIGHT,
            Down = VK_DOWN
        }

        // Virtual key declarations
        private const int MK_CONTROL = 8;
        /// <summary>
        /// Bit flag in the low word of the WM_MOUSEWHEEL wParam; ProcessWheelMovement tests it to
        /// turn Shift+wheel into zooming.
        /// </summary>
        private const int MK_SHIFT = 4;
        private const int VK_PRIOR = 33;
        private const int VK_NEXT = 34;
        private const int VK_END = 35;
        private const int VK_HOME = 36;
        private const int VK_LEFT = 37;
        private const int VK_UP = 38;
        private const int VK_RIGHT = 39;
        private const int VK_DOWN = 40;
        private const int VK_ESCAPE = 27;
        private const int VK_ADD = 107;
        private const int VK_SUBTRACT = 109;
        /// <summary>
        /// WM_KEYFIRST to WM_KEYLAST bound the keyboard message range that WndProc traces.
        /// </summary>
        private const int WM_KEYFIRST = 0x0100;
        private const int WM_KEYDOWN = 0x0100;
        private const int WM_KEYUP = 0x0101;
        private const int WM_KEYLAST = 0x0108;
        /// <summary>
        /// Handled in WndProc after the base class has processed the message.
        /// </summary>
        private const int WM_MOUSEWHEEL = 0x020A;
        private const int WM_HSCROLL = 0x0114;
        private const int WM_VSCROLL = 0x0115;

        private const string Package = "DraneLioViewer::";
        #endregion

        #region Fields
        private System.ComponentModel.IContainer components;
        private HScrollBar hScrollBar1;
        private VScrollBar vScrollBar1;
        private System.Windows.Forms.Timer refreshTimer;
        private System.Windows.Forms.Timer scalePageTimer;
        private MouseActionMode _mouseActionMode;
        /// <summary>
        /// Marks the cached bitmap as stale. Only the cached branch of DrawCurrentImage reads it,
        /// and that branch clears it when it rebuilds the cache.
        /// </summary>
        private bool _recalculateImage;
        /// <summary>
        /// Page currently shown, taken from _xDocument by showPageImage. When it is null, drawing
        /// only fills the background and most operations return early.
        /// </summary>
        private XPage _xPage;
        private int _currentPageIndex;
        private bool _showOriginalImage;
        /// <summary>
        /// Selects the cached drawing path in DrawCurrentImage; it only has an effect when no
        /// external GDI bitmap is being shown.
        /// </summary>
        private bool _useCacheBitmap;
        /// <summary>
        /// The object that was selected into _sourceHDC before the first bitmap went in. Clear
        /// selects it back so the bitmap is no longer held by the DC before the DC is released.
        /// </summary>
        private IntPtr initialSelectedObject;
        /// <summary>
        /// Width of the drawing area, meaning the control width minus a visible vertical scrollbar.
        /// displayScrollbar sets it; the page-area and scroll-range maths read it.
        /// </summary>
        private int _viewRectWidth;
        /// <summary>
        /// Height of the drawing area, meaning the control height minus a visible horizontal
        /// scrollbar; set together with _viewRectWidth.
        /// </summary>
        private int _viewRectHeight;
        /// <summary>
        /// Holds either the whole page scaled to _zoom (when _scaleCompletePage is true) or a
        /// rendering of the current viewport. The offset used to draw it depends on which of the
        /// two it holds.
        /// </summary>
        private Bitmap _cachedBitmap;
        /// <summary>
        /// True from a mouse down inside the image in MoveImage mode until the next mouse up; while
        /// set, mouse moves pan the view.
        /// </summary>
        private bool _imageMove;
        /// <summary>
        /// Start of the current drag in client coordinates. Point.Empty, which is (0,0), means no
        /// drag, so a press exactly at the control's corner looks like no press.
        /// </summary>
        private Point _clickPosition;
        private GraphicsPath _textPath = new GraphicsPath();
        private XDocument _xDocument = new XDocument();
        private bool _showImage = true;
        private bool _autoRotateImage = true;
        /// <summary>
        /// Memory DC compatible with the control's window, created the first time a bitmap handle
        /// is loaded. Paint blits _hBitmap out of it.
        /// </summary>
        private IntPtr _sourceHDC = IntPtr.Zero;
        private string _toolTipText = string.Empty;
        private ToolTip toolTip = new ToolTip();
        private bool _toolTipVisible = true;
        private string _lastToolTipText = string.Empty;
        /// <summary>
        /// Annotations that showToolTip marked Hot on the last mouse move. Each move un-marks them
        /// and repaints their areas before the new hit test.
        /// </summary>
        private List<Zendelor.DraneLioUserControl.DGraphics.Annotation> hAnn = new List<Zendelor.DraneLioUserControl.DGraphics.Annotation>();
        /// <summary>
        /// Single annotation drawn on top of all lists. Its bounding box is also handed to every
        /// list's Draw call while it is visible.
        /// </summary>
        private Zendelor.DraneLioUserControl.DGraphics.Annotation _activeAnnotation = new Zendelor.DraneLioUserControl.DGraphics.Annotation();
        /// <summary>
        /// Global annotation lists, keyed by name and addressed with page index -1. They are drawn
        /// over whichever page is shown.
        /// </summary>
        private Dictionary<string, AnnotationList> _annotationsCustomList = new Dictionary<string, AnnotationList>();
        /// <summary>
        /// Plugins keyed by IPlugin.Name; loadPlugins fills it.
        /// </summary>
        private Dictionary<string, IPlugin> _pluginList = new Dictionary<string, IPlugin>();
        /// <summary>
        /// External GDI bitmap handle. While it and _sourceHDC are both non-zero, paint blits this
        /// bitmap instead of drawing the page image.
        /// </summary>
        private IntPtr _hBitmap = IntPtr.Zero;
        /// <summary>
        /// Size of the page image in page pixels. displayScrollbar overwrites it with the page
        /// image size whenever a page is set, so 60x40 only applies before a page exists.
        /// </summary>
        private System.Drawing.Size _canvasSize = new System.Drawing.Size(60, 40);
        private bool _showShadow = true;
        /// <summary>
        /// Current view mode. Any explicit zoom change turns it into CutOut through
        /// raiseImageViewModeChangeEvent.
        /// </summary>
        private ImageViewMode _imageViewMode = ImageViewMode.WindowFit;
        /// <summary>
        /// Mode that isZoomValid switches back to when a requested zoom falls to the fit minimum
        /// while AlwaysFitImageToView is on.
        /// </summary>
        private ImageViewMode _minImageViewMode = ImageViewMode.WindowFit;
        private bool _alwaysFitImageToView = true;
        /// <summary>
        /// Percentage taken off the fit zoom. With 2.5, a fit zoom of 0.4 becomes 0.4 - 0.4/100*2.5
        /// = 0.39.
        /// </summary>
        private float _scalingDownFactor = 2.5f;
        /// <summary>
        /// Display pixels per page pixel. Several paths treat 0 as "no zoom" and return early so
        /// they never divide by it.
        /// </summary>
        private float _zoom = 1f;
        /// <summary>
        /// Rectangle in page coordinates that DrawCurrentImage brings into view once on the next
        /// paint, then clears.
        /// </summary>
        private RectangleF _waitForValidationRectangle = RectangleF.Empty;
        private StringFormat _stringFormat = new StringFormat();
        /// <summary>
        /// Threshold for caching the whole page. When the visible area covers more than 70% of the
        /// page width and more than 70% of its height, the entire scaled page is rendered once.
        /// </summary>
        private float _scaleCompletePageBound = 0.7f;
        #endregion

        /// <summary>
        /// Writes to the debug output of an attached debugger; only safeTrace calls it.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        static extern void OutputDebugString(string lpOutputString);

        /// <summary>
        /// The style flags route all drawing through the Paint handler with double buffering, and
        /// make a resize repaint the whole control.
        /// </summary>
        public DraneLioViewer()
        {
            InitializeComponent();
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
        }

        #region protected overrides
        /// <summary>
        /// The components container owns both timers, which were created with it, so disposing the
        /// container disposes them as well.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) { components.Dispose(); }
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Both scrollbars share one Scroll and one MouseEnter handler. The locations and sizes set
        /// here are later replaced by displayScrollbar. Both timers fire after 300 ms and stop
        /// themselves on their first tick.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.hScrollBar1 = new HScrollBar();
            this.vScrollBar1 = new VScrollBar();
            this.refreshTimer = new System.Windows.Forms.Timer(this.components);
            this.scalePageTimer = new System.Windows.Forms.Timer(this.components);

            this.SuspendLayout();

            this.hScrollBar1.Location = new System.Drawing.Point(32, 119);
            this.hScrollBar1.Name = "hScrollBar1";
            this.hScrollBar1.Size = new System.Drawing.Size(80, 17);
            this.hScrollBar1.TabIndex = 0;
            this.hScrollBar1.Scroll += new ScrollEventHandler(this.vScrollBar1_Scroll);
            this.hScrollBar1.MouseEnter += new EventHandler(this.vScrollBar1_MouseEnter);

            this.vScrollBar1.Location = new System.Drawing.Point(95, 21);
            this.vScrollBar1.Name = "vScrollBar1";
            this.vScrollBar1.Size = new System.Drawing.Size(17, 80);
            this.vScrollBar1.TabIndex = 1;
            this.vScrollBar1.Scroll += new ScrollEventHandler(this.vScrollBar1_Scroll);
            this.vScrollBar1.MouseEnter += new EventHandler(this.vScrollBar1_MouseEnter);

            this.refreshTimer.Interval = 300;
            this.refreshTimer.Tick += new EventHandler(this.refreshTimer_Tick);

            this.scalePageTimer.Interval = 300;
            this.scalePageTimer.Tick += new EventHandler(this.scalePageTimer_Tick);

            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;

            this.BackColor = Color.Transparent;
            this.Controls.Add(this.vScrollBar1);
            this.Controls.Add(this.hScrollBar1);
            this.Name = "DraneLioViewer";
            this.Load += new EventHandler(this.DraneLioViewer_Load);
            this.MouseLeave += new EventHandler(this.DraneLioViewer_MouseLeave);
            this.Paint += new PaintEventHandler(this.ImagePanel_Paint);
            this.MouseMove += new MouseEventHandler(this.ImagePanel_MouseMove);
            this.MouseDown += new MouseEventHandler(this.ImagePanel_MouseDown);
            this.MouseUp += new MouseEventHandler(this.ImagePanel_MouseUp);
            this.ClientSizeChanged += new EventHandler(this.ImagePanel_ClientSizeChanged);

            this.ResumeLayout(false);
        }
        #endregion

        /// <summary>Occurs when the client've clicket to image</summary>
        public event ClientMouseActionHandler OnMouseDown;
        /// <summary>Occurs on mouse up</summary>
        public event ClientMouseActionHandler OnMouseUp;
        /// <summary>Occurs on mouse move</summary>
        public event ClientMouseActionHandler OnMouseMove;
        /// <summary>Occurs when the scoll position changed</summary>
        public event ScrollPosChanged OnScrollPosChanged;
        /// <summary>Occurs when the zoom changed</summary>
        public event ZommChanged OnZoomChanged;
        /// <summary>Occurs when the imageViewMode changed</summary>
        public event ChangedImageViewMode OnChangedImageViewMode;
        /// <summary>Occurs when the iser selected a image rection on the image</summary>
        public event SelectImageRect OnSelectImageRect;
        /// <summary>
        /// Raised from mouse up, before OnMouseUp, with the same converted position; it fires
        /// wherever the button is released.
        /// </summary>
        public event ClientMouseActionHandler OnMouseClick;
        /// <summary>Occurs when the displayed page Area changed</summary>
        public event DisplayedPageAreaChanged OnDisplayedPageAreaChanged;

        /// <summary>Represents the method that will handle client mouse actions</summary>
        public delegate void ClientMouseActionHandler(object sender, MouseClickEventArgs e);
        /// <summary>Represents the method that will handle the scroll position changes event of a DraneLioViewer</summary>
        public delegate void ScrollPosChanged(object sender);
        /// <summary>Represents the method that will handle zoom changes event of a DraneLioViewer</summary>
        public delegate void ZommChanged(object sender, ZommChangeEventsArgs e);
        /// <summary>Represents the method that will handle imageviewmode changes event of a DraneLioViewer</summary>
        public delegate void ChangedImageViewMode(object sender, ChangedImageViewModeEventArgs e);
        /// <summary>Represents the method that will handle the rectangles selection event of a DraneLioViewer</summary>
        public delegate void SelectImageRect(object sennder, SelectImageRectEventArgs e);

        #region Custom events raising
        /// <summary>Represents the method that will handle the displayed page area changes event of a DraneLioViewer</summary>
        public delegate void DisplayedPageAreaChanged(object sender, DisplayedPageAreaChangedEventArgs e);

        #endregion//Custom events raising

        // Trace functions
        private void safeTrace(string source)
        {
            OutputDebugString("DraneLioUserConrtrol::DraneLioViewer: " + source + Environment.NewLine);
        }
        private void safeTrace(string source, string message)
        {
            OutputDebugString("DraneLioUserConrtrol::DraneLioViewer: " + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Gets a list by its name and pageIndex
        /// </summary>
        /// <param name="name"></param>
        /// <param name="pageIndex"></param>
        /// <param name="create"></param>
        /// <returns></returns>
        public AnnotationList GetAnnotationList(string name, int pageIndex, bool create)
        {
            // Page index -1 selects the global dictionary. There the create flag has no effect,
            // and a missing name throws instead of creating a list.
            if (pageIndex == -1)
            {
                AnnotationList list;
                if (_annotationsCustomList.TryGetValue(name, out list))
                    return list;
                throw new Exception("Annotation list \"" + name + "\" not found in global list");
            }

            // Only indices at or past PageCount are rejected here; every other value goes to
            // GetPage unchanged.
            if (pageIndex >= _xDocument.PageCount)
                throw new Exception("Invalid page index " + pageIndex + " (" + _xDocument.PageCount + ")");

            // The create flag is passed through, so whether a missing list is added is up to the
            // page.
            return _xDocument.GetPage(pageIndex).GetCustomAnnotationList(name, create);
        }
        /// <summary>
        /// Gets a list by its name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public AnnotationList GetAnnotationList(string name)
        {
            // Looks only at the page on screen, not at the global lists; returns null when no page
            // is shown.
            if (_xPage == null)
                return null;
            return _xPage.GetCustomAnnotationList(name);
        }
        /// <summary>
        /// Gets a list by its name
        /// </summary>
        /// <param name="name"></param>
        /// <param name="pageIndex"></param>
        /// <returns></returns>
        public AnnotationList GetAnnotationList(string name, int pageIndex)
        {
            // Same lookup as the three-argument overload, but the page is asked without a create
            // flag.
            if (pageIndex == -1)
            {
                AnnotationList list;
                if (_annotationsCustomList.TryGetValue(name, out list))
                    return list;
                throw new Exception("Annotation list \"" + name + "\" not found in global list");
            }

            if (pageIndex >= _xDocument.PageCount)
                throw new Exception("Invalid page index " + pageIndex + " (" + _xDocument.PageCount + ")");

            return _xDocument.GetPage(pageIndex).GetCustomAnnotationList(name);
        }
        /// <summary>
        /// Deletes a list by its name and pageIndex
        /// </summary>
        /// <param name="name"></param>
        /// <param name="pageIndex"></param>
        public void DeleteAnnotationList(string name, int pageIndex)
        {
            // For index -1 the global list is removed and disposed; no page is touched.
            if (pageIndex == -1)
            {
                AnnotationList list;
                if (_annotationsCustomList.TryGetValue(name, out list))
                {
                    _annotationsCustomList.Remove(name);
                    // The entry is removed before the list is disposed, so the dictionary never
                    // holds a disposed list; callers must not use the list object afterwards.
                    list.Dispose();
                    return;
                }
                else
                    throw new Exception("Annotation list \"" + name + "\" not found in global list");
            }
            else if (pageIndex >= _xDocument.PageCount)
                throw new Exception("Invalid page index " + pageIndex + " (" + _xDocument.PageCount + ")");

            // For page lists, the removal is done by the page at that index.
            _xDocument.GetPage(pageIndex).DeleteAnnotationList(name);
        }
        /// <summary>
        /// Returns wether a list exists by its name and pageIndex
        /// </summary>
        /// <param name="name"></param>
        /// <param name="pageIndex"></param>
        /// <returns></returns>
        public bool IsAnnotationListExists(string name, int pageIndex)
        {
            // Index -1 only checks the global dictionary and never throws, even when no document
            // is loaded.
            if (pageIndex == -1)
                return _annotationsCustomList.ContainsKey(name);

            if (pageIndex >= _xDocument.PageCount)
                throw new Exception("Invalid page index " + pageIndex + " (" + _xDocument.PageCount + ")");

            return _xDocument.GetPage(pageIndex).IsAnnotationListExists(name);
        }

        /// <summary>
        /// Gets or sets a value indicating whether to show the OriginalImage, or just the attached image.
        /// </summary>
        public bool ShowOriginalImage
        {
            get { return _showOriginalImage; }
            // Re-selects the current page through showPageImage, which hands the flag to the page,
            // may rotate it, and recomputes the zoom.
            set { _showOriginalImage = value; showPageImage(); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to rotate the image when it is displayed the first time.
        /// </summary>
        public bool AutoRotateImage
        {
            get { return _autoRotateImage; }
            // Goes through showPageImage as well; the rotation is only applied there when the
            // original image is not being shown.
            set { _autoRotateImage = value; showPageImage(); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to show the image (the annotations are always shown)
        /// </summary>
        public bool ShowImage
        {
            get { return _showImage; }
            // Marks the cache stale so the cached bitmap switches between the image and a white
            // fill. Refresh also restarts the Auto-quality timer.
            set { _showImage = value; _recalculateImage = true; Refresh(); }
        }

        /// <summary>
        /// Clears the display surface. Removes the image used, if there's any
        /// </summary>
        public void Clear()
        {
            // Resetting first drops the page, document and cached bitmap without repainting; the
            // GDI handles are released afterwards.
            Reset(false);

            if (_sourceHDC != IntPtr.Zero)
            {
                // Selecting the original object back takes the current bitmap out of the memory
                // DC. SelectObject returns the object it replaced, and that object is deleted.
                IntPtr prevSelectedObject = GDI32.SelectObject(_sourceHDC, initialSelectedObject);
                if (prevSelectedObject != IntPtr.Zero)
                    GDI32.DeleteObject(prevSelectedObject);

                // If the object just deleted was _hBitmap, it is not deleted a second time;
                // otherwise _hBitmap is deleted on its own, so each handle is deleted once.
                if (_hBitmap != prevSelectedObject)
                {
                    GDI32.DeleteObject(_hBitmap);
                    _hBitmap = IntPtr.Zero;
                }

                // After the DC is released and deleted, all three handles are zeroed, so the next
                // LoadFromHBitmap creates a new memory DC.
                GDI32.ReleaseDC(this.Handle, _sourceHDC);
                GDI32.DeleteDC(_sourceHDC);

                _sourceHDC = IntPtr.Zero;
                initialSelectedObject = IntPtr.Zero;
                _hBitmap = IntPtr.Zero;
            }
            else
            {
                // With no memory DC, only a stored bitmap handle remains to delete.
                if (_hBitmap != IntPtr.Zero)
                {
                    GDI32.DeleteObject(_hBitmap);
                    _hBitmap = IntPtr.Zero;
                }
            }
        }

        /// <summary>
        /// Reset the image and all attributes, if refresh is false
        /// </summary>
        /// <param name="refresh"></param>
        public void Reset(bool refresh)
        {
            myLog("Reset", "Enter");

            // Marks the cache stale and empties the stored page area, so the next
            // DisplayedPageArea read computes a fresh value.
            _recalculateImage = true;
            _displayedPageArea = Rectangle.Empty;
            _waitForValidationRectangle = System.Drawing.RectangleF.Empty;

            if (_xPage != null)
            {// Remove every annotation list, rectangle list, and image
                _xPage.Clear();
            }
            _xPage = null;
            // Stops a pending whole-page render so that it cannot run for a page that has just
            // been cleared.
            scalePageTimer.Stop();

            if (_xDocument != null)
            {// Remove the page list and the image list (except the image list is empty)
                _xDocument.Clear();
            }
            // The index goes back to 0; the loaders then set it to the page they were asked for.
            _currentPageIndex = 0;

            if (toolTip.Active)
                toolTip.Hide(this);

            // Clear image cached bitmap
            if (_cachedBitmap != null)
            {
                _cachedBitmap.Dispose();
                _cachedBitmap = null;
            }
            // Scrollbars are only hidden here when refresh is true. Otherwise the next
            // displayScrollbar call hides them, because _xPage is now null.
            if (refresh)
            {
                vScrollBar1.Visible = false;
                hScrollBar1.Visible = false;
                Refresh();
            }

            myLog("Reset", "Exit");
        }

        /// <summary>
        /// Gets or sets a value the indicating wether to cache the image or not
        /// </summary>
        public bool UseCacheBitmap
        {
            get { return _useCacheBitmap; }
            set { _useCacheBitmap = value; }
        }

        /// <summary>
        /// Adds a list to the page with the given index, or to the global list if pageIndex is -1
        /// </summary>
        /// <param name="pageIndex"></param>
        /// <param name="list"></param>
        public void AddAnnotationList(int pageIndex, AnnotationList list)
        {
            // Index -1 adds the list to the global dictionary under its current Name;
            // Dictionary.Add throws if that name is already there.
            if (pageIndex == -1)
            {
                _annotationsCustomList.Add(list.Name, list);
                return;
            }

            // The page index is checked against the document; when there is no document the call
            // does nothing.
            if (_xDocument != null)
            {
                if (pageIndex >= _xDocument.PageCount)
                    throw new Exception("Invalid page index " + pageIndex + " (" + _xDocument.PageCount + ")");

                _xDocument.GetPage(pageIndex).AddCustomAnnotationList(list.Name, list);
            }
        }

        /// <summary>
        /// Sets the automatic rotation angle of a page
        /// </summary>
        /// <param name="pageIndex"></param>
        /// <param name="angle"></param>
        public void SetAutoRotationAngle(int pageIndex, float angle)
        {
            // The index goes straight to GetPage with no range check.
            _xDocument.GetPage(pageIndex).AutoRotationAngle = angle;
        }

        /// <summary>
        /// Gets the number of pages
        /// </summary>
        public int PageCount { get { return _xDocument.PageCount; } }
        /// <summary>
        /// Gets or sets the index of the current page.
        /// </summary>
        public int CurrentPageIndex
        {
            get { return _currentPageIndex; }
            set
            {
                // Values at or above PageCount are ignored without an error and the current page
                // stays.
                int index = value;
                if (_xDocument != null && index < _xDocument.PageCount)
                {
                    _currentPageIndex = index;
                    this.showPageImage();
                }
            }
        }

        /// <summary>
        /// Gets the current page size
        /// </summary>
        public System.Drawing.Size CurrentPageSize
        {
            get
            {
                // Returns an empty size while no page is shown.
                if (_xPage == null)
                    return System.Drawing.Size.Empty;
                return new System.Drawing.Size(_xPage.Width, _xPage.Height);
            }
        }

        /// <summary>
        /// Resets all page to the original image or showes the image wich was currently added.
        /// </summary>
        /// <param name="showOriginalImage"></param>
        public void ResetImage(bool showOriginalImage)
        {
            // Applies to every page in the document, but neither repaints nor re-selects the
            // current page.
            if (_xDocument != null)
                _xDocument.ResetPageImages(showOriginalImage);
        }
        /// <summary>
        /// Rotates the image of the current page.
        /// </summary>
        public void RotateImageManually()
        {
            if (_xDocument != null && _xPage != null)
            {
                // Rotating can swap width and height, so zoom and scrollbars are recomputed before
                // the repaint is requested.
                _xPage.RotateImageManually();
                _recalculateImage = true;
                calculateImageAttributesByImageMode();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Loads a document from a file. Returns true if succeeded.
        /// </summary>
        /// <param name="FilePath"></param>
        /// <param name="pageIndex"></param>
        /// <returns></returns>
        public bool LoadDocument(string FilePath, int pageIndex)
        {
            // The document is emptied before loading, without a repaint.
            Reset(false);

            try
            {
                _xDocument.LoadFromTiffFile(FilePath);
            }
            catch (Exception e)
            {
                // A failed load leaves the control empty; Refresh paints the background before the
                // exception goes on to the caller.
                Refresh();
                throw e;
            }

            // pageIndex is not checked here. If the document has no page at that index,
            // showPageImage only refreshes the empty view.
            _currentPageIndex = pageIndex;
            showPageImage();
            // Success returns true; failures arrive as exceptions, so false is never returned.
            return true;
        }
        /// <summary>
        /// Loads a document from an image.
        /// </summary>
        /// <param name="image"></param>
        /// <param name="pageIndex"></param>
        public void LoadDocument(Image image, int pageIndex)
        {
            // Unlike the file and stream overloads, this one starts with Clear, which also
            // releases the GDI handles. A null image leaves the control empty without a repaint.
            Clear();
            if (image == null)
                return;

            try
            {
                _xDocument.LoadFromImage(image);
            }
            catch (Exception e)
            {
                Refresh();
                throw e;
            }

            _currentPageIndex = pageIndex;
            showPageImage();
        }
        
        /// <summary>
        /// Display a HBitmap
        /// </summary>
        /// <param name="lBitmap"></param>
        /// <param name="reset"></param>
        public void LoadFromHBitmap(long lBitmap, bool reset)
        {
            // Without gdi32 (Mono) there is no memory DC to show the handle; the loaded image stays.
            if (!GDI32.Available) return;
            // Only swaps the bitmap held in the memory DC; nothing is invalidated here, so the
            // caller must trigger a repaint.
            try
            {
                // The previous handle is kept so it can be deleted once the new bitmap has been
                // selected.
                IntPtr hOldBitmap = _hBitmap;
                _hBitmap = (IntPtr)lBitmap;

                // The memory DC is created on first use from the control's window DC, and the
                // window DC is released straight away.
                if (_sourceHDC == IntPtr.Zero)
                    using (Graphics graphics = Graphics.FromHwnd(this.Handle))
                    {
                        _sourceHDC = GDI32.CreateCompatibleDC(graphics.GetHdc());
                        graphics.ReleaseHdc();
                    }

                // The first selection saves the DC's original object for Clear. Later selections
                // delete the bitmap they push out of the DC.
                if (initialSelectedObject == IntPtr.Zero)
                    initialSelectedObject = GDI32.SelectObject(_sourceHDC, _hBitmap);
                else
                {
                    IntPtr prevSelectedObject = GDI32.SelectObject(_sourceHDC, _hBitmap);
                    if (prevSelectedObject != IntPtr.Zero)
                        GDI32.DeleteObject(prevSelectedObject);

                    // When the object pushed out is not the previous handle, the previous handle
                    // is deleted separately as well.
                    if (hOldBitmap != prevSelectedObject)
                        GDI32.DeleteObject(hOldBitmap);
                }
            }
            catch (Exception e)
            {
                // Failures are caught and handed to myLog, so no exception reaches the caller.
                myLog("LoadFromHBitmap", e.Message);
            }
        }

        /// <summary>
        /// Loads a document from an image and displays the given HBitmap
        /// </summary>
        /// <param name="image"></param>
        /// <param name="lBitmap"></param>
        public void LoadDocument(Image image, long lBitmap)
        {
            // The handle travels as a long and is turned back into an IntPtr here.
            IntPtr hbitmap = (IntPtr)lBitmap;
            // A zero handle (or no gdi32, as under Mono) means no bitmap: the GDI state is cleared
            // and only the image is loaded.
            if (hbitmap != IntPtr.Zero && GDI32.Available)
            {
                _hBitmap = hbitmap;

                if (_sourceHDC == IntPtr.Zero)
                    using (Graphics graphics = Graphics.FromHwnd(this.Handle))
                    {
                        _sourceHDC = GDI32.CreateCompatibleDC(graphics.GetHdc());
                        graphics.ReleaseHdc();
                    }

                // The object replaced by this selection is stored as initialSelectedObject, and
                // Clear later selects it back.
                initialSelectedObject = GDI32.SelectObject(_sourceHDC, _hBitmap);
            }
            else
                this.Clear();
            LoadDocument(image, 0);
        }
        /// <summary>
        /// Loads a document from an image. The image will be shown with the page at index 0. 
        /// </summary>
        /// <param name="image"></param>
        public void LoadDocument(Image image)
        {
            this.LoadDocument(image, 0);
        }
        /// <summary>
        /// Loads a document from a file. The first page will be shown.
        /// </summary>
        /// <param name="FilePath"></param>
        public void LoadDocument(string FilePath)
        {
            this.LoadDocument(FilePath, 0);
        }
        /// <summary>
        /// Loads a document from a Stream. The expected format is a multi-page tiff.
        /// </summary>
        /// <param name="stream"></param>
        public void LoadDocument(MemoryStream stream)
        {
            this.LoadDocument(stream, 0);
        }
        /// <summary>
        /// Loads a document from a Stream. The expected format is a multi-page tiff.
        /// </summary>
        /// <param name="stream"></param>
        /// <param name="pageIndex"></param>
        public void LoadDocument(MemoryStream stream, int pageIndex)
        {
            // Reset runs before the null check, so passing null still empties the current
            // document.
            Reset(false);

            if (stream == null) return;

            try
            {
                // Load Document from stream
                _xDocument.LoadFromStrem(stream);
            }
            catch (Exception e)
            {
                Refresh();
                throw e;
            }
            _currentPageIndex = pageIndex;
            showPageImage();
        }

        // Page Attributes checking
        private void showPageImage()
        {
            if (_xDocument != null)
            {
                // Picks the page for _currentPageIndex; flag, rotation and zoom are applied to it
                // before the repaint request.
                _xPage = _xDocument.GetPage(_currentPageIndex);
                if (_xPage != null)
                {
                    // A pending high-quality repaint belongs to the previous page, so it is
                    // cancelled and the new page first paints at low quality. In Auto mode
                    // calculateImageAttributesByImageMode normally starts the timer again.
                    if (refreshTimer.Enabled)
                    {
                        _AutoHightOn = false;
                        refreshTimer.Stop();
                    }
                    // Show original image
                    _xPage.ShowOriginalImage = _showOriginalImage;
                    // Rotates the image if needed
                    if (!_showOriginalImage && _autoRotateImage == true)
                        _xPage.RotateImageIfNeeded();
                    // Derives the zoom for the new page size from the current view mode.
                    calculateImageAttributesByImageMode();
                    this.Invalidate(false);
                    return;
                }
                // With no page at that index, Refresh makes DrawCurrentImage fill the background.
                Refresh();
                return;
            }
            this.Refresh();
        }

        /// <summary>
        /// Gets or sets a value indicating whether to display the tooltip
        /// </summary>
        public bool ToolTipVisible
        {
            get { return _toolTipVisible; }
            set
            {
                // Hiding takes effect at once; turning the tooltip back on only shows something on
                // the next mouse move through showToolTip.
                _toolTipVisible = value;
                if (_toolTipVisible == false && toolTip.Active == true)
                    toolTip.Hide(this);
            }
        }
        /// <summary>
        /// Gets or sets the tooltip text
        /// </summary>
        public string ToolTipText
        {
            get { return _toolTipText; }
            // This default text opens the tooltip that showToolTip builds, ahead of any annotation
            // texts.
            set { _toolTipText = value; }
        }
        /// <summary>
        /// Shows the tooltip at a specific point
        /// </summary>
        /// <param name="locationPoint"></param>
        private void showToolTip(System.Drawing.Point locationPoint)
        {
            // Runs on mouse moves that are not panning or rubber-banding. It turns the cursor into
            // page pixels, moves the Hot highlight to the annotations under it, and builds the
            // tooltip text.
            if (_toolTipVisible || _activeAnnotation.ToolTipVisible)
            {
                // A zero zoom would make the page-pixel conversion below divide by zero.
                if (this._zoom == 0)
                    return;

                string tooltipText = string.Empty;

                System.Drawing.Point startPosition = locationPoint;
                // When the image is smaller than the view it is drawn centred, so half the spare
                // width and height is subtracted. Example: view 800 wide, working area 600 wide,
                // so x moves left by 100.
                startPosition.Offset(-(int)(size.Width - _workinImageArea.Width) / 2, -(int)(size.Height - _workinImageArea.Height) / 2);

                // Adds the scroll position and divides by the zoom. Example: x 150 after centring,
                // scroll 200, zoom 0.5 gives (150+200)/0.5 = 700 page pixels.
                System.Drawing.Point mousePos =
                    new System.Drawing.Point
                        ((int)((startPosition.X + HScrollPos) / _zoom),
                        (int)((startPosition.Y + VScrollPos) / _zoom));

                // Each annotation box is grown by 10 page pixels before being invalidated, so the
                // outline around it is repainted too.
                float offset = 10;

                // Every annotation that was Hot is cleared and repainted first, so afterwards only
                // annotations under the current point can be Hot.
                foreach (Zendelor.DraneLioUserControl.DGraphics.Annotation annotation in hAnn)
                {
                    annotation.Hot = false;
                    this.InvalidateRect(annotation.BoundingBox, offset, offset);
                }
                hAnn.Clear();

                if (_toolTipVisible && _xPage != null)
                {
                    List<Zendelor.DraneLioUserControl.DGraphics.Annotation> lTempAnn = _xPage.GetAnnotationsFromPoint(mousePos);
                    // While page tooltips are on, the text starts with the default text; each
                    // annotation text is appended on a new line.
                    tooltipText = _toolTipText; // Default tool tip

                    foreach (Zendelor.DraneLioUserControl.DGraphics.Annotation annotation in lTempAnn)
                    {
                        if (annotation.ToolTipVisible)
                        {
                            if (tooltipText.Length > 0)
                                tooltipText += System.Environment.NewLine;
                            tooltipText += annotation.ToolTipText;
                            annotation.Hot = true;
                            this.InvalidateRect(annotation.BoundingBox, offset, offset);
                            hAnn.Add(annotation);
                        }
                    }
                }

                // The active annotation's text is appended directly, without a line break, and
                // only while the point lies inside its bounding box.
                if (_activeAnnotation.ToolTipVisible
                    && !String.IsNullOrEmpty(_activeAnnotation.ToolTipText))
                {
                    if (_activeAnnotation.BoundingBox.Contains(mousePos))
                    {
                        tooltipText += _activeAnnotation.ToolTipText;
                    }
                }

                // The tooltip is only shown again when its text changes, shown 20 pixels below the
                // cursor; an empty text hides it.
                if (_lastToolTipText != tooltipText)
                {
                    _lastToolTipText = tooltipText;
                    if (!String.IsNullOrEmpty(tooltipText))
                    {
                        Point toolTipPoint = new Point(locationPoint.X, locationPoint.Y + 20);
                        toolTip.Show(tooltipText, this, toolTipPoint);
                    }
                    else if (toolTip.Active == true)
                        toolTip.Hide(this);
                }
            }
        }

        /// <summary>
        /// Gets the active annotation
        /// </summary>
        public Zendelor.DraneLioUserControl.DGraphics.Annotation ActiveAnnotation { get { return _activeAnnotation; } }


        #region Draw
        /// <summary>
        /// Returns a snapshot copy of the plugin names; it stays empty until ReloadPlugins has run.
        /// </summary>
        public String[] GetPluginList()
        {
            String[] names = new String[_pluginList.Keys.Count];
            _pluginList.Keys.CopyTo(names, 0);
            return names;
        }
        /// <summary>
        /// An unknown name returns null, because TryGetValue leaves the output at its default.
        /// </summary>
        public IPlugin GetPlugin(String name)
        {
            IPlugin plugin = null;
            _pluginList.TryGetValue(name, out plugin);
            return plugin;
        }

        /// <summary>
        /// Reloads all zendelor plugins
        /// </summary>
        public void ReloadPlugins()
        {
            loadPlugins();
        }
        private void loadPlugins()
        {
            // Avoid duplicate entries, when this method is called more then once
            _pluginList.Clear();
            // Get the application path
            Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
            // Plugins are looked for in a "plugins" folder next to the assembly holding this
            // control; the path is joined with a backslash.
            string assemblyPath = Path.GetDirectoryName(asm.Location);
            // Get the plugin path
            string pluginPath = assemblyPath + @"\plugins";
            if (Directory.Exists(pluginPath))
            {
                string[] fileList = Directory.GetFiles(pluginPath, "*.dll");

                // Each DLL must export exactly one type, and that type must implement IPlugin and
                // have a parameterless constructor. A duplicate Name, or any other failure, throws
                // and stops the loop, leaving only the plugins loaded before it.
                foreach (string s in fileList)
                {
                    // Load the assembly
                    Assembly ass = Assembly.LoadFile(s);
                    // Get the type
                    Type[] exportedTypes = ass.GetTypes();
                    if (ass != null)
                    {
                        if (exportedTypes == null || exportedTypes.Length == 0)
                            throw new Exception("DraneLioPlugin definition error: type not found");

                        // Only the first type of an assembly will used
                        if (exportedTypes.Length > 1)
                            throw new Exception("DraneLioPlugin definition error: to many type in Assembly");

                        // Get the implements 
                        IPlugin obj = (IPlugin)System.Activator.CreateInstance(exportedTypes[0]);
                        // Add the plugin to the PluginList
                        _pluginList.Add(obj.Name, obj);
                    }
                }
            }
        }
        /// <summary>
        /// Gets or sets the size of the canvas (Size of the current Image
        /// </summary>
        public System.Drawing.Size CanvasSize
        {
            get { return new System.Drawing.Size(_canvasSize.Width, _canvasSize.Height); }
            set
            {
                // Scrollbars are re-laid out for the new size. displayScrollbar replaces the value
                // with the page image size whenever a page is shown, so the value only holds while
                // there is no page.
                _canvasSize = value;
                displayScrollbar();
                setScrollbarValues();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether to shadow the image
        /// </summary>
        public bool ShowShadow
        {
            get { return _showShadow; }
            // Only affects painting in WindowFit mode and shrinking of the fit zoom; setting it
            // does not repaint.
            set { _showShadow = value; }
        }
        /// <summary>
        /// Gets or sets the image view mode
        /// </summary>
        public ImageViewMode ImageMode
        {
            get { return _imageViewMode; }
            set
            {
                // The previous mode is kept for the change event raised at the end.
                ImageViewMode oldViewMode = _imageViewMode;
                // Set the image view mode
                _imageViewMode = value;
                if (_alwaysFitImageToView)
                // Store the calculation limit
                {
                    // Only modes 1 to 8 are stored as the fallback mode; Default and CutOut never
                    // become it.
                    if (_imageViewMode >= ImageViewMode.HorizontalFit && _imageViewMode <= ImageViewMode.BottomRight)
                        _minImageViewMode = _imageViewMode;
                }
                // Update zoom and other attributes
                calculateImageAttributesByImageMode();
                // refresh the image
                this.Refresh();
                // Raise the imagemodeChanged-event
                this.raiseImageViewModeChangeEvent(oldViewMode, _imageViewMode);
            }
        }
        /// <summary>
        /// Gets or sets a value indicating wether the image will stop zooming down when the viewmode is window fit
        /// </summary>
        public bool AlwaysFitImageToView
        {
            get { return _alwaysFitImageToView; }
            set { _alwaysFitImageToView = value; }
        }
        /// <summary>
        /// Calculates the minimum zoom
        /// </summary>
        private float calculateMinZoom()
        {
            // 0.1 is used when fitting is off or no page is shown.
            float minZoom = 0.1f;
            if (_alwaysFitImageToView && this._xPage != null)
            {
                /// Calculate the minimum zoom value to fit the image in the current view               
                float zoomHor = (float)this.Size.Width / (float)_xPage.Width;
                float zoomVert = (float)this.Size.Height / (float)_xPage.Height;
                // The smaller ratio fits the whole page, measured against the whole control
                // including scrollbars. Example: control 800x600, page 1600x2400 gives 0.5 and
                // 0.25, so 0.25; less 2.5% gives 0.24375.
                minZoom = zoomHor < zoomVert ? zoomHor : zoomVert;

                // The reduction applies whenever the shadow is on or the factor is non-zero; only
                // with both off is the exact fit used.
                if (_showShadow || _scalingDownFactor != 0)
                {
                    minZoom -= minZoom / 100f * _scalingDownFactor;
                    if (minZoom < 0) minZoom = 0f;
                }
            }
            return minZoom;
        }
        /// <summary>
        /// Gets or sets the factor for calculating the minimum zoom value
        /// Zoom is calculated with the following formula:
        /// currentWindowsSize / ImageSize / 100 * ScaledownFactor
        /// </summary>
        public float ScalingDownFactor
        {
            get { return _scalingDownFactor; }
            set { _scalingDownFactor = value; }
        }
        /// <summary>
        /// Calculates the below imageAttributes:
        /// 1. Zoom-Factor
        /// 2. Scrollbar values ig the image doeszoom moren than the areaHeigth or AreaWith
        /// The image is zoomed to the imageWiewMode value
        /// </summary>
        private void calculateImageAttributesByImageMode()
        {
            // Without a page image nothing changes, including the zoom.
            if (_xPage == null || _xPage.PageImage == null) return;

            // The cast requires the page image to be a Bitmap; any other Image type throws
            // InvalidCastException.
            Bitmap image = (Bitmap)_xPage.PageImage;

            int vScrollBarWidth = 0;
            int hScrollBarHeight = 0;

            // The old zoom is kept to decide whether a change event is due.
            float oldZoom = _zoom;
            switch (_imageViewMode)
            {
                // Default and CutOut return before the scrollbar update and the timer restart, so
                // a manually set zoom stays.
                default: return;
                case ImageViewMode.Full:
                    // Full shows page pixels one to one.
                    _zoom = 1;
                    break;
                case ImageViewMode.HorizontalFit:
                    // A portrait page will likely need a vertical scrollbar, so its width is taken
                    // off first. Example: control 817 wide, bar 17, page 1000x1400 gives 800/1000
                    // = 0.8.
                    vScrollBarWidth = image.Width < image.Height ? vScrollBar1.Width : 0;
                    _zoom = (float)(this.Size.Width - vScrollBarWidth) / (float)image.Width;
                    // The scrollbars are laid out with the trial zoom. If the expected vertical
                    // bar did not appear, the full width is used instead; if an unexpected one
                    // appeared, its width is subtracted.
                    displayScrollbar();
                    // If vScrollbar is visible the horizontal assignment doesn't fit in the new view
                    if (!vScrollBar1.Visible && vScrollBarWidth > 0)
                        _zoom = (float)this.Size.Width / (float)image.Width;
                    else if (vScrollBar1.Visible && vScrollBarWidth == 0)
                        _zoom = (float)(this.Size.Width - vScrollBar1.Width) / (float)image.Width;
                    break;
                case ImageViewMode.VertikalFit:
                    // The same two-pass fit for height: a landscape page is expected to need a
                    // horizontal scrollbar.
                    hScrollBarHeight = image.Height < image.Width ? hScrollBar1.Height : 0;
                    _zoom = (float)(this.Size.Height - hScrollBarHeight) / (float)image.Height;
                    displayScrollbar();
                    // If hScrollbar is visible the vertikal assignment doesn't fit in the new view
                    if (!hScrollBar1.Visible && hScrollBarHeight > 0)
                        _zoom = (float)this.Size.Height / (float)image.Height;
                    else if (hScrollBar1.Visible && hScrollBarHeight == 0)
                        _zoom = (float)(this.Size.Height - hScrollBar1.Height) / (float)image.Height;
                    break;
                case ImageViewMode.WindowFit:
                    /// Calculate the minimum zoom value to fit the image in the current view		
                    float zoomHor = (float)this.Size.Width / (float)image.Width;
                    float zoomVert = (float)this.Size.Height / (float)image.Height;
                    // Uses the smaller ratio, then takes off ScalingDownFactor percent. Example:
                    // control 800x600, image 1000x1000 gives 0.6, reduced by 2.5% to 0.585.
                    _zoom = zoomHor < zoomVert ? zoomHor : zoomVert;

                    if (_showShadow || _scalingDownFactor != 0)
                    {
                        _zoom -= _zoom / 100f * _scalingDownFactor;
                        if (_zoom < 0) _zoom = 0;
                    }
                    break;
                // The corner modes keep the zoom and only move both scroll values to an edge; the
                // scroll ranges are recomputed after the switch.
                case ImageViewMode.TopLeft:
                    hScrollBar1.Value = 0;
                    vScrollBar1.Value = 0;
                    _scrollPosition = new Point(0, 0);
                    break;
                case ImageViewMode.TopRight:
                    hScrollBar1.Value = hScrollBar1.Maximum;
                    vScrollBar1.Value = 0;
                    _scrollPosition = new Point(hScrollBar1.Maximum, 0);
                    break;
                case ImageViewMode.BottomLeft:
                    hScrollBar1.Value = 0;
                    vScrollBar1.Value = vScrollBar1.Maximum;
                    _scrollPosition = new Point(0, vScrollBar1.Maximum);
                    break;
                case ImageViewMode.BottomRight:
                    hScrollBar1.Value = hScrollBar1.Maximum;
                    vScrollBar1.Value = vScrollBar1.Maximum;
                    _scrollPosition = new Point(hScrollBar1.Maximum, vScrollBar1.Maximum);
                    break;
            }
            // Update the scrollbars
            displayScrollbar();
            // The scroll ranges depend on the final zoom, so they are only set after the switch.
            setScrollbarValues();
            // Raise the zoomchange-event
            if (_zoom != oldZoom)
            {
                // A zoom change marks the cache stale and empties the stored page area so the next
                // read recalculates it.
                _recalculateImage = true;
                if (OnZoomChanged != null)
                    OnZoomChanged(this, new ZommChangeEventsArgs(oldZoom, _zoom));

                _displayedPageArea = System.Drawing.RectangleF.Empty;

            }
            // Start timer to calculate the HighQuality image
            if (image != null && _interpolationMode == ImageInterpolationMode.Auto)
            {
                // In Auto mode the countdown starts over: the page paints at low quality now and
                // at high quality 300 ms after the last change.
                refreshTimer.Stop();
                _AutoHightOn = false;
                refreshTimer.Start();
            }

        }

        /// <summary>
        /// Clamps the position to 0 and then to Maximum - LargeChange, which setScrollbarValues
        /// makes equal to content size minus view size. Example: page 2000 wide at zoom 1 in an
        /// 800-pixel view gives Maximum 1320, LargeChange 120, so x is at most 1200. An actual move
        /// marks the cache stale unless the whole page is cached, because a full-page cache is
        /// simply drawn at a new offset.
        /// </summary>
        void setScrollPosition(int x, int y)
        {
            // Update the panel if the scrollposition is changed
            if ((_scrollPosition.X != x || _scrollPosition.Y != y) && !_scaleCompletePage)
                _recalculateImage = true;
            if (x < 0) x = 0;
            if (x > hScrollBar1.Maximum - hScrollBar1.LargeChange)
                x = hScrollBar1.Maximum - hScrollBar1.LargeChange;
            hScrollBar1.Value = x;
            if (y < 0) y = 0;
            if (y > vScrollBar1.Maximum - vScrollBar1.LargeChange)
                y = vScrollBar1.Maximum - vScrollBar1.LargeChange;
            vScrollBar1.Value = y;
            // The stored position mirrors the scrollbar values; scroll() and panning start from
            // it.
            _scrollPosition = new Point(x, y);
            // Repaints the control without its scrollbars. OnScrollPosChanged fires on every call,
            // even when the position has not changed.
            this.Invalidate(false);

            if (OnScrollPosChanged != null)
                OnScrollPosChanged(this);
        }

        #region Be Sure Thats Control Ovrflows Zoom
        /// <summary>
        /// Absolute lower bound checked by isZoomValid after the fit-minimum test.
        /// </summary>
        private float _zoomMinimum = 0.001f;
        #endregion
        /// <summary>
        /// Gets or sets the zoom factor (taking account that images are displayed pixel by pixel).
        /// </summary>
        public float Zoom
        {
            // Reports 1 instead of 0 while no zoom is set; the field itself can still be 0.
            get { if (_zoom == 0) return 1; else return _zoom; }
            set
            {
                // A rejected value is dropped, but isZoomValid may already have switched to the
                // fit mode.
                if (!isZoomValid(value))
                    return;

                // Stop timer to refresh the image quality
                if (_interpolationMode == ImageInterpolationMode.Auto)
                {
                    // Cancels a pending high-quality repaint so that it does not fire in the
                    // middle of a zoom change.
                    refreshTimer.Stop();
                    _AutoHightOn = false;
                }

                float oldZoom = _zoom;
                _zoom = value;
                displayScrollbar();
                setScrollbarValues();
                this.Invalidate();
                // Any explicit zoom turns the view mode into CutOut, so later resizes keep this
                // zoom instead of refitting.
                raiseImageViewModeChangeEvent(_imageViewMode, ImageViewMode.CutOut);

                // Start timer to refresh the image quality
                if (_interpolationMode == ImageInterpolationMode.Auto)
                    refreshTimer.Start();

                // The change event comes after scrollbars and view mode have been updated.
                if (_zoom != oldZoom)
                {
                    _recalculateImage = true;
                    if (OnZoomChanged != null)
                        OnZoomChanged(this, new ZommChangeEventsArgs(oldZoom, _zoom));
                }
            }
        }
        // Validate zoom factor
        #region Validate Zoom
        private bool isZoomValid(float zoom)
        {
            // A zoom at or below the fit minimum is rejected. With fitting on, the control
            // switches to _minImageViewMode instead, which refits and repaints. Example: minimum
            // 0.24, request 0.2 switches to the fallback mode and returns false.
            if (zoom <= this.calculateMinZoom())
            {
                if (_alwaysFitImageToView)
                    this.ImageMode = _minImageViewMode;
                else
                    zoom = this.calculateMinZoom();
                return false;
            }

            // Values outside 0.001 to 20 are logged and rejected.
            if (!(zoom >= _zoomMinimum) || !(zoom <= CS_ZoomMaximum))
            {
                myLog("isZoomValid", "Zoom " + zoom.ToString() + " not valid");
            }

            return (zoom >= _zoomMinimum) && (zoom <= CS_ZoomMaximum);
        }
        #endregion
        /// <summary>
        /// Raises the ChangedImageViewModeEvent, if a value change was ocurred
        /// </summary>
        private void raiseImageViewModeChangeEvent(ImageViewMode oldMode, ImageViewMode newMode)
        {
            // Besides raising the event, this stores the new mode; nothing happens when both modes
            // are the same.
            if (oldMode != newMode)
            {
                _imageViewMode = newMode;
                if (OnChangedImageViewMode != null)
                    OnChangedImageViewMode(this, new ChangedImageViewModeEventArgs(oldMode, newMode));
            }
        }

        /// <summary>
        /// Scales the image centered on the current view center.
        /// </summary>
        /// <param name="factor">the new zoom factor</param>
        public void ZoomCentred(float factor)
        {
            myLog("ZoomCentred", "Enter");
            // The centre of the last displayed area in page pixels is taken before the zoom
            // changes, then scrolled back to the middle. Example: area (100,200,400,300) gives
            // centre (300,350). An empty area gives (0,0), and the scrolling runs even if Zoom
            // rejected the value.
            PointF centerPoint = new System.Drawing.PointF(this._displayedPageArea.Left + this._displayedPageArea.Width / 2, this._displayedPageArea.Top + this._displayedPageArea.Height / 2);

            this.Zoom = factor;

            ScrollPointToCenter(centerPoint);

            myLog("ZoomCentred", "Exit");
        }

        /// <summary>
        /// ptCenter is in page pixels; ScrollPointToCenter scales it by the new zoom.
        /// </summary>
        public void ZoomCentred(float factor, System.Drawing.Point ptCenter)
        {
            myLog("ZoomCentred2", "Enter");
            this.Zoom = factor;
            this.ScrollPointToCenter(ptCenter);

            myLog("ZoomCentred2", "Exit");
        }
        // Scroll the image to a specific position
        public void ScrollPointToCenter(System.Drawing.PointF pointCenter)
        {
            // Scales the page point to display pixels, then subtracts half the working area from
            // the last paint. Example: point (1000,800), zoom 0.5 gives (500,400); a 600x400
            // working area gives scroll (200,200).
            System.Drawing.PointF scaledCenterPoint = new System.Drawing.PointF(pointCenter.X * _zoom, pointCenter.Y * _zoom);

            int newX = (int)(scaledCenterPoint.X - _workinImageArea.Width / 2);
            int newY = (int)(scaledCenterPoint.Y - _workinImageArea.Height / 2);

            setScrollPosition(newX, newY);
        }
        // Zoom to an specific area
        /// <summary>
        /// Zooms and scrolls the image in order to show the area specified by rectArea.
        /// </summary>
        /// <param name="rectArea"></param>
        public void ShowImageArea(System.Drawing.RectangleF rectArea)
        {
            // rectArea is in page pixels. The zoom is chosen so the whole rectangle fits the
            // control minus its visible scrollbars.
            if (rectArea.IsEmpty)
                return;

            // sourceRect has the same bounds as rectArea, since Right minus Left equals Width.
            System.Drawing.RectangleF sourceRect = new System.Drawing.RectangleF(rectArea.Left, rectArea.Top, rectArea.Right - rectArea.Left, rectArea.Bottom - rectArea.Top);
            System.Drawing.PointF leftTopPoint = new System.Drawing.PointF(rectArea.Left, rectArea.Top);
            float zoomHor = this.size.Width / sourceRect.Width;
            float zoomVert = this.size.Height / sourceRect.Height;
            // Example: view 800x600 and a 400x200 rectangle give ratios 2 and 3, so the zoom is 2.
            float newZoom = zoomHor < zoomVert ? zoomHor : zoomVert;
            float oldZoom = this._zoom;

            // A rejected zoom leaves everything as it was, apart from the refit that isZoomValid
            // may trigger.
            if (!isZoomValid(newZoom))
                return;

            _zoom = newZoom;
            displayScrollbar();
            setScrollbarValues();

            // The area's top-left corner becomes the scroll position, so the area starts at the
            // view's corner instead of being centred.
            int newHorScrollValue = (int)(leftTopPoint.X * newZoom);
            int newVerScrollValue = (int)(leftTopPoint.Y * newZoom);

            if (_xPage != null && _xPage.PageImage != null && _interpolationMode == ImageInterpolationMode.Auto)
            {
                refreshTimer.Stop();
                _AutoHightOn = false;
                refreshTimer.Start();
            }
            setScrollPosition(newHorScrollValue, newVerScrollValue);
            if (_zoom != oldZoom)
            {
                _recalculateImage = true;
                if (OnZoomChanged != null)
                    OnZoomChanged(this, new ZommChangeEventsArgs(oldZoom, _zoom));
            }
            raiseImageViewModeChangeEvent(_imageViewMode, ImageViewMode.CutOut);
        }

        /// <summary>
        /// Takes a rectangle in zoomed display pixels, as the rubber band produces, divides it by
        /// the current zoom, then zooms like ShowImageArea. Returns false when nothing changed, and
        /// mouse up then repaints. Example: zoom 0.5, selection (100,50,200,100) gives page area
        /// (200,100,400,200); an 800x600 view gives zoom 2.
        /// </summary>
        internal bool showImageArea(RectangleF rectArea)
        {
            if (rectArea.IsEmpty)
                return false;

            if (_xPage == null)
                return false;
            if (_zoom == 0)
                return false;

            System.Drawing.RectangleF unzoomedRectArea = new System.Drawing.RectangleF(rectArea.Left / _zoom, rectArea.Top / _zoom, rectArea.Right / _zoom - rectArea.Left / _zoom, rectArea.Bottom / _zoom - rectArea.Top / _zoom);
            System.Drawing.PointF leftTopPoint = new System.Drawing.PointF(rectArea.Left / _zoom, rectArea.Top / _zoom);
            float zoomHor = this.size.Width / unzoomedRectArea.Width;
            float zoomVert = this.size.Height / unzoomedRectArea.Height;
            float newZoom = zoomHor < zoomVert ? zoomHor : zoomVert;
            float oldZoom = this._zoom;

            if (!isZoomValid(newZoom))
                return false;

            _zoom = newZoom;
            displayScrollbar();
            setScrollbarValues();

            int newHorScrollValue = (int)(leftTopPoint.X * newZoom);
            int newVerScrollValue = (int)(leftTopPoint.Y * newZoom);

            if (_xPage.PageImage != null && _interpolationMode == ImageInterpolationMode.Auto)
            {
                refreshTimer.Stop();
                _AutoHightOn = false;
                refreshTimer.Start();
            }
            setScrollPosition(newHorScrollValue, newVerScrollValue);
            if (_zoom != oldZoom)
            {
                _recalculateImage = true;
                if (OnZoomChanged != null)
                    OnZoomChanged(this, new ZommChangeEventsArgs(oldZoom, _zoom));
            }
            raiseImageViewModeChangeEvent(_imageViewMode, ImageViewMode.CutOut);
            return true;
        }

        #region vars and proeprties related to image quality
        private ImageInterpolationMode _interpolationMode = ImageInterpolationMode.Auto; // please do NOT change here the default!
        /// <summary>
        /// Leaving Auto mode with a countdown running stops it and clears _AutoHightOn; the new
        /// mode is used from the next paint, since setting it does not repaint.
        /// </summary>
        public ImageInterpolationMode InterpolationMode
        {
            get { return _interpolationMode; }
            set
            {
                if (_interpolationMode == ImageInterpolationMode.Auto)
                    if (_xPage != null)
                        if (refreshTimer.Enabled == true)
                        {
                            refreshTimer.Stop();
                            _AutoHightOn = false;
                        }
                _interpolationMode = value;
            }
        }

        #endregion

        #region Calculate display page area
        /// <summary>
        /// Gets the rectangle in page coordinates formed by the top left and bottom right edges of the currently visible image area (share the same structure as a CropRect). 
        /// </summary>
        public RectangleF WorkinImageArea { get { return _workinImageArea; } }


        /// <summary>
        /// Rectangle in client pixels where the visible page part is drawn, centred in the view.
        /// Each paint sets it, and mouse handling, tooltips and scrolling read it.
        /// </summary>
        private RectangleF _workinImageArea = (RectangleF)(Rectangle.Empty);
        /// <summary>Gets the area of the page will shown in user coordinates</summary>
        /// <value>The area of the page will shown in user coordinates</value>
        public RectangleF DisplayedPageArea
        {
            // Returns the stored area, or, when that is empty, a fresh calculation that raises no
            // event and is not stored.
            get
            {
                if (_displayedPageArea.IsEmpty)
                    return calculateDisplayPageArea(false);
                return _displayedPageArea;
            }
        }
        /// <summary>
        /// A hidden scrollbar counts as position 0 even if its Value is non-zero, so a hidden bar
        /// adds no offset.
        /// </summary>
        public int HScrollPos
        {
            get
            {
                if (!hScrollBar1.Visible)
                    return 0;
                return hScrollBar1.Value;
            }
        }
        /// <summary>
        /// Same rule as HScrollPos for the vertical bar.
        /// </summary>
        public int VScrollPos
        {
            get
            {
                if (!vScrollBar1.Visible)
                    return 0;

                return vScrollBar1.Value;
            }
        }

        /// <summary>
        /// Rubber-band frame in client pixels. It is drawn as a reversible frame, so drawing the
        /// same rectangle again erases it.
        /// </summary>
        private Rectangle _selectedRect = Rectangle.Empty;
        /// <summary>
        /// Last visible page area that was announced. DrawCurrentImage and
        /// calculateDisplayPageArea(true) update it; Reset and zoom changes empty it.
        /// </summary>
        private RectangleF _displayedPageArea = (RectangleF)(Rectangle.Empty);
        /// <summary>
        /// Gets the area of the page will shown in display pixels (Horizontal-, Vertikal scrollposition and size)  
        /// </summary>
        /// <returns></returns>
        private RectangleF calculateDisplayPageArea(bool raiseEvent)
        {
            // Does the same calculation as the first part of DrawCurrentImage without drawing. It
            // returns an empty area with no page or a zero zoom.
            System.Drawing.RectangleF displayPageArea = RectangleF.Empty;
            if (_xPage != null)
            {
                if (_zoom == 0)
                    return displayPageArea;
                // Calculate the visible window of the page in the viewport	
                int horScrollPosition = this.HScrollPos;
                // A value beyond the reachable range, possible after a zoom or resize, is pulled
                // back and written to the scrollbar, but only while that range is positive.
                if (hScrollBar1.Value > hScrollBar1.Maximum - hScrollBar1.LargeChange)
                {
                    if (hScrollBar1.Maximum - hScrollBar1.LargeChange > 0)
                        hScrollBar1.Value = horScrollPosition = hScrollBar1.Maximum - hScrollBar1.LargeChange;
                }
                int vertScrollPosition = this.VScrollPos;
                if (vScrollBar1.Value > vScrollBar1.Maximum - vScrollBar1.LargeChange)
                {
                    if (vScrollBar1.Maximum - vScrollBar1.LargeChange > 0)
                        vScrollBar1.Value = vertScrollPosition = vScrollBar1.Maximum - vScrollBar1.LargeChange;
                }
                // Turns scroll pixels into page pixels. Example: scroll (300,120) at zoom 1.5
                // gives (200,80).
                System.Drawing.PointF leftTopPosition = new System.Drawing.PointF(horScrollPosition / _zoom, vertScrollPosition / _zoom);

                _scrollPosition = new System.Drawing.Point(horScrollPosition, vertScrollPosition);

                // The four cases depend on whether the scaled page fits across and down; a
                // dimension that fits covers the full page size. Example: page 1000x2000, zoom
                // 0.5, view 800x600 gives 500 ≤ 800 and 1000 ≥ 600, so width 1000 and height
                // 600/0.5 = 1200.
                if ((_canvasSize.Width * _zoom <= _viewRectWidth) && (_canvasSize.Height * _zoom <= _viewRectHeight))
                { // if the image is smaller than the viewport
                    displayPageArea = new System.Drawing.RectangleF(0f, 0f, _canvasSize.Width, _canvasSize.Height);
                }
                else if ((_canvasSize.Width * _zoom < _viewRectWidth) && (_canvasSize.Height * _zoom >= _viewRectHeight))
                { // if the image is wider, but shorter than the viewport
                    displayPageArea = new System.Drawing.RectangleF(leftTopPosition, new System.Drawing.SizeF(_canvasSize.Width, _viewRectHeight / _zoom));
                }
                else if ((_canvasSize.Width * _zoom > _viewRectWidth) && (_canvasSize.Height * _zoom <= _viewRectHeight))
                { // if the image is shorter, but wider than the viewport
                    displayPageArea = new System.Drawing.RectangleF(leftTopPosition, new System.Drawing.SizeF(_viewRectWidth / _zoom, _canvasSize.Height));
                }
                else
                { // if the image is longer AND wider than the viewport
                    displayPageArea = new System.Drawing.RectangleF(leftTopPosition, new System.Drawing.SizeF(_viewRectWidth / _zoom, _viewRectHeight / _zoom));
                }

                // With raiseEvent false nothing is stored and no event fires.
                if (raiseEvent && _displayedPageArea.Equals(displayPageArea) == false)
                {
                    _displayedPageArea = displayPageArea;
                    // Raise the rectangle-listChangedEvent
                    if (OnDisplayedPageAreaChanged != null)
                        OnDisplayedPageAreaChanged(this, new DisplayedPageAreaChangedEventArgs(_displayedPageArea));
                }

            }
            return displayPageArea;
        }

        /// <summary>
        /// True if the rect is visible in the current viewport.
        /// </summary>
        /// <param name="rect"></param>
        /// <returns></returns>
        public bool IsRectVisible(RectangleF rect)
        {
            // True only when the page-pixel rectangle lies wholly inside the visible area; a
            // partial overlap returns false.
            if (rect.IsEmpty)
                return false;

            return calculateDisplayPageArea(false).Contains(rect);
        }

        /// <summary>
        /// If the rect isn't visible in the current viewport, scroll the image to show it.
        /// </summary>
        /// <param name="rect"></param>
        /// <returns></returns>
        public bool EnsureVisible(System.Drawing.RectangleF rect)
        {
            // Returns true only when it scrolled; a rectangle already fully visible returns false.
            if (rect.IsEmpty)
                return false;

            if (_xPage == null)
                return false;

            System.Drawing.RectangleF pageArea = calculateDisplayPageArea(false);

            if (pageArea.Contains(rect) == false)
            {
                // The working area is recomputed the same way paint does it, so the scroll target
                // matches the next paint.
                float work_width = System.Math.Min(pageArea.Width * _zoom, _viewRectWidth);
                float work_height = System.Math.Min(pageArea.Height * _zoom, _viewRectHeight);
                System.Drawing.RectangleF workinArea = new System.Drawing.RectangleF(
                    (_viewRectWidth - work_width) / 2,
                    (_viewRectHeight - work_height) / 2, work_width, work_height);
                // zoom first, if needed
                if ((rect.Width * _zoom > workinArea.Width) || (rect.Height * _zoom > workinArea.Height))
                {
                    // Zooms only while the page is not fully visible, fitting the rectangle into
                    // the view; this path skips isZoomValid and the view-mode event. Example: view
                    // 800x600, rectangle 1600x600 gives zoom 0.5.
                    if (pageArea.Width < _xPage.Width || pageArea.Height < _xPage.Height)
                    {
                        float zoomHor = this.size.Width / rect.Width;
                        float zoomVert = this.size.Height / rect.Height;
                        float oldZoom = this._zoom;
                        _zoom = zoomHor < zoomVert ? zoomHor : zoomVert;
                        displayScrollbar();
                        setScrollbarValues();
                        if (_zoom != oldZoom)
                        {
                            _recalculateImage = true;
                            if (OnZoomChanged != null)
                                OnZoomChanged(this, new ZommChangeEventsArgs(oldZoom, _zoom));
                        }
                    }
                }
                // Scales the rectangle to display pixels and scrolls so its centre meets the
                // working-area centre. Example: rectangle (1000,600,200,100), zoom 1, working area
                // 800x600 gives scroll (700,350).
                System.Drawing.RectangleF unzoomed_rect = new System.Drawing.RectangleF(rect.Left * _zoom, rect.Top * _zoom, rect.Width * _zoom, rect.Height * _zoom);
                int newHorScrollValue = (int)(unzoomed_rect.X + unzoomed_rect.Width / 2 - workinArea.Width / 2);
                int newVerScrollValue = (int)(unzoomed_rect.Y + unzoomed_rect.Height / 2 - workinArea.Height / 2);
                setScrollPosition(newHorScrollValue, newVerScrollValue);
                return true;
            }
            return false;
        }

        #endregion Calculate display page area

        /// <summary>
        /// Alpha 120 makes the shadow partly see-through.
        /// </summary>
        private Color _shadowColor = Color.FromArgb(120, Color.FromArgb(76, 101, 134));
        /// <summary>
        /// Gets or sets the color of shadow when showShadow is true.
        /// </summary>
        public Color ShadowColor
        {
            get { return _shadowColor; }
            set { _shadowColor = value; }
        }
        /// <summary>
        /// Returns wheter the image as bitmap
        /// </summary>
        /// <returns></returns>
        public Bitmap ToBitmap()
        {
            Bitmap mappedBitmap = null;

            // Without a page (nothing loaded, or after Clear) null is returned; the bitmap has the
            // page image size, but the drawing still uses the current zoom and scroll position.
            if (_xPage != null && _xPage.PageImage != null)
            {
                mappedBitmap = new Bitmap(_xPage.PageImage.Width, _xPage.PageImage.Height);
                using (Graphics graphics = Graphics.FromImage(mappedBitmap))
                {
                    // The page-sized bitmap is filled with BackColor and then drawn by the normal
                    // paint routine, which also updates the working area and may raise the
                    // page-area event. The caller owns the returned bitmap.
                    Brush brush = new SolidBrush(this.BackColor);
                    graphics.FillRectangle(brush, 0, 0, _xPage.PageImage.Width, _xPage.PageImage.Height);
                    brush.Dispose();
                    this.DrawCurrentImage(graphics);
                }
            }
            return mappedBitmap;
        }
        /// <summary>
        /// Saves the current image to the clipboarder
        /// </summary>
        public void SaveContentToClipboard()
        {
            if (_xPage != null && _xPage.PageImage != null)
            {
                // The bitmap has the size of the visible area without scrollbars, so it holds what
                // is on screen. Clipboard.SetImage needs an STA thread.
                Bitmap mappedBitmap = new Bitmap(this.size.Width, this.size.Height);

                using (Graphics graphics = Graphics.FromImage(mappedBitmap))
                {
                    Brush brush = new SolidBrush(this.BackColor);
                    graphics.FillRectangle(brush, 0, 0, this.size.Width, this.size.Height);
                    brush.Dispose();
                    this.DrawCurrentImage(graphics);
                }
                System.Windows.Forms.Clipboard.SetImage(mappedBitmap);
            }
        }

        /// <summary>
        /// Shared by Paint, ToBitmap and the clipboard copy. It computes the visible page area and
        /// working area, draws shadow, image and overlays, and may raise the page-area event during
        /// painting.
        /// </summary>
        private void DrawCurrentImage(Graphics graphics)
        {
            if (_xPage != null)
            {
                if (_zoom == 0)
                    return;
                // Calculate the visible window of the page in the viewport	
                int horScrollPosition = this.HScrollPos;
                // The same clamping of out-of-range scroll values as in calculateDisplayPageArea.
                if (hScrollBar1.Value > hScrollBar1.Maximum - hScrollBar1.LargeChange)
                {
                    if (hScrollBar1.Maximum - hScrollBar1.LargeChange > 0)
                        hScrollBar1.Value = horScrollPosition = hScrollBar1.Maximum - hScrollBar1.LargeChange;
                }
                int vertScrollPosition = this.VScrollPos;
                if (vScrollBar1.Value > vScrollBar1.Maximum - vScrollBar1.LargeChange)
                {
                    if (vScrollBar1.Maximum - vScrollBar1.LargeChange > 0)
                        vScrollBar1.Value = vertScrollPosition = vScrollBar1.Maximum - vScrollBar1.LargeChange;
                }
                System.Drawing.PointF leftTopPosition = new System.Drawing.PointF(horScrollPosition / _zoom, vertScrollPosition / _zoom);
                System.Drawing.RectangleF displayPageArea;

                _scrollPosition = new System.Drawing.Point(horScrollPosition, vertScrollPosition);

                if ((_canvasSize.Width * _zoom <= _viewRectWidth) && (_canvasSize.Height * _zoom <= _viewRectHeight))
                { // if the image is smaller than the viewport
                    displayPageArea = new System.Drawing.RectangleF(0f, 0f, _canvasSize.Width, _canvasSize.Height);
                }
                else if ((_canvasSize.Width * _zoom < _viewRectWidth) && (_canvasSize.Height * _zoom >= _viewRectHeight))
                { // if the image is wider, but shorter than the viewport
                    displayPageArea = new System.Drawing.RectangleF(leftTopPosition, new System.Drawing.SizeF(_canvasSize.Width, _viewRectHeight / _zoom));
                }
                else if ((_canvasSize.Width * _zoom > _viewRectWidth) && (_canvasSize.Height * _zoom <= _viewRectHeight))
                { // if the image is shorter, but wider than the viewport
                    displayPageArea = new System.Drawing.RectangleF(leftTopPosition, new System.Drawing.SizeF(_viewRectWidth / _zoom, _canvasSize.Height));
                }
                else
                { // if the image is longer AND wider than the viewport
                    displayPageArea = new System.Drawing.RectangleF(leftTopPosition, new System.Drawing.SizeF(_viewRectWidth / _zoom, _viewRectHeight / _zoom));
                }

                // The destination is centred on the origin, because the transform used below moves
                // the origin to the view centre.
                System.Drawing.RectangleF displayedImageRect = new System.Drawing.RectangleF(-displayPageArea.Width / 2, -displayPageArea.Height / 2, displayPageArea.Width, displayPageArea.Height);

                // The event fires while painting, so its handlers run inside the paint.
                if (_displayedPageArea.Equals(displayPageArea) == false)
                {
                    _displayedPageArea = displayPageArea;
                    // Raise the rectangle-listChangedEvent
                    if (OnDisplayedPageAreaChanged != null)
                        OnDisplayedPageAreaChanged(this, new DisplayedPageAreaChangedEventArgs(_displayedPageArea));
                }

                // The visible part in display pixels, capped at the view and centred. Example:
                // page 1000x2000, zoom 0.5, view 800x600 gives 500x600 at (150,0).
                float work_width = System.Math.Min(displayPageArea.Width * _zoom, _viewRectWidth);
                float work_height = System.Math.Min(displayPageArea.Height * _zoom, _viewRectHeight);
                _workinImageArea = new System.Drawing.RectangleF(
                    (_viewRectWidth - work_width) / 2,
                    (_viewRectHeight - work_height) / 2, work_width, work_height);

                // The shadow is drawn only in WindowFit mode, before the image, shifted by 2 page
                // pixels times the zoom, so only its offset edge stays visible.
                if (_showShadow && _imageViewMode == ImageViewMode.WindowFit)
                {
                    Brush shadowBrush = new SolidBrush(_shadowColor);

                    System.Drawing.RectangleF shadowRectangle = _workinImageArea;
                    shadowRectangle.Offset(2 * _zoom, 2 * _zoom);
                    graphics.FillRectangle(shadowBrush, shadowRectangle);
                    shadowBrush.Dispose();
                }
                // The pending rectangle is cleared before it is handled, so it is handled once. If
                // EnsureVisible scrolled, this paint stops before drawing, and the repaint
                // requested by setScrollPosition shows the new view.
                if (_waitForValidationRectangle.IsEmpty == false)
                {
                    System.Drawing.RectangleF auxRect = _waitForValidationRectangle;
                    _waitForValidationRectangle = RectangleF.Empty;
                    if (EnsureVisible(auxRect))
                        return;
                }

                // Get the 'unzoomed' display page area
                RectangleF zoomedDisplayPageArea = displayPageArea;

                // Calculate offset
                System.Drawing.PointF offsetPoint = new System.Drawing.PointF(-leftTopPosition.X * _zoom + _workinImageArea.Left,
                                     -leftTopPosition.Y * _zoom + _workinImageArea.Top);

                // offsetPoint maps zoomed page coordinates to client pixels for the overlays. When
                // an external bitmap and its DC exist, they replace the page image, and
                // _scaleCompletePage is still updated for the scroll logic.
                if (_hBitmap != IntPtr.Zero && _sourceHDC != IntPtr.Zero)
                {
                    if (_showImage)
                    {
                        System.Drawing.RectangleF canvasArea = new System.Drawing.RectangleF(0f, 0f, _canvasSize.Width, _canvasSize.Height);
                        // decide whether we are scaling a whole page, so that we can display a cached image
                        _scaleCompletePage = displayPageArea.Width / canvasArea.Width > _scaleCompletePageBound
                                          && displayPageArea.Height / canvasArea.Height > _scaleCompletePageBound;

                        // convert the bouds to ints to increase performance
                        System.Drawing.Rectangle destRect = new System.Drawing.Rectangle((int)_workinImageArea.Left, (int)_workinImageArea.Top, (int)_workinImageArea.Width, (int)_workinImageArea.Height);

                        // Paint the image with GDI Api
                        IntPtr targetHDC = graphics.GetHdc();
                        GDI32.SetStretchBltMode(targetHDC, (uint)GDI32.StrechBltMode.COLORONCOLOR);
                        // BitBlt copies pixels one to one from the DC's origin into destRect, so
                        // zoom and scroll only set where and how much of the bitmap appears.
                        GDI32.BitBlt(targetHDC, destRect.Left, destRect.Top, destRect.Width, destRect.Height, _sourceHDC, 0, 0, GDI32.TernaryRasterOperations.SRCCOPY);
                        graphics.ReleaseHdc(targetHDC);
                    }
                    else
                    {
                        // Paint a white image :-)
                        graphics.FillRectangle(System.Drawing.Brushes.White, _workinImageArea);
                    }
                }
                else
                {
                    if (!_useCacheBitmap)
                    {
                        // Without caching, the transform scales first and then translates by the
                        // view centre, so a page point p lands at p*zoom + centre and the centred
                        // source rectangle fills the working area.
                        Matrix transformMatrix = new Matrix();
                        transformMatrix.Translate(this._viewRectWidth / 2f, this._viewRectHeight / 2f, MatrixOrder.Append);
                        transformMatrix.Scale(_zoom, _zoom);

                        // High interpolation is used when requested, or in Auto mode after the
                        // quiet-period timer has fired.
                        if (_interpolationMode == ImageInterpolationMode.High || _AutoHightOn)
                            graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High;
                        else
                            graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
                        graphics.Transform = transformMatrix;
                        if (_showImage)
                        {
                            graphics.DrawImage(_xPage.PageImage, displayedImageRect, displayPageArea, GraphicsUnit.Pixel);
                        }
                        else
                        {
                            graphics.FillRectangle(System.Drawing.Brushes.White, displayedImageRect);
                        }

                        graphics.ResetTransform();
                        transformMatrix.Dispose();
                    }
                    else
                    {
                        // The cache is rebuilt when it is missing or marked stale; otherwise the
                        // existing bitmap is reused.
                        if (_cachedBitmap == null || _recalculateImage == true)
                        {
                            //Make sure, that a freshly calculated bitmap will be properly drawn
                            _recalculateImage = false;
                            if (_cachedBitmap != null)
                            {
                                _cachedBitmap.Dispose();
                                _cachedBitmap = null;
                            }

                            // Decides whether the visible part is large enough (over the bound in
                            // both directions) to render and cache the whole page.
                            System.Drawing.RectangleF canvasArea = new System.Drawing.RectangleF(0f, 0f, _canvasSize.Width, _canvasSize.Height);
                            // decide whether we are scaling a whole page, so that we can display a cached image
                            _scaleCompletePage = displayPageArea.Width / canvasArea.Width > _scaleCompletePageBound
                                              && displayPageArea.Height / canvasArea.Height > _scaleCompletePageBound;

                            // When only part of a zoomed-out page is rendered, a whole-page render
                            // is scheduled so that later scrolling can reuse it.
                            if (!_scaleCompletePage && _showImage && _zoom < 1.0f)
                            {
                                scalePageTimer.Start();
                            }

                            // The whole page is rendered at the current zoom. Example: page
                            // 2000x3000 at zoom 0.4 gives an 800x1200 bitmap.
                            if (_scaleCompletePage)
                            {
                                //draw the image only once
                                Bitmap result = new Bitmap(Convert.ToInt32(_canvasSize.Width * _zoom), Convert.ToInt32(_canvasSize.Height * _zoom));
                                using (Graphics resultGraphics = Graphics.FromImage(result))
                                {
                                    if (_interpolationMode == ImageInterpolationMode.High || _AutoHightOn)
                                        resultGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High;
                                    else
                                        resultGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
                                    if (_showImage)
                                    {
                                        resultGraphics.DrawImage(_xPage.PageImage, new RectangleF(0, 0, result.Width, result.Height), canvasArea, GraphicsUnit.Pixel);
                                    }
                                    else
                                    {
                                        resultGraphics.FillRectangle(System.Drawing.Brushes.White, new RectangleF(0, 0, result.Width, result.Height));
                                    }
                                }
                                _cachedBitmap = result;
                                //draw the image from cache
                                if (_cachedBitmap != null)
                                {
                                    // Drawn at minus the scroll position plus the working-area
                                    // origin, so the scrolled-to part lines up with the working
                                    // area.
                                    graphics.DrawImageUnscaled(_cachedBitmap,
                                        Convert.ToInt32(-horScrollPosition + _workinImageArea.X),
                                        Convert.ToInt32(-vertScrollPosition + _workinImageArea.Y));
                                }
                            }
                            else
                            {
                                //draw the image on top on the cache, at page level we can not cache it, but need to resample it all the time
                                Bitmap result = new Bitmap(Convert.ToInt32(_viewRectWidth), Convert.ToInt32(_viewRectHeight));
                                // The viewport bitmap is the size of the view, and only the
                                // working area in it is painted with the visible page part.
                                using (Graphics resultGraphics = Graphics.FromImage(result))
                                {
                                    if (_interpolationMode == ImageInterpolationMode.High || _AutoHightOn)
                                        resultGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High;
                                    else
                                        resultGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
                                    if (_showImage)
                                    {
                                        resultGraphics.DrawImage(_xPage.PageImage, _workinImageArea, displayPageArea, GraphicsUnit.Pixel);
                                    }
                                    else
                                    {
                                        resultGraphics.FillRectangle(System.Drawing.Brushes.White, _workinImageArea);
                                    }
                                }
                                //draw the image
                                if (_cachedBitmap != null)
                                {
                                    _cachedBitmap.Dispose();
                                    _cachedBitmap = null;
                                }
                                _cachedBitmap = result;
                                // A viewport cache already holds client-space pixels, so it is
                                // drawn at the origin.
                                graphics.DrawImageUnscaled(_cachedBitmap, 0, 0);
                            }

                        }
                        else
                        {
                            // Reuses the cache. The offset depends on _scaleCompletePage, which is
                            // set together with the cache every time one is built.
                            if (_cachedBitmap != null)
                            {
                                //draw it directly from cache, don't draw it unless a flag is set in _cachedbitmap to recalculate.   
                                if (_scaleCompletePage)
                                    graphics.DrawImageUnscaled(_cachedBitmap,
                                        Convert.ToInt32(-horScrollPosition + _workinImageArea.X),
                                        Convert.ToInt32(-vertScrollPosition + _workinImageArea.Y));
                                else
                                    graphics.DrawImageUnscaled(_cachedBitmap,
                                        0, 0);

                            }
                        }
                    }
                }

                #region Draw custom annotations
                // Overlays are drawn in this order: the page's annotation lists, the global lists,
                // the rectangle lists, and the active annotation on top. Annotation lists are
                // drawn when visible, and also whenever tooltips are on.
                String[] annNames = _xPage.GetCustomAnnotationLists();
                if (annNames != null)
                    foreach (String annName in annNames)
                    {
                        AnnotationList lst = _xPage.GetCustomAnnotationList(annName);
                        if (lst.Visible || _toolTipVisible)
                            lst.Draw(graphics, _zoom, _textPath, zoomedDisplayPageArea, offsetPoint,
                                _activeAnnotation.Visible ? _activeAnnotation.BoundingBox : RectangleF.Empty);
                    }
                #endregion
                #region Draw custom annotations from globals list
                foreach (AnnotationList list in this._annotationsCustomList.Values)
                {
                    if (list.Visible || _toolTipVisible)
                        list.Draw(graphics, _zoom, _textPath, zoomedDisplayPageArea, offsetPoint,
                            _activeAnnotation.Visible ? _activeAnnotation.BoundingBox : RectangleF.Empty);
                }
                #endregion
                #region Draw custom rectangles
                annNames = _xPage.GetCustomRectangleLists();
                if (annNames != null)
                    foreach (String annName in annNames)
                    {
                        DRectangleList lst = _xPage.GetCustomRectangleList(annName);
                        // Rectangle lists are drawn only when visible, whatever the tooltip
                        // setting.
                        if (lst.Visible)
                            lst.Draw(graphics, _zoom, zoomedDisplayPageArea, offsetPoint);
                    }
                #endregion
                if (_activeAnnotation.Visible)
                {
                    // The active annotation is drawn only when its box is non-empty and overlaps
                    // the visible area; the box is scaled by the zoom and moved by offsetPoint.
                    if (_activeAnnotation.BoundingBox.IsEmpty == false && zoomedDisplayPageArea.IntersectsWith(_activeAnnotation.BoundingBox))
                    {
                        RectangleF sbb = _activeAnnotation.ScaledBoundingBoxF(_zoom);
                        sbb.Offset(offsetPoint);
                        Tools.DrawObjects(graphics, _activeAnnotation, sbb);
                        if (_activeAnnotation.ShowText && !String.IsNullOrEmpty(_activeAnnotation.Text))
                        {
                            _activeAnnotation.DrawText(
                                graphics,
                                _zoom,
                                _textPath,
                                _activeAnnotation.FontSettings.FontFamily,
                                _activeAnnotation.FontSettings.FontStyle,
                                _stringFormat,
                                _activeAnnotation.FontSettings.ForeBrush,
                                null, offsetPoint);
                        }
                    }
                }
            }
            else
            {
                // With no page, the area without scrollbars is filled with BackColor.
                Brush brush = new SolidBrush(this.BackColor);
                graphics.FillRectangle(brush, new System.Drawing.Rectangle(new Point(0, 0), this.size));
                brush.Dispose();
            }
        }
        private void ImagePanel_Paint(object sender, PaintEventArgs e)
        {
            // The paint time goes to myDebug, whose body is empty.
            long startTime = Environment.TickCount;
            this.DrawCurrentImage(e.Graphics);
            myDebug("Time for paint " + (Environment.TickCount - startTime).ToString());
        }
        #endregion
        // <summary>
        // Gets or sets a value indicating whether the control should process the user-defined default key events.
        // </summary>		
        public bool DoProcessDefaultKeyMessages
        {
            get { return _doProcessDefaultKeyMessage; }
            set { _doProcessDefaultKeyMessage = value; }
        }
        /// <summary>
        /// When false, ProcessKeyMessage passes key-downs to the base class instead of the scroll
        /// and escape handling.
        /// </summary>
        private bool _doProcessDefaultKeyMessage = true;
        /// <summary>
        /// Gets or sets a value indicating whether the control should process the user-defined default mouse events.
        /// </summary>
        public bool DoProcessDefaultMouseMessages
        {
            get { return _doProcessDefaultMouseMessage; }
            set { _doProcessDefaultMouseMessage = value; }
        }
        /// <summary>
        /// When false, WndProc ignores the mouse wheel.
        /// </summary>
        bool _doProcessDefaultMouseMessage = true;
        #region Scrollebar settings
        /// <summary>
        /// Processes OnLoad Messages from the control base
        /// 
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            // The scrollbars are laid out before the base class raises Load.
            this.displayScrollbar();
            this.setScrollbarValues();
            base.OnLoad(e);
        }
        /// <summary>
        /// Processes OnResize Messages from the control base
        /// Only if the canvassize is equel with the orginal size.  
        /// The calculated zoom is the minimum zoom factor to full display the image.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            // Re-lays out the scrollbars for the new size; the zoom is refitted for the view mode
            // by the ClientSizeChanged handler.
            this.displayScrollbar();
            this.setScrollbarValues();
            this.calculateMinZoom();
            base.OnResize(e);
        }

        // The WndProc is overwrited to enable an user defined zoom factor
        protected override void WndProc(ref Message m)
        {
            try
            {
                // The base class handles the message first. Any exception, including one from
                // wheel handling, is caught and written to Trace instead of leaving WndProc.
                base.WndProc(ref m);

                if (m.Msg == WM_MOUSEWHEEL && this._doProcessDefaultMouseMessage)
                {
                    myDebug("WndProc WM_MOUSEWHEEL");
                    this.ProcessWheelMovement(ref m);
                    this.Invalidate();
                }
                // Keyboard messages are only traced here; ProcessKeyMessage handles them.
                if (m.Msg >= WM_KEYFIRST && m.Msg <= WM_KEYLAST)
                {
                    myDebug("WndProc WM_KEYDOWN " + m.WParam.ToString());
                }
            }
            catch (Exception e) { System.Diagnostics.Trace.WriteLine("Error in WndProc; " + e.Message); }
        }

        /// <summary>
        /// Processes all keyboard messages.
        /// </summary>
        /// <param name="m"></param>
        /// <returns></returns>
        protected override bool ProcessKeyMessage(ref Message m)
        {
            myDebug("ProcessKeyMessage  " + m.Msg.ToString());
            // Only WM_KEYDOWN is handled, and only when enabled. Keys that ProcessKeyDown does not
            // know return false without reaching the base class.
            if (m.Msg == WM_KEYDOWN && this._doProcessDefaultKeyMessage)
                return this.ProcessKeyDown(ref m);
            else return base.ProcessKeyMessage(ref m);
        }

        public void ProcessWheelMovement(ref Message m)
        {
            myLog("ProcessWheelMovement", "Enter");
            // The wheel delta is in the high word, so a positive int means the wheel turned
            // forward; the low word holds the modifier flags.
            int mouseState = (int)m.WParam;

            // The wParam value indicates that the wheel was rotated forward (away from the user). 
            if (mouseState > 0)
            {
                // Shift+wheel zooms by 0.1 around the current centre (0.5 becomes 0.6); without
                // Shift, the view scrolls 50 pixels.
                if ((mouseState & MK_SHIFT) == MK_SHIFT)
                    ZoomCentred(this._zoom + 0.1f);
                else
                    this.scroll(ScrollDirection.Up, true);
            }
            else
            {
                if ((mouseState & MK_SHIFT) == MK_SHIFT)
                {
                    // Zooming out only happens while the result stays above 0, and isZoomValid may
                    // still reject it.
                    if (this._zoom - 0.1f > 0)
                        ZoomCentred(this._zoom - 0.1f);
                }
                else
                    this.scroll(ScrollDirection.Down, true);
            }
            myLog("ProcessWheelMovement", "Exit");
        }
        public bool ProcessKeyDown(ref Message m)
        {
            myDebug("ProcessKeyDown enter");
            // PageUp and PageDown scroll 175 pixels up and down, End and Home 175 pixels right and
            // left, the arrows 50 pixels. Escape cancels the rubber band; + and - are consumed
            // without any effect.
            switch ((int)m.WParam)
            {
                case VK_ESCAPE:
                    doEscape();
                    return true;
                case VK_PRIOR:
                    this.scroll(ScrollDirection.Up, false);
                    return true;
                case VK_NEXT:
                    this.scroll(ScrollDirection.Down, false);
                    return true;
                case VK_END:
                    this.scroll(ScrollDirection.Right, false);
                    return true;
                case VK_HOME:
                    this.scroll(ScrollDirection.Left, false);
                    return true;
                case VK_LEFT:
                    this.scroll(ScrollDirection.Left, true);
                    return true;
                case VK_UP:
                    this.scroll(ScrollDirection.Up, true);
                    return true;
                case VK_RIGHT:
                    this.scroll(ScrollDirection.Right, true);
                    return true;
                case VK_DOWN:
                    this.scroll(ScrollDirection.Down, true);
                    return true;
                case VK_ADD:
                    return true;
                case VK_SUBTRACT:
                    return true;
                default:
                    return false;
            }
        }
        /// <summary>
        /// Scrolls the image to the direction and either do a small or big scoll
        /// </summary>
        /// <param name="direction"></param>
        public void DoScroll(ScrollDirection direction, bool smallChange)
        {
            scroll(direction, smallChange);
        }
        private void scroll(ScrollDirection direction, bool smallChange)
        {
            int newX = _scrollPosition.X;
            int newY = _scrollPosition.Y;
            // Steps are in display pixels, so a step moves the same screen distance at any zoom.
            int stepSize = (smallChange) ? 50 : 175;

            if ((direction == ScrollDirection.Left) || (direction == ScrollDirection.Up))
            {// Scroll Left or Up
                if (direction == ScrollDirection.Up) newY -= stepSize;
                else newX -= stepSize;
            }
            else
            {// Scroll Down or Right
                if (direction == ScrollDirection.Down) newY += stepSize;
                else newX += stepSize;
            }
            // setScrollPosition clamps the result, so scrolling past an edge stops at the edge.
            setScrollPosition(newX, newY);
        }
        private bool _showScroll = true;
        public bool ShowScroll
        {
            get { return _showScroll; }
            set
            {
                _showScroll = value;
                if (!_showScroll)
                {
                    // Hiding sets the bars' thickness to 0, so even when displayScrollbar makes
                    // them visible they take no space. Showing restores the 17-pixel sizes.
                    hScrollBar1.Height = 0;
                    vScrollBar1.Width = 0;
                }
                else
                {
                    vScrollBar1.Size = new Size(17, 80);
                    hScrollBar1.Size = new Size(80, 17);
                }
                this.displayScrollbar();
                this.setScrollbarValues();
                this.Refresh();
            }

        }

        /// <summary>
        /// Calulates the area in the control where the image will be drawn 
        /// Set one or both scrollbar visisble if canvasSize > decAreaHeigth or or canvasWidth > decAreaWidth
        /// </summary>	
        private void displayScrollbar()
        {
            // Starts from the whole control and copies the page image size into _canvasSize, so
            // PageImage must exist whenever a page is set. The horizontal bar is decided first and
            // not revisited once the vertical bar narrows the view. Example: control 800x600,
            // canvas 790x1000 at zoom 1: no horizontal bar since 800 ≥ 790, a vertical bar since
            // 600 < 1000, and the view width drops to 783.
            _viewRectWidth = this.Width;
            _viewRectHeight = this.Height;

            // Calculate the size of the current image
            if (_xPage != null)
                _canvasSize = _xPage.PageImage.Size;

            // Reset all scrollbars
            if (_viewRectWidth >= (int)(_canvasSize.Width * this._zoom))
            {
                hScrollBar1.Visible = false;
                _viewRectHeight = this.Height;
            }
            else
            {
                hScrollBar1.Visible = true;
                _viewRectHeight = this.Height - hScrollBar1.Height;
            }
            if (_viewRectHeight >= (int)(_canvasSize.Height * this._zoom))
            {
                vScrollBar1.Visible = false;
                _viewRectWidth = this.Width;
            }
            else
            {
                vScrollBar1.Visible = true;
                _viewRectWidth = this.Width - vScrollBar1.Width;
            }

            // relocate the scrollbars
            hScrollBar1.Location = new Point(0, this.Height - hScrollBar1.Height);
            // The bars sit along the bottom and right edges; the horizontal bar is as wide as the
            // view, so it stops at the vertical bar.
            hScrollBar1.Width = _viewRectWidth;
            vScrollBar1.Location = new Point(this.Width - vScrollBar1.Width, 0);
            vScrollBar1.Height = _viewRectHeight;

            // With no page, both bars are hidden whatever the sizes say.
            if (_xPage == null)
            {
                hScrollBar1.Visible = false;
                vScrollBar1.Visible = false;
            }
        }
        /// <summary>
        /// Sets the the minimum, maximum, page-increment, stepSize and Value attributes to the horizontal/vertical scrollbar
        /// </summary>
        private void setScrollbarValues()
        {
            // Horizontal scrollbar
            vScrollBar1.Minimum = 0;
            // Maximum is first set to the overflow, LargeChange to a tenth of it and SmallChange
            // to a twentieth, then LargeChange is added to Maximum. Example: canvas 2000 wide,
            // zoom 1, view 800: Maximum 1200, LargeChange 120, SmallChange 60, final Maximum 1320.
            hScrollBar1.Minimum = 0;
            if (_canvasSize.Width * this._zoom - _viewRectWidth > 0)
                hScrollBar1.Maximum = (int)(_canvasSize.Width * this._zoom) - _viewRectWidth;
            hScrollBar1.LargeChange = hScrollBar1.Maximum / 10;
            hScrollBar1.SmallChange = hScrollBar1.Maximum / 20;
            hScrollBar1.Maximum += hScrollBar1.LargeChange;

            // Vertikal scrollbar		
            if (_canvasSize.Height * this._zoom - _viewRectHeight > 0)
                vScrollBar1.Maximum = (int)(_canvasSize.Height * this._zoom) - _viewRectHeight;
            vScrollBar1.LargeChange = vScrollBar1.Maximum / 10;
            vScrollBar1.SmallChange = vScrollBar1.Maximum / 20;
            vScrollBar1.Maximum += vScrollBar1.LargeChange;
        }
        private Point _scrollPosition = Point.Empty;
        /// <summary>
        /// Shared by both scrollbars, so it reads both values. The cache is marked stale unless the
        /// whole page is cached, which can simply be drawn at the new offset.
        /// </summary>
        private void vScrollBar1_Scroll(object sender, ScrollEventArgs e)
        {
            // Calculate only displayed paged area
            if (!this._scaleCompletePage)
                this._recalculateImage = true;
            this.Invalidate();
            _scrollPosition = new Point(hScrollBar1.Value, vScrollBar1.Value);

            // Raise the scrollPosChanged-event
            if (OnScrollPosChanged != null)
                OnScrollPosChanged(this);
        }
        /// <summary>
        /// Restores the default cursor over the bars, so the hand or cross cursor from the image
        /// area does not carry over.
        /// </summary>
        private void vScrollBar1_MouseEnter(object sender, EventArgs e)
        {
            this.Cursor = Cursors.Default;
        }
        /// <summary>
        /// Last rubber-band corner, clamped into the working area; Point.Empty means none.
        /// </summary>
        private Point _lastMouseLocation = Point.Empty;

        #endregion Scrollebar settings
        public MouseActionMode MouseAction { get { return _mouseActionMode; } set { _mouseActionMode = value; } }
        private void ImagePanel_MouseDown(object sender, MouseEventArgs e)
        {
            // Converts the client point to zoomed page pixels: subtract the working-area origin
            // and add the scroll position. Example: click (250,100), area at (150,0), scroll
            // (0,300) gives (100,400); the event carries the zoom so handlers can divide. It fires
            // only inside the image.
            if (_workinImageArea.Contains(e.Location) && OnMouseDown != null)
            {
                Point mousePos = new Point((int)(e.Location.X - _workinImageArea.Left), (int)(e.Location.Y - _workinImageArea.Top));
                mousePos.Offset(HScrollPos, VScrollPos);
                this.OnMouseDown(this, new MouseClickEventArgs(mousePos, this._zoom, Control.ModifierKeys, e.Button));
            }
            if (_workinImageArea.Contains(e.Location))
            {
                // Any button pressed inside the image records the start point; in CutImage mode
                // that start point begins the rubber band.
                if (_mouseActionMode == MouseActionMode.MoveImage)
                    this._imageMove = true;
                _clickPosition.X = e.X;
                _clickPosition.Y = e.Y;
            }
        }

        private void ImagePanel_MouseMove(object sender, MouseEventArgs e)
        {
            #region special mouse-cursor
            // Inside the image the cursor follows the action mode; outside it is the default
            // cursor.
            if (_workinImageArea.Contains(e.Location))
            {
                if (_mouseActionMode == MouseActionMode.MoveImage)
                    this.Cursor = Cursors.Hand;
                else if (_mouseActionMode == MouseActionMode.CutImage)
                    this.Cursor = Cursors.Cross;
                else if (_mouseActionMode == MouseActionMode.None)
                    this.Cursor = null;
                else
                    this.Cursor = Cursors.Default;
            }
            else this.Cursor = Cursors.Default;
            #endregion
            // Fires on every move, also outside the image, where the converted coordinates can be
            // negative.
            if (OnMouseMove != null)
            {
                Point mousePos = new Point((int)(e.Location.X - _workinImageArea.Left), (int)(e.Location.Y - _workinImageArea.Top));
                mousePos.Offset(HScrollPos, VScrollPos);
                this.OnMouseMove(this, new MouseClickEventArgs(mousePos, this._zoom, Control.ModifierKeys, e.Button));
            }
            if (_mouseActionMode == MouseActionMode.MoveImage && _imageMove)
            {
                // Hide the toolTip
                if (toolTip.Active) toolTip.Hide(this);

                // The drag delta is subtracted from the scroll position, so the page follows the
                // mouse; the start point then moves to the cursor for the next step. Example:
                // scroll (100,0) with a move from (300,200) to (280,230) gives (120,-30), clamped
                // to y 0.
                int x = _scrollPosition.X + _clickPosition.X - e.Location.X;
                int y = _scrollPosition.Y + _clickPosition.Y - e.Location.Y;

                setScrollPosition(x, y);
                _clickPosition = e.Location;
            }
            else if (_mouseActionMode == MouseActionMode.CutImage && _xPage != null)
            {// Rubberband
                // The rubber band only runs after a press inside the image has set a start point;
                // otherwise the tooltip logic runs.
                if (_clickPosition != Point.Empty && e.Location != Point.Empty)
                {
                    // Hide the toolTip
                    if (toolTip.Active) toolTip.Hide(this);

                    _lastMouseLocation = e.Location;
                    // A corner outside the image is pulled to the nearest edge of the working
                    // area.
                    if (!_workinImageArea.Contains(e.Location))
                    {
                        float y = e.Location.Y;
                        float x = e.Location.X;

                        if (e.Location.Y < _workinImageArea.Y)
                            y = _workinImageArea.Y;
                        else if (e.Location.Y > _workinImageArea.Y + _workinImageArea.Height)
                            y = _workinImageArea.Y + _workinImageArea.Height;

                        if (e.Location.X < _workinImageArea.X)
                            x = _workinImageArea.X;
                        else if (e.Location.X > _workinImageArea.X + _workinImageArea.Width)
                            x = _workinImageArea.X + _workinImageArea.Width;

                        this._lastMouseLocation = new Point((int)x, (int)y);
                    }

                    // Drawing the old frame again erases it before the new one is drawn; both use
                    // screen coordinates.
                    ControlPaint.DrawReversibleFrame(this.RectangleToScreen(_selectedRect), Color.Black, FrameStyle.Dashed);
                    this._selectedRect = createRectangle(_clickPosition, _lastMouseLocation);
                    ControlPaint.DrawReversibleFrame(this.RectangleToScreen(_selectedRect), Color.Black, FrameStyle.Dashed);
                }
                else
                    this.showToolTip(e.Location);
            }
            else
                this.showToolTip(e.Location);
        }
        private void doEscape()
        {
            // Escape erases a visible frame and drops the start point, which ends the selection.
            if (_mouseActionMode == MouseActionMode.CutImage)
                if (_clickPosition != Point.Empty && _selectedRect.IsEmpty == false)
                {
                    ControlPaint.DrawReversibleFrame(this.RectangleToScreen(_selectedRect), Color.Black, FrameStyle.Dashed);
                    _selectedRect = Rectangle.Empty;
                    _clickPosition = Point.Empty;
                }
        }
        private void ImagePanel_MouseUp(object sender, MouseEventArgs e)
        {
            myDebug("ImagePanel_MouseUp");
            bool invalidate = false;
            // Releasing the button ends panning, and the view is then repainted.
            if (_mouseActionMode == MouseActionMode.MoveImage && _imageMove == true)
            {
                _imageMove = false;
                invalidate = true;
            }
            else if (_mouseActionMode == MouseActionMode.CutImage)
            {
                // A selection needs a start point, an end point and some movement between them.
                if ((_clickPosition != Point.Empty) && (_lastMouseLocation != Point.Empty) && (_clickPosition != _lastMouseLocation))
                {
                    // The frame becomes image-relative and, after adding the scroll position,
                    // zoomed page pixels, the form showImageArea expects. The frame is not erased
                    // here; a repaint covers it.
                    System.Drawing.RectangleF selectRect = new System.Drawing.RectangleF(_selectedRect.Left - this._workinImageArea.Left, _selectedRect.Top - this._workinImageArea.Top, _selectedRect.Width, _selectedRect.Height);
                    this._selectedRect = System.Drawing.Rectangle.Empty;
                    if (selectRect != System.Drawing.RectangleF.Empty)
                    {
                        selectRect.Offset(HScrollPos, VScrollPos);

                        bool bShow = true;
                        #region Selected Image Rect-Eventhandling
                        if (OnSelectImageRect != null)
                        {
                            // Handlers can set Cancel to stop the zoom; the view is then only
                            // repainted to remove the frame.
                            SelectImageRectEventArgs args = new SelectImageRectEventArgs(selectRect, _zoom, Control.ModifierKeys);
                            if (!selectRect.IsEmpty)
                            {
                                // Raise the selectRectChanged-event
                                OnSelectImageRect(this, args);

                                if (args.Cancel)
                                    bShow = false;
                            }
                        }
                        #endregion //Named Selected Image Rect-Eventhandling

                        if (bShow)
                        {
                            if (showImageArea(selectRect) == false)
                                invalidate = true;
                        }
                        else
                            invalidate = true;
                    }
                }
                else
                    _selectedRect = Rectangle.Empty;
            }
            // Every mouse up drops the start point, which ends a pending drag or selection.
            _clickPosition = Point.Empty;

            // OnMouseClick fires before OnMouseUp; both use the same conversion as mouse down,
            // wherever the button is released.
            if (OnMouseClick != null)
            {
                Point mousePos = new Point((int)(e.Location.X - _workinImageArea.Left), (int)(e.Location.Y - _workinImageArea.Top));
                mousePos.Offset(HScrollPos, VScrollPos);
                this.OnMouseClick(this, new MouseClickEventArgs(mousePos, this._zoom, Control.ModifierKeys, e.Button));
            }
            if (OnMouseUp != null)
            {
                Point mousePos = new Point((int)(e.Location.X - _workinImageArea.Left), (int)(e.Location.Y - _workinImageArea.Top));
                mousePos.Offset(HScrollPos, VScrollPos);
                this.OnMouseUp(this, new MouseClickEventArgs(mousePos, this._zoom, Control.ModifierKeys, e.Button));
            }

            if (invalidate)
                this.Invalidate();

        }
        // Logging functions
        private void myLog(string function, string msg)
        {
        }
        /// <summary>
        /// Control size minus any visible scrollbar; area zooming and tooltip centring use it.
        /// </summary>
        private System.Drawing.Size size
        {
            get
            {
                return new System.Drawing.Size(this.Size.Width - (vScrollBar1.Visible ? vScrollBar1.Width : 0), this.Size.Height - (hScrollBar1.Visible ? hScrollBar1.Height : 0));
            }
        }
        /// <summary>
        /// Turns two corners into a rectangle with positive size. Example: a (50,80), b (20,30)
        /// gives (20,30) with size 30x50. When both X values are equal, neither branch runs and an
        /// empty rectangle at (0,0) is returned.
        /// </summary>
        private Rectangle createRectangle(Point a, Point b)
        {
            Point p1 = new Point(0, 0);
            Point p2 = new Point(0, 0);

            if (a.X < b.X)
            {
                if (a.Y < b.Y)
                {
                    p1 = a;
                    p2 = b;
                }
                else
                {
                    p1 = new Point(a.X, b.Y);
                    p2 = new Point(b.X, a.Y);
                }
            }
            else if (b.X < a.X)
            {
                if (a.Y < b.Y)
                {
                    p1 = new Point(b.X, a.Y);
                    p2 = new Point(a.X, b.Y);
                }
                else
                {
                    p1 = b;
                    p2 = a;
                }
            }
            int width = p2.X - p1.X;
            int height = p2.Y - p1.Y;
            return new Rectangle(p1, new Size(width, height));
        }

        private void myDebug(string msg)
        {
        }

        /// <summary>
        /// rect is in page pixels. It is grown by the inflation, scaled by the zoom, moved by
        /// scroll and centring, grown by 2 more pixels, then invalidated. Example: (100,100,50,20)
        /// grown by 10 gives (90,90,70,40), and zoom 2 gives (180,180,140,80). Scaled rectangles
        /// not smaller than the page size are skipped.
        /// </summary>
        public void InvalidateRect(RectangleF rect, float inflateX, float inflateY)
        {
            RectangleF biggerRect = new RectangleF(rect.Left, rect.Top, rect.Width, rect.Height);
            biggerRect.Inflate(inflateX, inflateY);
            Rectangle scrollRect = new Rectangle((int)(biggerRect.Left * _zoom),
                (int)(biggerRect.Top * _zoom),
                (int)(biggerRect.Width * _zoom),
                (int)(biggerRect.Height * _zoom));
            if (this._zoom > 0 && _xPage != null && scrollRect.Height < _xPage.Height && scrollRect.Width < _xPage.Width)
            {
                PointF leftTopPosition = new PointF(HScrollPos / _zoom, VScrollPos / _zoom);
                Point offset = new Point(-(int)(leftTopPosition.X * _zoom) + (int)(this.size.Width - _workinImageArea.Width) / 2,
                    -(int)(leftTopPosition.Y * _zoom) + (int)(this.size.Height - _workinImageArea.Height) / 2);
                scrollRect.Offset(offset);
                scrollRect.Inflate(2, 2);

                this.Invalidate(scrollRect);
            }
        }
        /// <summary>
        /// Does not call the base Refresh. It restarts the Auto-quality countdown and only
        /// invalidates the control and both bars, so the paint happens later.
        /// </summary>
        public override void Refresh()
        {
            if (_xPage != null && _interpolationMode == ImageInterpolationMode.Auto)
            {
                if (refreshTimer.Enabled == true)
                    refreshTimer.Stop();
                _AutoHightOn = false;
                refreshTimer.Start();
            }
            this.Invalidate();
            this.vScrollBar1.Invalidate();
            this.hScrollBar1.Invalidate();
        }
        /// <summary>
        /// Set by the refresh timer and cleared whenever the countdown restarts; while true,
        /// painting uses High interpolation.
        /// </summary>
        bool _AutoHightOn = false;
        /// <summary>
        /// One-shot: the timer stops itself, then the cache is marked stale so the next paint
        /// re-renders with High quality.
        /// </summary>
        private void refreshTimer_Tick(object sender, EventArgs e)
        {
            refreshTimer.Stop();
            _AutoHightOn = true;
            _recalculateImage = true;
            this.Invalidate();
        }

        /// <summary>
        /// Refits the zoom for the current view mode after a resize; a viewport cache no longer
        /// matches the new size, so it is marked stale.
        /// </summary>
        private void ImagePanel_ClientSizeChanged(object sender, EventArgs e)
        {
            if (_xPage != null)
            {
                calculateImageAttributesByImageMode();
                if (!_scaleCompletePage)
                    _recalculateImage = true;
            }
        }

        private void DraneLioViewer_MouseLeave(object sender, EventArgs e)
        {
            // Hide the tooltip
            if (toolTip.Active)
                toolTip.Hide(this);

        }

        /// <summary>
        /// Removes the control and both scrollbars from the tab order.
        /// </summary>
        private void DraneLioViewer_Load(object sender, EventArgs e)
        {
            vScrollBar1.TabStop = false;
            hScrollBar1.TabStop = false;
            this.TabStop = false;

        }
        /// <summary>
        /// Indicates whether the shown image is a cache image with the whole page or just with a subpart of it
        /// </summary>
        private bool _scaleCompletePage = false;
        /// <summary>
        /// One-shot: renders the whole page at the current zoom into a new cache and sets
        /// _scaleCompletePage. Later paints that find no stale flag draw this cache at the scroll
        /// offset; nothing is invalidated here.
        /// </summary>
        private void scalePageTimer_Tick(object sender, EventArgs e)
        {
            scalePageTimer.Stop();
            //create a whole image of the current page if it is not yet there 
            if (!_scaleCompletePage)
            {
                if (_xPage != null && _showImage)
                {
                    RectangleF canvasArea = new RectangleF(0f, 0f, _canvasSize.Width, _canvasSize.Height);
                    Bitmap result = new Bitmap(Convert.ToInt32(_canvasSize.Width * _zoom), Convert.ToInt32(_canvasSize.Height * _zoom));

                    using (Graphics resultGraphics = Graphics.FromImage(result))
                    {
                        if (_interpolationMode == ImageInterpolationMode.High || _AutoHightOn)
                            resultGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.High;
                        else
                            resultGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.Low;
                        if (_showImage)
                        {
                            resultGraphics.DrawImage(_xPage.PageImage, new RectangleF(0, 0, result.Width, result.Height), canvasArea, GraphicsUnit.Pixel);
                        }
                        else
                        {
                            resultGraphics.FillRectangle(System.Drawing.Brushes.White, _workinImageArea);
                        }
                    }
                    _scaleCompletePage = true;
                    if (_cachedBitmap != null)
                    {
                        _cachedBitmap.Dispose();
                        _cachedBitmap = null;
                    }
                    _cachedBitmap = result;
                }
            }
        }
    }
}
