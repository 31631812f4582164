/*
 * Shows a tree of Items as a scrolling grid that only builds controls for the rows in view. Group
 * items appear as full-width 35-pixel header bands, and Child and Scan items appear as cells in a
 * Rows×Columns grid. Update gives every item its Top/Left/Right/Bottom in content coordinates and
 * sizes the scroll bar. Render then picks the items in the visible band, reuses or creates
 * ListItem controls for them, queues missing thumbnails to Generator and frees thumbnails of items
 * that left the view. Selection lives in NodeSelection, and _from/_last anchor range selection
 * from clicks, ItemHelper events and arrow keys. Drag and drop carries the selection in a
 * WeakReference and reorders nodes around the drop target.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;
using ImageControl = System.Windows.Controls.Image;
using IPSxCore;
using IPSxControls;
using Next;
using Timer = System.Timers.Timer;

namespace IPSxDesigner
{
    /// <summary>
    /// Interaction logic for ListView.xaml
    /// </summary>
    [SuppressMessage("ReSharper", "UnusedMember.Global")]
    public partial class ListView : INotifyPropertyChanged
    {
        #region Properties

        /// <summary>
        /// Checked in OnMouseMove together with IsEnabled before a drag may start; the constructor
        /// sets it to true.
        /// </summary>
        public bool AllowDrag { get; set; }
        private ImageSource _iconSmart;
        /// <summary>
        /// Raises PropertyChanged so bindings against this control (it is its own DataContext)
        /// refresh. The constructor writes the backing field directly, so that first value sends no
        /// notification.
        /// </summary>
        public ImageSource IconSmart
        {
            get => _iconSmart;
            set
            {
                _iconSmart = value;
                OnPropertyChanged("IconSmart");
            }
        }
        /// <summary>
        /// The grid size that Update divides the canvas by, so both must stay positive. Zoom only
        /// accepts positive values, and the number keys set fixed grids of 1×1, 1×2, 2×2 or 2×4.
        /// </summary>
        public int Rows { get; private set; }
        public int Columns { get; private set; }

        #endregion

        #region Helpers

        /// <summary>
        /// Cell size in pixels, computed by Update as canvas width / Columns and height / Rows;
        /// Render passes it on to Generator.
        /// </summary>
        private double _width;
        private double _height;
        private Item _root;

        /// <summary>
        /// Setting the same instance returns early and skips relayout. Otherwise the old root is
        /// unhooked, and the new root is detached before it is attached, so its handler ends up
        /// subscribed once even if it was already hooked. Update then lays out the new tree.
        /// </summary>
        [SuppressMessage("ReSharper", "AccessToStaticMemberViaDerivedType")]
        [SuppressMessage("ReSharper", "AccessToStaticMemberViaDerivedType")]
        public Item Root
        {
            get { return _root; }
            set
            {
                if (_root == value)
                    return;

                ItemHelper.Detach(_root, OnPropertyChanged);
                _root = value;
                ItemHelper.Detach(_root, OnPropertyChanged);
                ItemHelper.Attach(_root, OnPropertyChanged);

                Update();
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Generator is started first. DataContext is set before InitializeComponent so the XAML
        /// bindings resolve against this control's own properties.
        /// </summary>
        public ListView()
        {
            Generator.Start(ThreadPriority.Highest);
            Rows = 2;
            Columns = 2;

            DataContext = this;
            InitializeComponent();

            MouseMove += OnMouseMove;
            MouseLeftButtonUp += OnMouseLeftButtonUp;
            MouseLeftButtonDown += OnMouseLeftButtonDown;
            ctlScroll.Scroll += OnScroll;
            PreviewMouseDown += OnPreviewMouseDown;
            PreviewMouseWheel += OnPreviewMouseWheel;
            SizeChanged += OnSizeChanged;
            Loaded += OnLoaded;

            AllowDrop = true;
            AllowDrag = true;
            // These ItemHelper events are static, so every ListView receives them; the popup and
            // selection handlers filter on the sender type.
            ItemHelper.UpdateLayout += OnUpdateLayout;
            ItemHelper.ShowPopup += OnShowPopup;
            ItemHelper.HidePopup += OnHidePopup;
            ItemHelper.SelectionChanged += OnSelectionChanged;
            // Swaps the logo image when SystemVariables match particular values; if the resource
            // is missing, the default logo stays.
            if (SystemVariables.Safenet == "IPS_10X_MFiles")
            {
                var logo = Application.Current.FindResource("MFilesLogo") as ImageSource;
                if (logo != null)
                    Logo.Source = logo;
            }
            if (SystemVariables.AssemblyName == "xFlowCapture" || SystemVariables.AssemblyName == "VIPScan")
            {
                var logo = Application.Current.FindResource("CustomLogo") as ImageSource;
                if (logo != null)
                    Logo.Source = logo;
            }
            // Picks one of two scanner images by AssemblyName; TryFindResource returns null rather
            // than throwing when a key is absent.
            _iconSmart = SystemVariables.AssemblyName == "IRISmart File"
                ? (Application.Current.TryFindResource("MetroScannerSmartImage") as ImageSource)
                : (Application.Current.TryFindResource("MetroScanImage") as ImageSource);
        }

        /// <summary>
        /// Blocks input while the progress window is visible, while scanning or exporting, and also
        /// when GlobalContext.Instance is null. Mouse, key and drag handlers all consult it.
        /// </summary>
        private static bool IsEnabled()
        {
            if (IdrsProgressWindow.Instance != null && IdrsProgressWindow.Instance.IsVisible)
                return false;
            return GlobalContext.Instance != null && !GlobalContext.Instance.IsScanning && !GlobalContext.Instance.IsExporting;
        }
        #endregion

        /// <summary>
        /// Hover tooltip state shared by the timer thread and the UI thread; every access goes
        /// through lock(this).
        /// </summary>
        private Timer _timer;
        private Item _item;
        /// <summary>
        /// System.Timers.Timer raises Elapsed on a pool thread, so the call first re-posts itself
        /// to the dispatcher. The timer is disabled on entry so it fires once per hover. If
        /// OnHidePopup already ran, _item is null and nothing opens. A Child item is shown through
        /// its GetBestImage result rather than itself.
        /// </summary>
        private void OnTimer()
        {
            if (!Dispatcher.CheckAccess())
            {
                Dispatcher.BeginInvoke(new Action(OnTimer));
                return;
            }
            lock (this)
            {
                try
                {
                    _timer.Enabled = false;
                    if (_item == null)
                        return;
                    ctlToolTip.Item = _item.Type == ItemType.Child ? _item.GetBestImage() : _item;
                    ctlPopup.IsOpen = true;
                }
                catch (Exception ex)
                {
                    Log.TraceException(ex);
                }
            }
        }
        private void OnTimer(object sender, System.Timers.ElapsedEventArgs e)
        {
            OnTimer();
        }

        /// <summary>
        /// Only ListItem senders count. The timer is created lazily with this control's tooltip
        /// initial show delay as its interval. Each call replaces the pending item and enables the
        /// timer.
        /// </summary>
        public void OnShowPopup(object sender, ItemEventArgs e)
        {
            if (!(sender is ListItem))
                return;

            lock (this)
            {
                if (_timer == null)
                {
                    _timer = new Timer(ToolTipService.GetInitialShowDelay(this));
                    _timer.Elapsed += OnTimer;
                }
                _item = e.Item;
                _timer.Enabled = true;
            }
        }

        /// <summary>
        /// Clearing _item under the lock means a timer callback that is already queued finds
        /// nothing to show.
        /// </summary>
        public void OnHidePopup(object sender, ItemEventArgs e)
        {
            if (!(sender is ListItem))
                return;

            lock (this)
            {
                _item = null;
                _timer.Enabled = false;
                ctlPopup.IsOpen = false;
                ctlToolTip.Item = null;
            }
        }

        /// <summary>
        /// Any layout request raised through ItemHelper triggers a full relayout.
        /// </summary>
        public void OnUpdateLayout(object sender, ItemEventArgs e)
        {
            Update();
        }

        /// <summary>
        /// Keys are taken from the whole window, because keyboard events may not arrive at this
        /// control directly; OnKeyDown then filters to when this control holds focus.
        /// </summary>
        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            Window window = Window.GetWindow(this);
            if (window != null)
                window.KeyDown += OnKeyDown;
        }

        /// <summary>
        /// Walks GotoColumn steps in the delta direction until it reaches an item whose Left and
        /// Right match the start within 1 pixel, which is the same column in a neighbouring row.
        /// For example, with 2 columns and the start at Left 0, moving down skips the sibling at
        /// Left = _width and returns the next item at Left 0. Returns null when GotoColumn runs
        /// out.
        /// </summary>
        private static Item GotoRow(Item item, int delta)
        {
            Item next = item;
            while ((next = GotoColumn(next, delta)) != null)
                if (Math.Abs(next.Left - item.Left) < 1 && Math.Abs(next.Right - item.Right) < 1)
                    return next;
            return null;
        }

        /// <summary>
        /// Only deltas of ±1 are accepted. It steps to the adjacent sibling by node index. At
        /// either end it recurses to the parent's neighbour and enters it at the first child
        /// (forward) or the last child (backward). For example, Right from the last page of group A
        /// becomes GotoColumn(A, +1) = group B, which yields B's first child. An empty neighbour
        /// group returns null instead of skipping further.
        /// </summary>
        private static Item GotoColumn(Item item, int delta)
        {
            if (item.Parent == null || Math.Abs(delta) != 1)
                return null;

            int index = item.Parent.Children.IndexOf(item.Node) + delta;
            if (index > -1 && index < item.Parent.Children.Count)
                return item.Parent.Children[index].Item;
            item = GotoColumn(item.Parent.Item, delta);
            if (item == null || item.Node.Children.Count < 1)
                return null;
            if (delta > 0)
                return item.Node.Children[0].Item;
            return item.Node.Children[item.Node.Children.Count - 1].Item;
        }

        private enum Direction
        {
            Up,
            Down,
            Left,
            Right
        }

        /// <summary>
        /// Adds (+1) or removes (−1) one row or column, picking whichever keeps cells closest to
        /// square by comparing |cell width − cell height|. For a canvas of 800×400 at 2×2, adding a
        /// row gives |400−133| = 267 and adding a column gives |267−200| = 67, so Columns becomes
        /// 3. The resulting cell size is min(200, 267) = 200. The change is dropped when a count
        /// would reach zero or the cell would be 100 pixels or less.
        /// </summary>
        public void Zoom(int delta)
        {
            int rows = Rows;
            int columns = Columns;

            double widthRows = Math.Abs(ctlCanvas.ActualWidth / columns - ctlCanvas.ActualHeight / (rows + delta));
            double widthCols = Math.Abs(ctlCanvas.ActualWidth / (columns + delta) - ctlCanvas.ActualHeight / rows);

            if (widthRows < widthCols)
                rows += delta;
            else
                columns += delta;

            double width = Math.Min(ctlCanvas.ActualHeight / rows, ctlCanvas.ActualWidth / columns);
            if (rows <= 0 || columns <= 0 || width <= 100)
                return;
            Rows = rows;
            Columns = columns;
            Update();
        }

        /// <summary>
        /// Sets the grid without Zoom's range checks, then relays out.
        /// </summary>
        public void Update(int rows, int columns)
        {
            Rows = rows;
            Columns = columns;
            Update();
        }
        
        /// <summary>
        /// Layout must run on the UI thread, and Invoke makes callers on other threads wait until
        /// it finishes.
        /// </summary>
        public void Update()
        {
            if (!Dispatcher.CheckAccess())
            {
                Dispatcher.Invoke(new Action(Update));
                return;
            }

            // Log.Start/Stop time the pass. Stop still runs after an exception because the catch
            // swallows and logs it.
            IPSxCore.Timer timer = Log.Start("UpdateList");
            try
            {
                _width = ctlCanvas.ActualWidth / Columns;
                _height = ctlCanvas.ActualHeight / Rows;

                double y = 0;
                int column = 0;
                // Top-level children are laid out in order. column and y carry the running grid
                // position across groups.
                if (Root?.Node.Children != null)
                    foreach (Node node in Root.Node.Children)
                        Update(node.Item, ref column, ref y);

                // Keeps the relative scroll position. For example, Value 500 of Maximum 1000 is
                // 0.5, and if the new content yields Maximum 3000, Value becomes 1500.
                double value = ctlScroll.Maximum > 0 ? ctlScroll.Value / ctlScroll.Maximum : 0;
                ctlScroll.Minimum = 0;
                // A partly filled last row still takes a full cell height. Maximum is the content
                // height minus one viewport.
                if (column > 0)
                    y += _height;
                y -= ctlCanvas.ActualHeight;
                ctlScroll.Maximum = y;
                ctlScroll.SmallChange = _height / 2;
                ctlScroll.LargeChange = ctlCanvas.ActualHeight;
                ctlScroll.Value = ctlScroll.Maximum * value;
                ctlScroll.ViewportSize = ctlCanvas.ActualHeight;

                Render();
            }
            catch (Exception ex)
            {
                Log.TraceException(ex);
            }
            Log.Stop(timer);
        }

        /// <summary>
        /// Each visited item is re-hooked; detaching first keeps a single subscription while also
        /// catching newly added items. Child and Scan items fill cells left to right and wrap to a
        /// new row after Columns. Any other type closes the partial row, takes a full-width
        /// 35-pixel band, and lays out its children only if expanded. For example, with Columns=2,
        /// _width 200 and _height 150, a header at y=0 spans 0–35, and its pages land at (0,35),
        /// (200,35) and (0,185).
        /// </summary>
        private void Update(Item item, ref int column, ref double y)
        {
            ItemHelper.Detach(item, OnPropertyChanged);
            ItemHelper.Attach(item, OnPropertyChanged);
            if (item.Type == ItemType.Child || item.Type == ItemType.Scan)
            {
                item.Top = y;
                item.Left = column * _width;
                item.Right = item.Left + _width;
                item.Bottom = item.Top + _height;

                if (column < Columns - 1)
                    column++;
                else
                {
                    y += _height;
                    column = 0;
                }
            }
            else
            {
                if (column > 0)
                    y += _height;
                column = 0;

                item.Top = y;
                item.Left = 0;
                item.Right = ctlCanvas.ActualWidth;
                item.Bottom = item.Top + 35;
                y += 35;

                if (!item.IsExpanded || item.Node.Children == null || item.Type == ItemType.Child)
                    return;
                for (int i = 0; i < item.Node.Children.Count; i++)
                    Update(item.Node.Children[i].Item, ref column, ref y);
            }
        }

        /// <summary>
        /// Collects, in depth-first display order, the items whose Compare against the band
        /// top..bottom returns 0. It descends only through expanded non-Child items, matching the
        /// layout walk.
        /// </summary>
        private static void GetRange(Item item,
                                     double top,
                                     double bottom,
                                     ref List<Item> range)
        {
            if (item.Compare(top, bottom) == 0)
                range.Add(item);

            if (!item.IsExpanded || item.Node.Children == null || item.Type == ItemType.Child)
                return;

            for (int i = 0; i < item.Node.Children.Count; i++)
                GetRange(item.Node.Children[i].Item, top, bottom, ref range);
        }

        /// <summary>
        /// Thumbnails of shown items are freed, then Render pushes any Child item whose Thumbnail
        /// is null back to Generator.
        /// </summary>
        public void Refresh()
        {
            foreach (ListItem listitem in ctlCanvas.Children.OfType<ListItem>())
                listitem.Item.FreeThumbnail();
            Render();
        }

        /// <summary>
        /// The items that were visible at the previous Render. Those no longer visible at the next
        /// Render get their thumbnails freed.
        /// </summary>
        private List<Item> _garbage;
        /// <summary>
        /// The visible band runs from the scroll value to the value plus canvas height. Controls
        /// whose item left the band become recyclable. Each visible item keeps its existing
        /// control, takes a recycled one, or gets a new one. Positions subtract top so content
        /// coordinates map onto the scrolled canvas.
        /// </summary>
        private void Render()
        {
            if (_garbage == null)
                _garbage = new List<Item>();

            double top = ctlScroll.Value;
            double bottom = ctlScroll.Value + ctlCanvas.ActualHeight;
            List<Item> range = new List<Item>();
            if (Root?.Node.Children != null)
                for (int i = 0; i < Root.Node.Children.Count; i++)
                    GetRange(Root.Node.Children[i].Item, top, bottom, ref range);
            // Compared by reference, since the same Item instance is both the range entry and the
            // control's Item.
            List<ListItem> garbage = ctlCanvas.Children
                .OfType<ListItem>()
                .Where(e => !range.Any(item => ReferenceEquals(item, e.Item)))
                .ToList();

            // Generator may hold two screens of cells; a 2×2 grid allows 8.
            Generator.Max = Rows * Columns * 2;
            Generator.Width = _width;
            Generator.Height = _height;
            foreach (Item item in range)
            {
                if (_garbage.Contains(item))
                    _garbage.Remove(item);
                ListItem listitem = ctlCanvas.Children.OfType<ListItem>().FirstOrDefault(e => ReferenceEquals(e.Item, item));
                if (listitem == null)
                {
                    if (garbage.Count > 0)
                    {
                        listitem = garbage[0];
                        garbage.RemoveAt(0);
                    }
                    else
                    {
                        listitem = new ListItem();
                        ctlCanvas.Children.Add(listitem);
                    }
                }
                listitem.Set(item);
                Canvas.SetTop(listitem, -top + item.Top);
                Canvas.SetLeft(listitem, item.Left);
                Canvas.SetRight(listitem, item.Right);
                Canvas.SetBottom(listitem, -top + item.Bottom);
                // Only Child items carry thumbnails. A missing one is queued; an existing one is
                // re-rendered when thumbnail rendering is switched on.
                if (item.Node.Type == ItemType.Child)
                {
                    if (item.Thumbnail == null)
                        Generator.Push(item, false);
                    else if (SystemVariables.ThumbnailsRendering)
                        listitem.ForceRender();
                }
            }
            // Whatever remains in _garbage was visible last time but not now, so those thumbnails
            // are released.
            while (_garbage.Count > 0)
            {
                _garbage[0].FreeThumbnail();
                _garbage.RemoveAt(0);
            }
            // Records the current visible set for the next Render's comparison.
            foreach (Item item in range.Where(item => !_garbage.Contains(item)))
                _garbage.Add(item);
            // Recycled controls that went unused are freed and removed, so the canvas holds only
            // controls for visible items.
            while (garbage.Count > 0)
            {
                ListItem listitem = garbage[0];
                garbage.RemoveAt(0);
                listitem.Free();
                ctlCanvas.Children.Remove(listitem);
            }

            // With an empty tree, the logo and scan button show and the selection anchors reset,
            // so keyboard navigation cannot start from items that are gone.
            bool visible = Root?.Node.Children == null || Root.Node.Children.Count < 1;
            if (visible)
            {
                _from = null;
                _last = null;
                _inRange = null;
            }
            Helper.SetVisibility(visible, Logo, ScanButton);
        }

        /// <summary>
        /// The check window is only one cell high, from Value to Value + _height. An item is
        /// scrolled to the top whenever its Top falls outside that window. For example, with Value
        /// 0 and _height 150, an item at Top 300 is scrolled to even if a 600-pixel canvas already
        /// shows it.
        /// </summary>
        public void BringIntoView(Item item)
        {
            double top = ctlScroll.Value;
            double bottom = top + _height;
            double value = item.Top;
            if (value < top || value > bottom)
            {
                ctlScroll.Value = value;
                Render();
            }
        }
        
        /// <summary>
        /// Selects only Child items reachable through expanded nodes and accumulates them with
        /// clear=false. Root must not be null.
        /// </summary>
        public void SelectAll()
        {
            ClearSelection();
            foreach (Node node in Root.Node.Children)
                if (node.Item.IsExpanded)
                    SelectAll(node.Item);
        }
        
        private void SelectAll(Item item)
        {
            if (item.Type == ItemType.Child)
            {
                AddSelectedItem(item, false);
            }
            else
            {
                foreach (Node node in item.Node.Children)
                    if (node.Item.IsExpanded)
                        SelectAll(node.Item);
            }
        }

        /// <summary>
        /// Replaces the selection, makes the item both range anchors, and scrolls to it.
        /// </summary>
        public void Select(Item item)
        {
            ClearSelection();
            AddSelectedItem(item);
            _from = _last = item;
            BringIntoView(item);
        }

        /// <summary>
        /// Clears IsSelected on the whole subtree, depth first.
        /// </summary>
        private static void Unselect(Item item)
        {
            item.IsSelected = false;
            if (item.Node.Children == null)
                return;
            foreach (Node child in item.Node.Children)
                Unselect(child.Item);
        }

        public void ClearSelection()
        {
            NodeSelection.Clear();
        }

        /// <summary>
        /// clear defaults to true, which replaces the selection; false adds to it. A null item is
        /// ignored.
        /// </summary>
        private static void AddSelectedItem(Item item, bool clear = true)
        {
            if (item == null)
                return;
            NodeSelection.Add(item.Node, clear);
        }

        /// <summary>
        /// Clears the selection flags in the subtree before removing the node from NodeSelection.
        /// </summary>
        private static void RemoveSelectedItem(Item item)
        {
            if (item == null)
                return;
            Unselect(item);
            NodeSelection.Remove(item.Node);
        }

        private static void ReverseSelection()
        {
            NodeSelection.Reverse();
        }

        /// <summary>
        /// _from is the fixed end of a range and _last the moving end. _inRange is set to the
        /// opposite endpoint once the walk meets either one. _selection suppresses
        /// OnSelectionChanged while this code changes the selection itself.
        /// </summary>
        private Item _inRange;
        private Item _from;
        private Item _last;
        private bool _selection;
        /// <summary>
        /// Falls back to _last when no start anchor exists, so _last must not be null, and neither
        /// may Root. Top-level nodes are walked in display order until the recursion reports the
        /// far endpoint. When _last's NextIndex is below _from's, the selection order is reversed
        /// so it runs from the anchor toward the latest item.
        /// </summary>
        private void SelectRange()
        {
            _inRange = null;
            _from = _from ?? _last;
            _selection = true;
            ClearSelection();
            foreach (Node node in Root.Node.Children)
                if ((node.Type == ItemType.Child || node.IsExpanded) && SelectRange(node.Item))
                    break;
            if (_last.NextIndex < _from.NextIndex)
                ReverseSelection();
            _selection = false;
        }

        /// <summary>
        /// The first endpoint met, in either direction, sets _inRange to the other endpoint. Every
        /// Child item from there on is selected until that endpoint is reached, and returning true
        /// short-circuits Any and the outer loops. For pages p1..p5 with _from=p4 and _last=p2, p2
        /// sets _inRange=p4, then p2, p3 and p4 are selected. When both anchors are the same item,
        /// only that item is selected. A group endpoint starts the range without being selected
        /// itself.
        /// </summary>
        private bool SelectRange(Item item)
        {
            if (_inRange == null)
            {
                if (ReferenceEquals(item, _from))
                    _inRange = _last;
                if (ReferenceEquals(item, _last))
                    _inRange = _from;
            }
            if (_inRange != null && item.Type == ItemType.Child)
            {
                item.IsSelected = true;
                AddSelectedItem(item, false);
                if (ReferenceEquals(item, _inRange))
                    return true;
            }
            return item.Type != ItemType.Child &&
                   item.IsExpanded &&
                   item.Node.Children != null &&
                   item.Node.Children.Any(node => SelectRange(node.Item));
        }
        
        /// <summary>
        /// Skipped while this control is changing the selection, or when the item is not selected.
        /// Shift extends from the anchor to the item. Ctrl adds the item without clearing. A plain
        /// click replaces the selection and resets both anchors, with _selection guarding against
        /// re-entry.
        /// </summary>
        private void OnSelectionChanged(Item item)
        {
            if (_selection || item == null || !item.IsSelected)
                return;
            BringIntoView(item);
            if (Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift))
            {
                _last = item;
                SelectRange();
            }
            else if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
            {
                if (item.IsSelected)
                {
                    AddSelectedItem(item, false);
                }
                else
                    RemoveSelectedItem(item);
            }
            else
            {
                _selection = true;
                AddSelectedItem(item);
                _from = _last = item;
                _selection = false;
            }
        }

        /// <summary>
        /// Double clicks are ignored. Changes from other senders only scroll into view, while
        /// ListItem senders are treated as user clicks.
        /// </summary>
        public void OnSelectionChanged(object sender, SelectionChangedEvent e)
        {
            if (e.ClickCount > 1)
                return;

            if (!(sender is ListItem))
            {
                foreach (Item item in e.Items)
                    BringIntoView(item);
            }
            else
            {
                foreach (Item item in e.Items)
                    OnSelectionChanged(item);
            }
        }

        #region Drag & drop

        /// <summary>
        /// Set by DoDrag from the dragged item and cleared by StopDragging; PropertyChanged lets
        /// bindings follow it.
        /// </summary>
        private BitmapSource _adornerBitmap;
        public BitmapSource AdornerBitmap
        {
            get { return _adornerBitmap; }
            private set
            {
                _adornerBitmap = value;
                OnPropertyChanged("AdornerBitmap");
            }
        }

        /// <summary>
        /// Resets all drag state whatever the outcome; it runs in DoDrag's finally block and after
        /// a completed drop.
        /// </summary>
        private void StopDragging()
        {
            CommandManager.InvalidateRequerySuggested();
            DragDropHelper.CancelDrag = false;
            AdornerBitmap = null;
            ReleaseMouseCapture();

            DragDropHelper.HideAdorner();
        }

        /// <summary>
        /// Only Child or Scan items start a drag, but the whole current selection is what travels.
        /// It is wrapped in a WeakReference under the "items" key, so receivers must check IsAlive.
        /// An undo step named "Move" is recorded before the drag begins. DoDragDrop blocks until
        /// the drop or cancel, and exceptions are only written to the console.
        /// </summary>
        private void DoDrag(ListItem item)
        {
            if (item?.Item == null)
                return;
            if (item.Item.Type != ItemType.Child &&
                item.Item.Type != ItemType.Scan)
                return;
            try
            {
                try
                {
                    var items = NodeSelection.GetItems();
                    var data = new DataObject();
                    data.SetData("items", new WeakReference(items));
                    AdornerBitmap = item.Item.CreateAdorner();

                    NodeSelection.Preview = null;
                    UndoManager.AddChange(NodeSelection.GetNodes(), "Move");

                    DragDropHelper.ShowAdorner(new DragDropAdorner(this));
                    DragDrop.DoDragDrop(item, data, DragDropEffects.Copy);
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.ToString());
                }
            }
            finally
            {
                StopDragging();
            }
        }

        /// <summary>
        /// Armed only by a single left click, and disarmed on release or when a move arrives
        /// without the button held.
        /// </summary>
        private bool _mouseDown;
        /// <summary>
        /// Consumes the release and clears a cancel flag left by an aborted drag, so OnMouseMove
        /// can start the next one.
        /// </summary>
        private void OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            _mouseDown = false;
            e.Handled = true;
            if (DragDropHelper.CancelDrag)
            {
                DragDropHelper.CancelDrag = false;
                return;
            }
        }

        private Point _startDrag;
        /// <summary>
        /// Double clicks do not arm a drag. The start point is in window coordinates because
        /// GetPosition gets null.
        /// </summary>
        private void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            e.Handled = true;
            if (e.ClickCount != 1)
                return;
            _mouseDown = true;
            _startDrag = e.GetPosition(null);
            DragDropHelper.Position = _startDrag;
        }

        /// <summary>
        /// A drag starts once the pointer passes the system minimum drag distance on either axis
        /// from the press point. A negative start coordinate prevents it. The ListItem under the
        /// pointer is found via Helper.GetParent; if there is none, DoDrag returns at once.
        /// </summary>
        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            if (e.LeftButton != MouseButtonState.Pressed)
                _mouseDown = false;

            if (!_mouseDown ||
                DragDropHelper.IsDragging ||
                DragDropHelper.CancelDrag)
                return;

            e.Handled = true;
            Point current = e.GetPosition(null);
            bool move = _startDrag.X >= 0 &&
                        _startDrag.Y >= 0 &&
                        (Math.Abs(_startDrag.Y - current.Y) > SystemParameters.MinimumVerticalDragDistance ||
                         Math.Abs(_startDrag.X - current.X) > SystemParameters.MinimumHorizontalDragDistance);
            if (AllowDrag && IsEnabled() && move)
                DoDrag(Helper.GetParent<ListItem>(e.OriginalSource));
        }

        /// <summary>
        /// Escape or the right button cancels, and CancelDrag then blocks new drags until the left
        /// button is released. When no keys or buttons are held, the drag drops.
        /// </summary>
        protected override void OnQueryContinueDrag(QueryContinueDragEventArgs e)
        {
            base.OnQueryContinueDrag(e);
            if (e.EscapePressed || (e.KeyStates & DragDropKeyStates.RightMouseButton) != 0)
            {
                e.Action = DragAction.Cancel;
                DragDropHelper.CancelDrag = true;
            }
            else if (e.KeyStates == DragDropKeyStates.None)
            {
                e.Action = DragAction.Drop;
            }
        }

        /// <summary>
        /// The adorner is hidden only when the leave event did not come from this control itself.
        /// </summary>
        protected override void OnDragLeave(DragEventArgs e)
        {
            if (!ReferenceEquals(e.Source, this))
                DragDropHelper.HideAdorner();
        }

        /// <summary>
        /// Shows no effect when the data cannot land here. A position within 1 pixel of the canvas
        /// origin is ignored. Within 20 pixels of the top or bottom edge, each DragOver scrolls 35
        /// pixels, one header height, and re-renders.
        /// </summary>
        protected override void OnDragOver(DragEventArgs e)
        {
            base.OnDragOver(e);
            if (!CanDrop(e))
            {
                e.Effects = DragDropEffects.None;
                return;
            }
            e.Handled = true;
            e.Effects = DragDropEffects.Copy;

            Point point = e.GetPosition(ctlCanvas);
            if (Math.Abs(point.X) < 1 && Math.Abs(point.Y) < 1)
                return;

            DragDropHelper.MoveAdorner(e);
            double top = 0;
            if (point.Y < 20)
                top = -35;
            else if (point.Y > ctlCanvas.ActualHeight - 20)
                top = 35;
            if (Math.Abs(top) < 1)
                return;
            ctlScroll.Value += top;
            Render();
        }

        /// <summary>
        /// The pointer is converted to content coordinates by adding the scroll value; with scroll
        /// 300, a canvas point y=40 becomes 340. The visible range is searched in display order for
        /// the first rectangle that strictly contains the point, so a header is found before its
        /// pages. Root must not be null.
        /// </summary>
        private Item GetTarget(DragEventArgs e)
        {
            double left = e.GetPosition(ctlCanvas).X;
            double top = e.GetPosition(ctlCanvas).Y + ctlScroll.Value;

            double value = ctlScroll.Value;
            double bottom = value + ctlCanvas.ActualHeight;
            List<Item> range = new List<Item>();
            foreach (Node node in Root.Node.Children)
                GetRange(node.Item, value, bottom, ref range);

            var target = range.FirstOrDefault(
                item => top > item.Top &&
                        left > item.Left &&
                        left < item.Right &&
                        top < item.Bottom);
            return target;
        }

        /// <summary>
        /// The weak reference must still be alive and hold a List&lt;Item&gt;, and each dragged
        /// item must accept the target through Item.CanDrop.
        /// </summary>
        protected bool CanDrop(DragEventArgs e)
        {
            var reference = e.Data.GetData("items") as WeakReference;
            if (reference == null || !reference.IsAlive)
                return false;

            if (!(reference.Target is List<Item> items))
                return false;

            Item target = GetTarget(e);
            return target != null && items.All(item => item.CanDrop(target));
        }

        /// <summary>
        /// Conditions are re-checked, and dropping onto one of the dragged items changes nothing.
        /// All dragged nodes are removed first, then the target's index is read, so it reflects the
        /// removals. Items of the target's type are inserted before it in their original order;
        /// other types go into the target's children. For siblings [a,b,c,d] with d dropped on b,
        /// removal gives [a,b,c], b's index is 1, and the result is [a,d,b,c].
        /// </summary>
        protected override void OnDrop(DragEventArgs e)
        {
            if (!CanDrop(e))
                return;

            base.OnDrop(e);
            var reference = e.Data.GetData("items") as WeakReference;
            if (reference == null || !reference.IsAlive)
                return;
            var items = reference.Target as List<Item>;
            if (items == null)
                return;
            Item target = GetTarget(e);

            if (target != null && !items.Contains(target))
            {
                foreach (Item item in items)
                    item.Node.RealParent.Children.Remove(item.Node);
                int index = target.Node.RealParent.Children.IndexOf(target.Node);
                foreach (Item item in items)
                {
                    if (item.Type == target.Type)
                        target.Node.RealParent.Children.Insert(index++, item.Node);
                    else
                        target.Node.Children.Add(item.Node);
                }
                ItemHelper.OnUpdateLayout(this, Root);
            }

            // Cleanup is left to DoDrag's finally block while a drag is still in progress.
            if (DragDropHelper.IsDragging)
                return;

            StopDragging();
        }
        #endregion

        #region Key events

        /// <summary>
        /// Marks the key handled and navigates from _last; returns null when there is no anchor
        /// yet.
        /// </summary>
        private Item Goto(Direction direction, RoutedEventArgs e)
        {
            e.Handled = true;
            switch (direction)
            {
                case Direction.Up:
                    return _last != null ? GotoRow(_last, -1) : null;
                case Direction.Down:
                    return _last != null ? GotoRow(_last, 1) : null;
                case Direction.Left:
                    return _last != null ? GotoColumn(_last, -1) : null;
                case Direction.Right:
                    return _last != null ? GotoColumn(_last, 1) : null;
                default:
                    throw new ArgumentOutOfRangeException(nameof(direction), direction, null);
            }
        }

        private void GotoFirst(Node node)
        {
            // Descends through the first children of non-page nodes. An empty or collapsed group
            // is selected itself.
            if (node.Children != null && node.Children.Count > 0 && node.Type != ItemType.Child && (node == Root.Node || node.Item.IsExpanded))
            {
                GotoFirst(node.Children.First());
            }
            else
            {
                // Select moves the anchors and scroll; ItemHelper.SelectItem is then told about
                // the same item.
                Select(node.Item);
                ItemHelper.SelectItem(this, node.Item, 1);
            }
        }

        /// <summary>
        /// Mirrors GotoFirst, descending through last children.
        /// </summary>
        private void GotoLast(Node node)
        {
            if (node.Children != null && node.Children.Count > 0 && node.Type != ItemType.Child && (node == Root.Node || node.Item.IsExpanded))
            {
                GotoLast(node.Children.Last());
            }
            else
            {
                Select(node.Item);
                ItemHelper.SelectItem(this, node.Item, 1);
            }
        }

        /// <summary>
        /// Runs only while this control has keyboard focus, and swallows every key while input is
        /// blocked. Key state is read through Keyboard.IsKeyDown, so the first matching branch in
        /// this chain wins.
        /// </summary>
        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            if (!Equals(Keyboard.FocusedElement, this))
                return;
            if (!IsEnabled())
            {
                e.Handled = true;
                return;
            }

            if (Keyboard.IsKeyDown(Key.Tab))
            {
                e.Handled = true;
                IPSxControls.NavigationCommands.NextField.Execute(null);
            }
            else if (Keyboard.IsKeyDown(Key.Home))
            {
                e.Handled = true;
                if (Root != null)
                    GotoFirst(Root.Node);
            }
            else if (Keyboard.IsKeyDown(Key.PageUp))
            {
                e.Handled = true;
                ctlScroll.Value -= ctlCanvas.ActualHeight;
                Render();
            }
            else if (Keyboard.IsKeyDown(Key.PageDown))
            {
                e.Handled = true;
                ctlScroll.Value += ctlCanvas.ActualHeight;
                Render();
            }
            else if (Keyboard.IsKeyDown(Key.End))
            {
                e.Handled = true;
                if (Root != null)
                    GotoLast(Root.Node);
            }
            else if (Keyboard.IsKeyDown(Key.D1) || Keyboard.IsKeyDown(Key.NumPad1))
            {
                e.Handled = true;
                // The number keys choose fixed grids whose cell count matches the digit: 1→1×1,
                // 2→1×2, 4→2×2, 8→2×4.
                Update(1, 1);
            }
            else if (Keyboard.IsKeyDown(Key.D2) || Keyboard.IsKeyDown(Key.NumPad2))
            {
                e.Handled = true;
                Update(1, 2);
            }
            else if (Keyboard.IsKeyDown(Key.D4) || Keyboard.IsKeyDown(Key.NumPad4))
            {
                e.Handled = true;
                Update(2, 2);
            }
            else if (Keyboard.IsKeyDown(Key.D8) || Keyboard.IsKeyDown(Key.NumPad8))
            {
                e.Handled = true;
                Update(2, 4);
            }
            else if (_last == null && (Keyboard.IsKeyDown(Key.Up) || Keyboard.IsKeyDown(Key.Down) || Keyboard.IsKeyDown(Key.Left) || Keyboard.IsKeyDown(Key.Right)))
            {
                // With no anchor, any arrow key jumps to the first item instead of moving.
                if (Root != null)
                    GotoFirst(Root.Node);
            }
            else
            {
                Item item = null;

                // The arrows are checked in order, so when several are held the last one checked
                // wins; Right beats Left.
                if (Keyboard.IsKeyDown(Key.Up))
                    item = Goto(Direction.Up, e);
                if (Keyboard.IsKeyDown(Key.Down))
                    item = Goto(Direction.Down, e);
                if (Keyboard.IsKeyDown(Key.Left))
                    item = Goto(Direction.Left, e);
                if (Keyboard.IsKeyDown(Key.Right))
                    item = Goto(Direction.Right, e);

                if (item == null)
                    return;
                BringIntoView(item);
                // Shift extends the range to the new item; otherwise it becomes the only selection
                // and both anchors.
                if (Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift))
                {
                    _last = item;
                    SelectRange();
                }
                else
                {
                    _selection = true;
                    AddSelectedItem(item);
                    _from = _last = item;
                    _selection = false;
                }
            }
        }
        #endregion

        /// <summary>
        /// Scrolling changes only which items are visible, not the layout, so Render suffices.
        /// </summary>
        private void OnScroll(object sender, ScrollEventArgs args)
        {
            Render();
        }

        /// <summary>
        /// Walks the subtree post-order and frees the thumbnails of Child items; a null item does
        /// nothing.
        /// </summary>
        private void FreeThumbnailsOnResize(Item item)
        {
            if (item != null && item.Node.HasChildren())
            {
                foreach (Node node in item.Node.Children)
                {
                    FreeThumbnailsOnResize(node.Item);
                }
            }
            if (item?.Node.Type == ItemType.Child)
                item.FreeThumbnail();
        }

        /// <summary>
        /// Cell sizes come from the canvas size, so any resize needs a full relayout.
        /// </summary>
        private void OnSizeChanged(object sender, SizeChangedEventArgs args)
        {
            Update();
        }

        /// <summary>
        /// Mouse presses are swallowed while input is blocked. Otherwise taking focus lets
        /// OnKeyDown's focus check pass.
        /// </summary>
        private void OnPreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (!IsEnabled())
            {
                e.Handled = true;
                return;
            }

            Focus();
        }
        /// <summary>
        /// Ctrl+wheel zooms, with wheel up meaning fewer, larger cells. A plain wheel scrolls by
        /// Delta pixels, which is 120 per notch on a standard wheel.
        /// </summary>
        private void OnPreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            e.Handled = true;
            if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl))
            {
                Zoom(e.Delta > 0 ? -1 : 1);
            }
            else
            {
                ctlScroll.Value -= e.Delta;
                Render();
            }
        }

        /// <summary>
        /// Only Children and IsExpanded changes affect layout, and they are ignored while
        /// ItemHelper is locked. In fast mode the relayout is queued on the dispatcher instead of
        /// running inline.
        /// </summary>
        public void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
        {
            if (ItemHelper.Locked)
                return;
            if (args.PropertyName == "Children" || args.PropertyName == "IsExpanded")
                if (SystemVariables.FastMode)
                    Dispatcher.BeginInvoke(new Action(Update));
                else Update();
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// A throwing subscriber is logged and does not reach the property setter.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            try
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
            }
            catch (Exception e)
            {
                Log.TraceException(e);
            }
        }
    }
}
