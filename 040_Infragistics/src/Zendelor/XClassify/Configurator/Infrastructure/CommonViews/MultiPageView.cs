/*
 * Shows a collection of page thumbnails in a LEADTOOLS thumbnail browser, paints every item
 * itself, and passes selections and errors to an injected presenter. Calls that can come from
 * other threads are moved onto the UI thread with Invoke or BeginInvoke. While a collection is
 * still loading, a newly requested one is parked in the shared MyState under a lock. The
 * LoadThumbnail handler then cancels the running load. The first FinishedLoadingThumbnails after
 * that cancel only clears the Canceled flag, and a later one starts the parked collection.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using Leadtools;
using Leadtools.Codecs;
using Leadtools.WinForms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.ObjectBuilder;
using Zendelor.XClassify.Configurator.Infrastructure;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Events;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    [SmartPart]
    public class MultiPageView : UserControl, IMultiPageView
    {
        /// <summary>
        /// Child trace service built in the TraceService setter; used for the warnings in
        /// innerSelectPage and internalShowThumbnailCollection.
        /// </summary>
        ITraceService _t;
        /// <summary>
        /// Collection currently on screen, assigned only in showCollection. innerSelectPage checks
        /// it for null, but the browser handlers read it directly, so they rely on a collection
        /// having been shown first.
        /// </summary>
        IThumbnailCollection _thumbnailCollection;

        /// <summary>
        /// safeTrace writes through this kernel32 call directly to the debugger output rather than
        /// through _t.
        /// </summary>
        [DllImport("kernel32.dll")]
        static extern void OutputDebugString(string lpOutputString);

        String TraceSwitchName { get { return "CommonViews"; } }
        String TraceObjectName { get { return "MultiPageView::"; } }
        [ServiceDependency]
        public ITraceService TraceService
        {
            // The injected service is not kept; only the child created for switch "CommonViews"
            // with prefix "MultiPageView::" is stored.
            set { _t = value.CreateChild(this.TraceSwitchName, this.TraceObjectName); }
        }

		void safeTrace(String source)
        {
            OutputDebugString("SolutionDesigner::CommonViews::MultiPageView: " + source + Environment.NewLine);
        }
        void safeTrace(String source, String message)
        {
            OutputDebugString("SolutionDesigner::CommonViews::MultiPageView: " + source + ": " + message + Environment.NewLine);
        }
        
        void safeTraceD(String source, String message)
        {
        }
        /// <summary>
        /// Load state shared by the show, LoadThumbnail and FinishedLoadingThumbnails paths; the
        /// same object is the Monitor lock those paths take.
        /// </summary>
        MyState _state = new MyState();
		
        /// <summary>
        /// Loading is true from a successful showCollection until a finish arrives with nothing
        /// pending. NextThumbnailCollection holds the parked collection. Canceled records that
        /// LoadThumbnail cancelled a load, so the next finish is skipped.
        /// </summary>
        class MyState
        {
            /// <summary>
            /// The copies made from this are read without the lock and only feed trace text.
            /// </summary>
            public MyState Clone()
            {
                MyState n = new MyState();
                n.Loading = this.Loading;
                n.NextThumbnailCollection = this.NextThumbnailCollection;
                return n;
            }
            public bool Loading = false;
            public IThumbnailCollection NextThumbnailCollection = null;
            public bool Canceled = false;
        };

        MultiPagePresenter _presenter = null;

        private RasterThumbnailBrowser rasterThumbnailBrowser1;
        private System.Windows.Forms.Timer timer1;
        private ToolTip toolTip1;
        private IContainer components = null;
        /// <summary>
        /// InitializeComponent leaves Codecs null and ViewStyle Explorer. The constructor starts
        /// the codecs, then gives the browser its own RasterCodecs instance. It also switches the
        /// browser to OwnerDraw, so every item is painted by rasterThumbnailBrowser1_DrawItem.
        /// </summary>
        public MultiPageView()
        {
            this.InitializeComponent();
            RasterCodecs.Startup();
            rasterThumbnailBrowser1.Codecs = new RasterCodecs();
            this.rasterThumbnailBrowser1.ViewStyle = RasterImageListViewStyle.OwnerDraw;
        }

        /// <summary>
        /// ObjectBuilder creates a new presenter and injects it here. Setting View links the
        /// presenter back to this control, so the presenter must be assigned before OnLoad uses it.
        /// </summary>
        [CreateNew]
        public MultiPagePresenter Presenter
        {
            set
            {
                _presenter = value;
                _presenter.View = this;
            }
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Runs after base.OnLoad, so the presenter is told the view is ready only once the
            // control has finished its own load handling.
            _presenter.OnViewReady();
        }

        private void rasterThumbnailBrowser1_AddFile(object sender, RasterThumbnailBrowserAddFileEventArgs e)
        {
            this.safeTraceD("browser_AddFile", e.FileName);
        }

        private void rasterThumbnailBrowser1_PaintBackground(object sender, PaintEventArgs e)
        {
        }
        /// <summary>
        /// Paints in layers: a translucent black shadow, a gradient card, a text strip at the
        /// card's bottom, then the page image with a black frame. All layers are clipped to the
        /// item rectangle the browser reports, and an empty rectangle draws nothing.
        /// </summary>
        private void rasterThumbnailBrowser1_DrawItem(object sender, RasterImageListDrawItemEventArgs e)
        {
            RasterImageListItem item = e.Item;
            RasterImageList browser = item.ImageList;
            Graphics g = e.Graphics;
            // FindThumbnail returns null for a file the current collection does not list; such an
            // item is drawn with a gray frame.
            IThumbnailItem th = _thumbnailCollection.FindThumbnail(item.FileName);

            Rectangle rc = browser.GetItemRectangle(item);
            if (rc.IsEmpty)
                return;

            // Shadow is inset 3 px on every side. For an item at (0,0,132,172) it spans
            // (3,3)-(129,169), and when selected it moves to start at (6,6) and shrinks by 1 px.
            Rectangle rc2 = Rectangle.FromLTRB(rc.Left + 3, rc.Top + 3, rc.Right - 3, rc.Bottom - 3);
            if (item.Selected)
            {
                rc2.Offset(3, 3);
                rc2.Width--;
                rc2.Height--;
            }
            using (GraphicsPath path = CreateRoundRectanglePath(rc2, 8))
            {
                using (Brush brush = new SolidBrush(System.Drawing.Color.FromArgb(128, 0, 0, 0)))
                {
                    g.FillPath(brush, path);
                }
            }

            // Card is the item rectangle minus 6 px on the right and bottom: (0,0)-(126,166) in
            // the example. Selection shifts it by (3,3), onto the shadow.
            Rectangle rc1 = Rectangle.FromLTRB(rc.Left, rc.Top, rc.Right - 3 - 3, rc.Bottom - 3 - 3);
            if (item.Selected)
                rc1.Offset(3, 3);

            using (GraphicsPath path1 = CreateRoundRectanglePath(rc1, 8))
            {
                // Top color is the item's highlight, or LightGray for a file the collection does
                // not list. Selection lowers each channel by 40, floored at 0, and gives an opaque
                // color, so LightGray (211,211,211) becomes (171,171,171).
                Color orig1 = th != null ? th.HighlightColor : Color.LightGray;
                Color orig2 = Color.LightGray;
                if (item.Selected)
                {
                    orig1 = Color.FromArgb((orig1.R - 40 > 0 ? orig1.R - 40 : 0), (orig1.G - 40 > 0 ? orig1.G - 40 : 0), (orig1.B - 40 > 0 ? orig1.B - 40 : 0));
                    orig2 = Color.FromArgb((orig2.R - 40 > 0 ? orig2.R - 40 : 0), (orig2.G - 40 > 0 ? orig2.G - 40 : 0), (orig2.B - 40 > 0 ? orig2.B - 40 : 0));
                }
                using (Brush brush = new LinearGradientBrush(rc1, orig1, orig2, LinearGradientMode.Vertical))
                {
                    g.FillPath(brush, path1);
                }
            }
            if (browser.ShowItemText)
            {
                FontStyle fontStyle = FontStyle.Regular;
                using (System.Drawing.Font font = new Font(this.rasterThumbnailBrowser1.Font.FontFamily,
                    this.rasterThumbnailBrowser1.Font.Size,
                    fontStyle))
                {
                    // Strip height is the measured height of "WWW" plus 4 px. The card's height is
                    // then reduced by the strip, so the image is centred only in the space above
                    // the text.
                    SizeF sizef = g.MeasureString("WWW", font);
                    int height = (int)(sizef.Height + 4);

                    Rectangle rcText = Rectangle.FromLTRB(rc1.Left, rc1.Bottom - height, rc1.Right, rc1.Bottom);
                    if (!rcText.IsEmpty)
                    {
                        StringFormat format = new StringFormat();
                        format.Alignment = StringAlignment.Center;
                        format.LineAlignment = StringAlignment.Center;
                        // EllipsisPath shortens long text by putting the ellipsis inside it rather
                        // than at the end, and NoWrap keeps it on one line.
                        format.Trimming = StringTrimming.EllipsisPath;
                        format.FormatFlags = StringFormatFlags.NoWrap;
                        g.DrawString(item.Text, font, Brushes.Black, rcText, format);
                        format.Dispose();
                        rc1.Height -= rcText.Height;
                    }
                }
            }
            if (!rc1.IsEmpty)
            {
                // A multi-page image can sit on a different page than this item shows. Its page is
                // switched with events disabled, and the finally block puts the old page back and
                // re-enables events. A value of -1 means no switch was made.
                int oldPage = -1;
                if (item.Image.Page != item.Page)
                {
                    oldPage = item.Image.Page;
                    item.Image.DisableEvents();
                    item.Image.Page = item.Page;
                }
                try
                {
                    // The ItemImageSize box (96x136) is centred in the card; with a 126 px wide
                    // card the left offset is (126-96)/2 = 15. The box is then narrowed to keep
                    // the image's aspect ratio.
                    Size size = browser.ItemImageSize;
                    Rectangle rc3 = new Rectangle(rc1.Left + (rc1.Width - size.Width) / 2,
                        rc1.Top + (rc1.Height - size.Height) / 2,
                        size.Width,
                        size.Height);
                    rc3 = RasterImageList.GetFixedAspectRatioImageRectangle(item.Image.ImageWidth, item.Image.ImageHeight, rc3);
                    RasterPaintProperties props = browser.PaintProperties;
                    // Transparent images are painted with the GDI+ engine; all others use the
                    // browser's configured engine.
                    if (item.Image.Transparent)
                        props.PaintEngine = RasterPaintEngine.GdiPlus;
                    item.Image.Paint(g, rc3, props);
                    // The frame is drawn 1 px outside the painted image so it does not cover image
                    // pixels.
                    rc3.Inflate(1, 1);
                    g.DrawRectangle(Pens.Black, rc3.Left, rc3.Top, rc3.Width - 1, rc3.Height - 1);
                }
                finally
                {
                    if (oldPage != -1)
                    {
                        item.Image.Page = oldPage;
                        item.Image.EnableEvents();
                    }
                }
            }
        }
        /// <summary>
        /// Builds the outline clockwise, starting on the top edge. Each corner is a 90-degree arc
        /// inside a square of side 2*radius, so radius 8 gives 16x16 corner boxes. The first arc
        /// starts at 270 degrees, the top of the top-right corner. The caller owns and disposes the
        /// returned path.
        /// </summary>
        static GraphicsPath CreateRoundRectanglePath(Rectangle rc, float radius)
        {
            GraphicsPath path = new GraphicsPath();
            float rcLeft = (float)rc.Left;
            float rcTop = (float)rc.Top;
            float rcWidth = (float)rc.Width;
            float rcHeight = (float)rc.Height;
            float diameter = radius * 2;
            path.AddLine(rcLeft + radius, rcTop, rcLeft + rcWidth - diameter, rcTop);
            path.AddArc(rcLeft + rcWidth - diameter, rcTop, diameter, diameter, 270, 90);
            path.AddLine(rcLeft + rcWidth, rcTop + radius, rcLeft + rcWidth, rcTop + rcHeight - diameter);
            path.AddArc(rcLeft + rcWidth - diameter, rcTop + rcHeight - diameter, diameter, diameter, 0, 90);
            path.AddLine(rcLeft + rcWidth - diameter, rcTop + rcHeight, rcLeft + radius, rcTop + rcHeight);

            path.AddArc(rcLeft, rcTop + rcHeight - diameter, diameter, diameter, 90, 90);
            path.AddLine(rcLeft, rcTop + rcHeight - diameter, rcLeft, rcTop + radius);
            path.AddArc(rcLeft, rcTop, diameter, diameter, 180, 90);
            path.CloseFigure();
            return path;
        }

        private void rasterThumbnailBrowser1_LoadThumbnail(object sender, RasterThumbnailBrowserLoadThumbnailEventArgs e)
        {
            // Copy used only for the trace text below.
            MyState state = _state.Clone();
            this.safeTraceD("browser_LoadThumbnail", "thread=" + System.Threading.Thread.CurrentThread.ManagedThreadId + " _loading=" + state.Loading + ( state.NextThumbnailCollection == null ? "" : " new coll pending") );

            // Browser items and collection entries are matched by position, so the title and
            // preselection come from the entry at the same index. Both counts are checked before
            // either list is indexed.
            if (e.Index < _thumbnailCollection.Count && e.Index < rasterThumbnailBrowser1.Items.Count)
            {
                IThumbnailItem item = _thumbnailCollection[e.Index];                    
                RasterImageListItem item2 = rasterThumbnailBrowser1.Items[e.Index];
                item2.Text = item.Title;
                if (item.Selected)
                    item2.Selected = true;
            }
            else
            {
                this.safeTrace("browser_LoadThumbnail", "unexpected condition e.Index=" + e.Index + " _thumbnailCollection.Count=" + _thumbnailCollection.Count + 
                                                        " rasterThumbnailBrowser1.Items.Count=" + rasterThumbnailBrowser1.Items.Count);
                // An out-of-range index with no hosting form cancels this load outright.
                if (this.ParentForm == null)
                {
                    safeTrace("browser_LoadThumbnail", "ParentForm == null, cancel all");                    
                    e.Cancel = true;
                    return;
                }
            }

            bool lockTaken = false;
            try
            {
                // The ref overload sets lockTaken only when the lock is actually acquired, so Exit
                // in finally never runs without a matching Enter.
                System.Threading.Monitor.Enter(_state, ref lockTaken);
                // A parked collection means the current load is obsolete. Cancelling it and
                // setting Canceled makes the next finish only reset the flag instead of starting
                // the parked collection.
                if (_state.NextThumbnailCollection != null)
                {
                    safeTraceD("browser_LoadThumbnail", "cancel visualizing");
                    e.Cancel = true;
                    _state.Canceled = true;
                }
            }
            finally
            {
                if (lockTaken)
                {
                    System.Threading.Monitor.Exit(_state);
                }
            }
        }

        private void rasterThumbnailBrowser1_FinishedLoadingThumbnails(object sender, EventArgs e)
        {
            MyState state = _state.Clone();                
            this.safeTraceD("browser_FinishedLoadingThumbnails", "thread=" + System.Threading.Thread.CurrentThread.ManagedThreadId + " _loading=" + state.Loading + ( state.NextThumbnailCollection == null ? "" : " new coll pending") );
                 

            // The event can arrive off the UI thread. Invoke waits until the state handling, which
            // may call showCollection on the control, has run on the UI thread.
            if (this.InvokeRequired)
            {
                this.safeTrace("browser_FinishedLoadingThumbnails", "InvokeRequired");
                this.Invoke(new VoidDelegate(internalFinishedLoadingThumbnails));
            }
            else
                internalFinishedLoadingThumbnails();
        }
        /// <summary>
        /// A finish with nothing pending ends loading by clearing Loading. A finish right after a
        /// cancel clears Canceled and keeps the collection parked. Any other finish with a
        /// collection pending starts that collection, and Loading stays true because showCollection
        /// sets it again.
        /// </summary>
        void internalFinishedLoadingThumbnails()
        {
            bool lockTaken = false;
            try
            {
                System.Threading.Monitor.Enter(_state, ref lockTaken);
                if (_state.NextThumbnailCollection != null)
                {
                    if (_state.Canceled)
                    {
                        this.safeTraceD("internalFinishedLoadingThumbnails", "first call after cancel, ignore");
                        this.safeTraceD("internalFinishedLoadingThumbnails", "rasterThumbnailBrowser1.IsLoadingThumbnails=" + rasterThumbnailBrowser1.IsLoadingThumbnails );                
                        _state.Canceled = false;                                    
                    }
                    else
                    {
                        this.safeTraceD("internalFinishedLoadingThumbnails", "try to show pending collection");
                        this.safeTraceD("internalFinishedLoadingThumbnails", "rasterThumbnailBrowser1.IsLoadingThumbnails=" + rasterThumbnailBrowser1.IsLoadingThumbnails );                
                        IThumbnailCollection tt = _state.NextThumbnailCollection;
                        // Cleared before the new load starts; LoadThumbnail cancels whenever this
                        // is non-null, so leaving it set would cancel the collection just started.
                        _state.NextThumbnailCollection = null;
                        showCollection(tt);
                    }
                }
                else
                {
                    this.safeTraceD("internalFinishedLoadingThumbnails", "no pending collection");
                    _state.Loading = false;
                }
            }
            finally
            {
                if (lockTaken)
                    System.Threading.Monitor.Exit(_state);
            }
        }
        #region public members
        /// <summary>
        /// Matches internalShowThumbnailCollection's signature so Invoke can return its bool to a
        /// caller on another thread.
        /// </summary>
        delegate bool ShowThumbnailCollectionDelegate(IThumbnailCollection thumbnailCollection);
        void startTimer()
        {
            safeTrace("startTimer", "timer.Enabled=" + timer1.Enabled);
            if (!timer1.Enabled)
            {
                timer1.Enabled = true;
                timer1.Start();
            }
        }

		#endregion

        // allow for changing the thumbnail-browser layout orientation
        void IMultiPageView.SetScrollStyle(MultiPageViewScrollStyle scrollStyle)
        {

            // Values other than Horizontal and Vertical leave the current scroll style unchanged.
            switch ( scrollStyle )
            {
                case MultiPageViewScrollStyle.Horizontal:
                    rasterThumbnailBrowser1.ScrollStyle = RasterImageListScrollStyle.Horizontal;
                    break;
                case MultiPageViewScrollStyle.Vertical:
                    rasterThumbnailBrowser1.ScrollStyle = RasterImageListScrollStyle.Vertical;
                    break;
            }
        }
        void IMultiPageView.SelectPage(int pageIndex)
        {
            if (this.InvokeRequired)
            {
                // BeginInvoke does not wait, so the selection is applied after this call returns.
                this.BeginInvoke(new VoidDelegateWithInt(innerSelectPage), new object[] { pageIndex });
                return;
            }
            this.innerSelectPage(pageIndex);
        }
        /// <summary>
        /// Each entry is selected only if its PageIndex equals pageIndex, and every other entry is
        /// deselected. The browser item at position PageIndex mirrors that flag, so browser order
        /// is assumed to follow page index. Out-of-range indexes are only logged.
        /// </summary>
        void innerSelectPage(int pageIndex)
        {
            if (_thumbnailCollection == null)
                return;            

            using (IEnumerator<IThumbnailItem> e = _thumbnailCollection.GetEnumerator())
            {
                while (e.MoveNext())
                {
                    IThumbnailItem item = e.Current;
                    item.Selected = (item.PageIndex == pageIndex);
                    if (item.PageIndex < rasterThumbnailBrowser1.Items.Count)
                        rasterThumbnailBrowser1.Items[item.PageIndex].Selected = item.Selected;
                    else
                        _t.trace("innerSelectPage", "unexpected page index {0}, browser.Items.Count={1}", item.PageIndex, rasterThumbnailBrowser1.Items.Count);

                }
            }
            if ( pageIndex < rasterThumbnailBrowser1.Items.Count)
                rasterThumbnailBrowser1.EnsureVisible(pageIndex);
            // Repaint so DrawItem redraws the selected and unselected card colors.
            rasterThumbnailBrowser1.Invalidate();
        }
        void IMultiPageView.TestEnableExceptions()
        {
            _presenter.TestEnableExceptions();
        }
        bool IMultiPageView.ShowThumbnailCollection(IThumbnailCollection thumbnailCollection)
        {
            if (this.InvokeRequired)
            {
                this.safeTrace("IMultiPageView.ShowThumbnailCollection", "InvokeRequired");
                // Invoke blocks until the UI thread has run the call, so the caller gets the real
                // result.
                return (bool)this.Invoke(new ShowThumbnailCollectionDelegate(internalShowThumbnailCollection), new object[] { thumbnailCollection });
            }
            else
                return internalShowThumbnailCollection(thumbnailCollection);
        }
        /// <summary>
        /// While a load is running, the collection is only parked and true is returned at once. A
        /// second request before the first is taken replaces it, with a warning. Otherwise the
        /// collection is shown right away. Monitor locks are re-entrant, so holding the lock here
        /// while showCollection runs on the same thread is allowed. Any exception is passed to the
        /// presenter and the result is false.
        /// </summary>
        private bool internalShowThumbnailCollection(IThumbnailCollection thumbnailCollection)
        {
            try
            {
                MyState state = _state.Clone();
                this.safeTraceD("internalShowThumbnailCollection", "thread=" + System.Threading.Thread.CurrentThread.ManagedThreadId + " _loading=" + state.Loading + ( state.NextThumbnailCollection == null ? "" : " new coll pending") );

                bool lockTaken = false;
                try
                {
                    System.Threading.Monitor.Enter(_state, ref lockTaken);
                    if (_state.Loading)
                    {
                        if ( _state.NextThumbnailCollection != null )
                            _t.trace("internalShowThumbnailCollection", System.Diagnostics.TraceEventType.Warning, "unexpected _state.Loading=true && _state.NextThumbnailCollection != null");

                        _t.trace("internalShowThumbnailCollection", "set pending coll &  signal to cancel current visualizing");
                        _state.NextThumbnailCollection = thumbnailCollection;                    
                        return true;
                    }
                    else
                    {
                        return this.showCollection(thumbnailCollection);
                    }
                }
                finally
                {
                    if (lockTaken)
                        System.Threading.Monitor.Exit(_state);
                }
            }
            catch (Exception exc)
            {
                _presenter.ShowException( "internalShowThumbnailCollection", exc );
                return false;
            }
        }

        /// <summary>
        /// The collection is stored before the browser is cleared and reloaded, so handlers fired
        /// during loading look up the new entries. Every "*.tif" file in the collection's thumbnail
        /// directory becomes an item. Loading is set only after LoadThumbnails returns normally,
        /// and any exception resets it and returns false.
        /// </summary>
        private bool showCollection(IThumbnailCollection thumbnailCollection)
        {
            try
            {
                this.safeTraceD("showCollection", thumbnailCollection.Count + " items");
                _thumbnailCollection = thumbnailCollection;
                rasterThumbnailBrowser1.Items.Clear();
                // ResetViewToEmpty hides the browser, so showing a collection makes it visible
                // again.
                if (!rasterThumbnailBrowser1.Visible)
                    rasterThumbnailBrowser1.Visible = true;
                rasterThumbnailBrowser1.LoadThumbnails(thumbnailCollection.GetThumbnailDirectory(), "*.tif", RasterThumbnailBrowserLoadFlags.None);
                _state.Loading = true;
                this.safeTraceD("showCollection", "done");
            }
            catch (InvalidOperationException exc)
            {
                _presenter.ShowException("showCollection", exc);
                _state.Loading = false;
                return false;
            }
            catch (Exception exc)
            {
                _state.Loading = false;
                _presenter.ShowException("showCollection", exc);
                return false;
            }
            return true;
        }

        #region refresh without flicker
        void IMultiPageView.Refresh()
        {
            // Queued with BeginInvoke, so the repaint happens after this call returns.
            if (this.InvokeRequired)
                this.BeginInvoke(new VoidDelegate(internRefresh));
            else
                internRefresh();
        }
        private void internRefresh()
        {
            rasterThumbnailBrowser1.Refresh();
        }
        #endregion

        #region reset view to empty without flicker
        void IMultiPageView.ResetViewToEmpty()
        {
            if (this.InvokeRequired)
                this.BeginInvoke(new VoidDelegate(internResetViewToEmpty));
            else
                internResetViewToEmpty();
        }
        private void internResetViewToEmpty()
        {
            // Only hides the browser; its items and the current collection are kept until the next
            // showCollection.
            rasterThumbnailBrowser1.Visible = false;
        }
        #endregion
        delegate void VoidDelegate();
        delegate void VoidDelegateWithInt(int i);

        private void rasterThumbnailBrowser1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only a single selected item is passed on. It is mapped back to its entry by file
            // name, and files the collection does not list are ignored.
            if (rasterThumbnailBrowser1.SelectedItems.Count == 1)
            {
                this.safeTrace("browser_SelectedIndexChanged", "item=" + rasterThumbnailBrowser1.SelectedItems[0].FileName);
                IThumbnailItem item = _thumbnailCollection.FindThumbnail(rasterThumbnailBrowser1.SelectedItems[0].FileName);
                if (item != null)                
                    _presenter.OnThumbnailSelected(item);
            }
        }
        private void rasterThumbnailBrowser1_MouseMove(object sender, MouseEventArgs e)
        {
            RasterImageListItem item = rasterThumbnailBrowser1.HitTest(e.X, e.Y);
            if (item != null)
            {
                IThumbnailItem th = _thumbnailCollection.FindThumbnail(item.FileName);
                if (th != null)
                {
                    // The tooltip is set only when its text changes, so moving within one item
                    // does not set it again. Leaving every item hides it.
                    if (toolTip1.GetToolTip(rasterThumbnailBrowser1) != th.Tooltip)
                        toolTip1.SetToolTip(rasterThumbnailBrowser1, th.Tooltip);
                }
            }
            else
                toolTip1.Hide(rasterThumbnailBrowser1);
        }

        private void timer1_Tick(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The components container disposes the timer and tooltip. The browser is a child
            // control and is disposed by base.Dispose.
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MultiPageView));
            this.rasterThumbnailBrowser1 = new Leadtools.WinForms.RasterThumbnailBrowser();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.SuspendLayout();
            // 
            // rasterThumbnailBrowser1
            // 
            this.rasterThumbnailBrowser1.AutoDeselectItems = true;
            this.rasterThumbnailBrowser1.AutoDisposeImages = true;
            this.rasterThumbnailBrowser1.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.rasterThumbnailBrowser1.Codecs = null;
            this.rasterThumbnailBrowser1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rasterThumbnailBrowser1.DoubleBuffer = true;
            this.rasterThumbnailBrowser1.EnableKeyboard = true;
            this.rasterThumbnailBrowser1.EnableRubberBandSelection = true;
            this.rasterThumbnailBrowser1.ErrorThumbnail = ((Leadtools.RasterImage)(resources.GetObject("rasterThumbnailBrowser1.ErrorThumbnail")));
            this.rasterThumbnailBrowser1.ItemBackColor = System.Drawing.SystemColors.Control;
            this.rasterThumbnailBrowser1.ItemBorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.rasterThumbnailBrowser1.ItemForeColor = System.Drawing.SystemColors.ControlText;
            this.rasterThumbnailBrowser1.ItemImageBorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.rasterThumbnailBrowser1.ItemImageSize = new System.Drawing.Size(96, 136);
            this.rasterThumbnailBrowser1.ItemSelectedBackColor = System.Drawing.SystemColors.Highlight;
            this.rasterThumbnailBrowser1.ItemSelectedForeColor = System.Drawing.SystemColors.HighlightText;
            this.rasterThumbnailBrowser1.ItemSize = new System.Drawing.Size(132, 172);
            this.rasterThumbnailBrowser1.ItemSpacingSize = new System.Drawing.Size(5, 5);
            this.rasterThumbnailBrowser1.LoadingThumbnail = ((Leadtools.RasterImage)(resources.GetObject("rasterThumbnailBrowser1.LoadingThumbnail")));
            this.rasterThumbnailBrowser1.Location = new System.Drawing.Point(0, 0);
            this.rasterThumbnailBrowser1.Name = "rasterThumbnailBrowser1";
            this.rasterThumbnailBrowser1.ScrollStyle = Leadtools.WinForms.RasterImageListScrollStyle.Vertical;
            this.rasterThumbnailBrowser1.SelectionMode = Leadtools.WinForms.RasterImageListSelectionMode.Single;
            this.rasterThumbnailBrowser1.SelectUserImage = null;
            this.rasterThumbnailBrowser1.ShowItemText = true;
            this.rasterThumbnailBrowser1.Size = new System.Drawing.Size(283, 316);
            this.rasterThumbnailBrowser1.Sorting = System.Windows.Forms.SortOrder.None;
            this.rasterThumbnailBrowser1.TabIndex = 0;
            this.rasterThumbnailBrowser1.ThumbnailSizeFlags = Leadtools.RasterSizeFlags.Resample;
            this.rasterThumbnailBrowser1.TopIndex = 0;
            this.rasterThumbnailBrowser1.ViewStyle = Leadtools.WinForms.RasterImageListViewStyle.Explorer;
            this.rasterThumbnailBrowser1.DrawItem += new System.EventHandler<Leadtools.WinForms.RasterImageListDrawItemEventArgs>(this.rasterThumbnailBrowser1_DrawItem);
            this.rasterThumbnailBrowser1.PaintBackground += new System.Windows.Forms.PaintEventHandler(this.rasterThumbnailBrowser1_PaintBackground);
            this.rasterThumbnailBrowser1.LoadThumbnail += new System.EventHandler<Leadtools.WinForms.RasterThumbnailBrowserLoadThumbnailEventArgs>(this.rasterThumbnailBrowser1_LoadThumbnail);
            this.rasterThumbnailBrowser1.SelectedIndexChanged += new System.EventHandler(this.rasterThumbnailBrowser1_SelectedIndexChanged);
            this.rasterThumbnailBrowser1.AddFile += new System.EventHandler<Leadtools.WinForms.RasterThumbnailBrowserAddFileEventArgs>(this.rasterThumbnailBrowser1_AddFile);
            this.rasterThumbnailBrowser1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.rasterThumbnailBrowser1_MouseMove);
            this.rasterThumbnailBrowser1.FinishedLoadingThumbnails += new System.EventHandler(this.rasterThumbnailBrowser1_FinishedLoadingThumbnails);
            // 
            // timer1
            // 
            this.timer1.Interval = 10;
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // toolTip1
            // 
            this.toolTip1.IsBalloon = true;
            this.toolTip1.ShowAlways = true;
            this.toolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            // 
            // MultiPageView
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.rasterThumbnailBrowser1);
            this.Name = "MultiPageView";
            this.Size = new System.Drawing.Size(283, 316);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
