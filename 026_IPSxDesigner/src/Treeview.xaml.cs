/*
 * Shows an Item/Node hierarchy as a virtual list of fixed 35-unit rows, creating TreeItem visuals
 * only for rows inside the scrolled viewport. Update walks the expanded tree to number visible
 * rows into NextIndex and resize the scrollbar, then Render reuses, creates or frees canvas
 * children for the rows in range. Selection is held in NodeSelection, with _from and _last
 * anchoring shift ranges; selection events arriving through ItemHelper are mirrored here, and
 * _selection suppresses echoes while this control changes the selection itself. Mouse handlers
 * drag the current selection, and a drop reorders or reparents the dragged nodes before asking
 * ItemHelper to lay out again. Keyboard navigation is hooked on the host window once loaded, and a
 * timer delays the tooltip popup.
 */
using Next;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using IPSxControls;
using IPSxCore;
using Timer = System.Timers.Timer;

namespace IPSxDesigner
{
  public partial class TreeView : UserControl, INotifyPropertyChanged, IRawElementProviderSimple
  {
    /// <summary>
    /// Raised through OnPropertyChanged(string); in this class only AdornerBitmap raises it.
    /// </summary>
    public event PropertyChangedEventHandler PropertyChanged;

    /// <summary>
    /// Checked in OnMouseMove together with IsEnabled before any drag starts.
    /// </summary>
    public bool AllowDrag { get; set; }

    #region Private

    Item _root;
    /// <summary>
    /// Last path accepted by SetValue(string), handed back by GetValue; null when the last lookup
    /// failed.
    /// </summary>
    string _path;

    /// <summary>
    /// Created lazily in OnShowPopup; it, _item and the popup are only touched under lock(this).
    /// </summary>
    Timer _timer;
    Item _item;
    /// <summary>
    /// Holds exactly the items drawn by the latest Render pass.
    /// </summary>
    List<Item> _garbage;

    /// <summary>
    /// During SelectRange, the endpoint that closes the range once the other endpoint has been met.
    /// </summary>
    Item _inRange;
    /// <summary>
    /// _from is the anchor of a shift range and _last its moving end; both reset on a plain
    /// selection.
    /// </summary>
    Item _from;
    Item _last;
    /// <summary>
    /// True while this control changes the selection, so OnSelectionChanged(Item) ignores the
    /// echoed notifications.
    /// </summary>
    bool _selection = false;

    BitmapSource _adornerBitmap;
    #endregion

    /// <summary>
    /// Setting the root clears the selection even when the same root is assigned again.
    /// </summary>
    public Item Root
    {
      get { return _root; }
      set
      {
        ClearSelection();

        if (_root == value) return;

        ItemHelper.Detach(_root, OnPropertyChanged);
        _root = value;
        // Detaching the new root before attaching keeps OnPropertyChanged from being subscribed
        // twice.
        ItemHelper.Detach(_root, OnPropertyChanged);
        ItemHelper.Attach(_root, OnPropertyChanged);
        Update();
      }
    }

    public TreeView()
    {
      // Bindings in the XAML resolve against this control's own properties, such as AdornerBitmap.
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

      //Events
      ItemHelper.UpdateLayout += OnUpdateLayout;
      ItemHelper.ShowPopup += OnShowPopup;
      ItemHelper.HidePopup += OnHidePopup;
      ItemHelper.SelectionChanged += OnSelectionChanged;
    }

    /// <summary>
    /// Input, drag and key handling are refused while the progress window is visible, a scan or
    /// export runs, or no GlobalContext exists.
    /// </summary>
    static bool IsEnabled()
    {
      if (IdrsProgressWindow.Instance != null && IdrsProgressWindow.Instance.IsVisible)
        return false;
      return GlobalContext.Instance != null && !GlobalContext.Instance.IsScanning && !GlobalContext.Instance.IsExporting;
    }

    #region Accessibility

    protected override AutomationPeer OnCreateAutomationPeer()
    {
      //Provide accessibility to the control
      return new TreeViewAutomationPeer(this);
    }

    public void SetValue(string path)
    {
      // Tries the slash-separated walk first; only if it fails does Find search the whole tree for
      // the entire string as one name. Root must not be null.
      _path = SetValue(Root.Node, path) || Find(Root.Node, path) != null ? path : null;
    }

    /// <summary>
    /// Matches one segment per level, case-insensitively; for "A/B" the child named "A" is expanded
    /// and selected, then "B" is looked up among its children. Each matched level is selected on
    /// the way, so the last match ends up selected. With several same-named children, each is tried
    /// until one completes the path.
    /// </summary>
    public bool SetValue(Node root, string path)
    {
      if (path == null || root.Children == null) return false;

      int pos = path.IndexOf("/", StringComparison.Ordinal);
      if (pos > -1)
      {
        string parent = path.Substring(0, pos);
        foreach (Node child in root.Children)
        {
          if (!child.Name.Equals(parent, StringComparison.InvariantCultureIgnoreCase))
            continue;

          if (!child.Item.IsExpanded) child.Item.IsExpanded = true;
          Select(child.Item);
          ItemHelper.SelectItem(this, child.Item);

          if (SetValue(child, path.Substring(pos + 1))) return true;
        }
        return false;
      }

      foreach (Node child in root.Children)
      {
        if (!child.Name.Equals(path, StringComparison.InvariantCultureIgnoreCase))
          continue;

        if (!child.Item.IsExpanded) child.Item.IsExpanded = true;
        Select(child.Item);
        ItemHelper.SelectItem(this, child.Item);

        return true;
      }
      return false;
    }

    public string GetValue()
    {
      return _path;
    }

    /// <summary>
    /// Depth-first search that expands every node it visits, even when nothing matches. A match
    /// deeper down returns the top-level child under which it was found; only a matching root
    /// returns itself.
    /// </summary>
    public Node Find(Node root, string name)
    {
      if (!root.Item.IsExpanded) root.Item.IsExpanded = true;
      if (root.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase))
      {
        Select(root.Item);
        ItemHelper.SelectItem(this, root.Item);
        return root;
      }

      if (root.Children == null) return null;
      foreach (Node child in root.Children)
        if (Find(child, name) != null)
          return child;
      return null;
    }

    /// <summary>
    /// Returns every TreeItem currently on the canvas, that is the rows in view, whatever their
    /// selection state.
    /// </summary>
    public IRawElementProviderSimple[] GetSelection()
    {
      List<IRawElementProviderSimple> result = new List<IRawElementProviderSimple>();
      foreach (object child in ctlCanvas.Children)
      {
        TreeItem e = child as TreeItem;
        if (e == null) continue;
        result.Add(e);
      }
      return result.ToArray();
    }

    #region IAccessibility

    protected IntPtr GetWindowHandle()
    {
      return IntPtr.Zero;
    }

    protected string GetName()
    {
      return Name;
    }

    protected void AddAutomationProperty(int propertyId, object value)
    {
    }

    public object GetPatternProvider(int patternId)
    {
      return null;
    }

    /// <summary>
    /// Only the Name property is answered; null is given for every other id.
    /// </summary>
    public object GetPropertyValue(int propertyId)
    {
      if (propertyId == AutomationElementIdentifiers.NameProperty.Id)
        return GetName();
      return null;
    }

    public IRawElementProviderSimple HostRawElementProvider
    {
      get { return null; }
    }

    public ProviderOptions ProviderOptions
    {
      get { return ProviderOptions.ServerSideProvider; }
    }
    #endregion
    #endregion

    /// <summary>
    /// The System.Timers timer fires on a pool thread, so the call is re-posted to the dispatcher
    /// before touching the popup.
    /// </summary>
    private void OnTimer()
    {
      if (!(Dispatcher.CheckAccess()))
      {
        Dispatcher.BeginInvoke(new Action(OnTimer));
        return;
      }

      lock (this)
      {
        try
        {
          // Disabling first makes the repeating timer act as a one-shot; if OnHidePopup cleared
          // _item meanwhile, nothing is shown.
          _timer.Enabled = false;
          if (_item == null) return;

          ctlToolTip.Item = _item;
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
    /// Only TreeItem senders count; the popup appears after this control's tooltip initial show
    /// delay.
    /// </summary>
    public void OnShowPopup(object sender, ItemEventArgs e)
    {
      if (!(sender is TreeItem)) return;

      //Show the tooltip again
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
    /// Cancels a pending show and closes the popup if it is open.
    /// </summary>
    public void OnHidePopup(object sender, ItemEventArgs e)
    {
      if (!(sender is TreeItem)) return;

      lock (this)
      {
        _item = null;
        _timer.Enabled = false;
        ctlPopup.IsOpen = false;
        ctlToolTip.Item = null;
      }
    }

    public void OnUpdateLayout(object sender, ItemEventArgs e)
    {
      Update();
    }

    /// <summary>
    /// Keys are taken from the window's KeyDown, and OnKeyDown then filters for this control having
    /// focus.
    /// </summary>
    private void OnLoaded(object sender, RoutedEventArgs e)
    {
      Window window = Window.GetWindow(this);
      if (window != null) window.KeyDown += OnKeyDown;
    }

    /// <summary>
    /// Runs synchronously on the UI thread. count ends as the number of visible rows, which sizes
    /// the scrollbar.
    /// </summary>
    public void Update()
    {
      if (!(Dispatcher.CheckAccess()))
      {
        Dispatcher.Invoke(new Action(Update));
        return;
      }

      IPSxCore.Timer timer = Log.Start("UpdateTree");
      try
      {
        long count = 0;
        if (Root != null)
        {
          if (Root.Node.Children.Count > 0)
          {
            foreach (Node child in Root.Node.Children)
              Update(child.Item, ref count);
          }
          else
          {
            _last = null;
            _from = null;
            _inRange = null;
          }
        }

        // Example: 20 visible rows on a 200-high canvas give 700 - 200 = 500; the maximum goes
        // negative when all rows fit.
        double max = count * 35.0;
        max -= ctlCanvas.ActualHeight;

        // The scroll position is kept as a fraction: value 75 of an old maximum 150 is 0.5, so a
        // new maximum of 500 puts it at 250.
        double value = ctlScroll.Maximum > 0 ? ctlScroll.Value / ctlScroll.Maximum : 0;
        ctlScroll.Minimum = 0;
        ctlScroll.Maximum = max;
        ctlScroll.SmallChange = 35.0;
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
    /// Numbers rows in pre-order. Collapsed and Entity items do not descend, so hidden children
    /// keep stale indices, which GetRange skips the same way. Re-attaching keeps exactly one
    /// handler per visible item.
    /// </summary>
    private void Update(Item item, ref long index)
    {
      ItemHelper.Detach(item, OnPropertyChanged);
      ItemHelper.Attach(item, OnPropertyChanged);

      item.NextIndex = index++;
      if (!item.IsExpanded || item.Node.Children == null) return;

      if (item.Type == ItemType.Entity) return;
      for (int i = 0; i < item.Node.Children.Count; i++)
        Update(item.Node.Children[i].Item, ref index);
    }
    /// <summary>
    /// Inclusive at both ends: -1 above the window, 1 below, 0 inside.
    /// </summary>
    private static int GetRange(Item item, double from, double to)
    {
      if (item.NextIndex < from) return -1;
      if (item.NextIndex > to) return 1;
      return 0;
    }
    /// <summary>
    /// Same traversal as Update, so matches are collected in row order.
    /// </summary>
    private static void GetRange(Item item, double from, double to, ref List<Item> range)
    {
      if (GetRange(item, from, to) == 0) range.Add(item);

      if (!item.IsExpanded || item.Node.Children == null) return;
      if (item.Type == ItemType.Entity) return;
      for (int i = 0; i < item.Node.Children.Count; i++)
        GetRange(item.Node.Children[i].Item, from, to, ref range);
    }
    private void Render()
    {
      double width = ctlCanvas.ActualWidth;
      double height = ctlCanvas.ActualHeight;
      if (width < 1.0 || height < 1.0) return;

      if (_garbage == null) _garbage = new List<Item>();

      double y = ctlScroll.Value;
      // Example: scroll 100 and height 200 give from = 2 and to = 2 + 6 = 8, so rows 2 to 8 are
      // drawn, covering partial rows at both edges.
      double range2 = Math.Ceiling(ctlCanvas.ActualHeight / 35.0);
      double from = Math.Floor(y / 35.0);
      double to = from + range2;

      List<Item> range = new List<Item>();
      if (Root != null)
        for (int i = 0; i < Root.Node.Children.Count; i++)
          GetRange(Root.Node.Children[i].Item, from, to, ref range);

      // Rows on the canvas whose item left the window; they are recycled before new TreeItems are
      // created.
      List<TreeItem> garbage = ctlCanvas.Children.OfType<TreeItem>().Where(e => !range.Any(item => item == e.Item)).ToList();
      foreach (Item item in range)
      {
        if (_garbage.Contains(item)) _garbage.Remove(item);

        TreeItem child = ctlCanvas.Children.OfType<TreeItem>().FirstOrDefault(e => e.Item == item);
        if (child == null)
        {
          if (garbage.Count > 0)
          {
            child = garbage[0];
            garbage.RemoveAt(0);
          }
          else
          {
            child = new TreeItem(this);
            ctlCanvas.Children.Add(child);
          }
        }
        child.Set(item, width);

        double top = item.NextIndex * 35.0;
        // Row 2 at scroll 100 sits at 70 - 100 = -30, half clipped above the top.
        Canvas.SetTop(child, -y + top);
        Canvas.SetLeft(child, 0.0);
        Canvas.SetRight(child, width);
        Canvas.SetBottom(child, -y + top + 35.0);
      }

      //Free memory held by the garbage container
      while (_garbage.Count > 0)
        _garbage.RemoveAt(0);

      // After the previous contents are dropped, _garbage holds just the items drawn in this pass.
      foreach (Item item in range.Where(item => !_garbage.Contains(item)))
        _garbage.Add(item);

      //Remove items that were not in range
      while (garbage.Count > 0)
      {
        // Rows not reused for an in-range item are released and taken off the canvas.
        TreeItem child = garbage[0];
        garbage.RemoveAt(0);
        child.Free();
        ctlCanvas.Children.Remove(child);
      }
    }

    /// <summary>
    /// Only the row's top edge is tested; if it lies outside the viewport the row is scrolled to
    /// the top, e.g. viewport 0 to 200 and row 6 scroll to 210.
    /// </summary>
    public void BringIntoView(Item item)
    {
      if (item == null) return;

      double viewFrom = ctlScroll.Value;
      double viewTo = viewFrom + ctlCanvas.ActualHeight;

      double itemFrom = item.NextIndex * 35.0;
      if (itemFrom >= viewFrom && itemFrom <= viewTo) return;

      ctlScroll.Value = itemFrom;
      Render();
    }

    #region Selection
    /// <summary>
    /// Replaces the selection with a single item and resets both range anchors to it.
    /// </summary>
    public void Select(Item item)
    {
      ClearSelection();

      AddSelectedItem(item, true);

      _from = _last = item;
      BringIntoView(item);
    }
    /// <summary>
    /// Clears IsSelected on the item and all descendants, expanded or not.
    /// </summary>
    private static void Unselect(Item item)
    {
      item.IsSelected = false;
      if (item.Node.Children == null) return;
      foreach (Node node in item.Node.Children) Unselect(node.Item);
    }
    private void ClearSelection()
    {
      NodeSelection.Clear();
    }
    private void AddSelectedItem(Item item, bool clear = true)
    {
      if (item == null) return;

      NodeSelection.Add(item.Node, clear);
    }
    private void RemoveSelectedItem(Item item)
    {
      if (item == null) return;

      Unselect(item);
      NodeSelection.Remove(item.Node);
    }

    private void ReverseSelection()
    {
      NodeSelection.Reverse();
    }

    /// <summary>
    /// Walks visible rows top-down; selection starts at whichever of _from or _last comes first and
    /// stops at the other. When _last is above _from the collected order is reversed, so it runs
    /// from _from toward _last. Root, _from and _last must be set.
    /// </summary>
    private void SelectRange()
    {
      _inRange = null;
      _selection = true;

      ClearSelection();
      foreach (Node node in Root.Node.Children)
        if (SelectRange(node.Item)) break;

      if (_last.NextIndex < _from.NextIndex) ReverseSelection();
      _selection = false;
    }
    /// <summary>
    /// Returns true once the closing endpoint is reached, which stops the loop in SelectRange and
    /// the Any call. Only items of the closing endpoint's type are added. When _from equals _last,
    /// that one item is added and the walk ends.
    /// </summary>
    private bool SelectRange(Item item)
    {
      if (_inRange == null)
      {
        if (item == _from) _inRange = _last;
        if (item == _last) _inRange = _from;
      }
      if (_inRange != null)
      {
        if (_inRange.Type == item.Type)
        {
          item.IsSelected = true;
          AddSelectedItem(item, false);
        }
        if (item == _inRange) return true;
      }
      // Descends only into expanded non-Entity items, matching the rows Update numbers.
      return (item.Type != ItemType.Entity && item.IsExpanded && item.Node.Children != null && item.Node.Children.Any(node => SelectRange(node.Item)));
    }

    /// <summary>
    /// Shift extends from the anchor, Control adds the item without clearing, and a plain selection
    /// replaces everything and moves both anchors.
    /// </summary>
    private void OnSelectionChanged(Item item)
    {
      if (_selection || item == null || !item.IsSelected) return;

      BringIntoView(item);

      bool shift = Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift),
           control = Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl);
      if (shift && _from != null)
      {
        _last = item;
        SelectRange();
      }
      else if (control)
      {
        if (item.IsSelected)
        {
          AddSelectedItem(item, false);
        }
        else RemoveSelectedItem(item);
      }
      else
      {
        _selection = true;
        AddSelectedItem(item, true);
        _from = _last = item;
        _selection = false;
      }
    }
    /// <summary>
    /// Ignores notifications this control raised itself and those from multi-clicks.
    /// </summary>
    public void OnSelectionChanged(object sender, SelectionChangedEvent e)
    {
      if (sender.Equals(this)) return;
      if (e.ClickCount > 1) return;
      foreach (Item item in e.Items) OnSelectionChanged(item);
    }
    #endregion

    #region Drag and drop
    public BitmapSource AdornerBitmap
    {
      get { return _adornerBitmap; }
      // Raises PropertyChanged so the bound adorner image refreshes.
      private set
      {
        _adornerBitmap = value;
        OnPropertyChanged("AdornerBitmap");
      }
    }

    /// <summary>
    /// Resets drag state after a drop or cancel; commands are re-queried so their CanExecute
    /// reflects the new selection.
    /// </summary>
    private void StopDragging()
    {
      CommandManager.InvalidateRequerySuggested();
      DragDropHelper.CancelDrag = false;
      AdornerBitmap = null;
      DragDropHelper.HideAdorner();
    }

    /// <summary>
    /// Packs the selection into the data object, records an undo step for the nodes, and runs the
    /// blocking WPF DoDragDrop; the finally block cleans up even when the drag throws.
    /// </summary>
    private void DoDrag(TreeItem item)
    {
      if (item == null) return;
      try
      {
        try
        {
          //Start drag
          List<Item> items = NodeSelection.GetItems();

          //Prepare
          DataObject data = new DataObject();
          // Stored as a WeakReference under "items"; CanDrop and OnDrop refuse the drop once the
          // list is collected.
          data.SetData("items", new WeakReference(items));

          AdornerBitmap = item.Item.CreateAdorner();
          NodeSelection.Preview = null;

          //undo
          UndoManager.AddChange(NodeSelection.GetNodes(), "Move");

          //Start drag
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

    private void OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
    {
      _mouseDown = false;
      e.Handled = true;
      if (!DragDropHelper.CancelDrag) return;
      DragDropHelper.CancelDrag = false;
    }

    private Point _startDrag;
    bool _mouseDown;

    /// <summary>
    /// Only a single click arms a drag; the press position is the reference OnMouseMove measures
    /// against.
    /// </summary>
    void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
    {
      e.Handled = true;
      if (e.ClickCount != 1) return;
      _mouseDown = true;
      _startDrag = e.GetPosition(null);
      DragDropHelper.Position = _startDrag;
    }
    /// <summary>
    /// A drag starts once the pointer moves past the system minimum on either axis, e.g. a 5-unit
    /// vertical move when the minimum is 4. A negative start coordinate never starts one.
    /// </summary>
    void OnMouseMove(object sender, MouseEventArgs e)
    {
      if (e.LeftButton != MouseButtonState.Pressed) _mouseDown = false;
      if (!(_mouseDown && !DragDropHelper.IsDragging && !DragDropHelper.CancelDrag)) return;

      e.Handled = true;
      Point diff = e.GetPosition(null);
      bool hasDragged = _startDrag.X >= 0 && _startDrag.Y >= 0 && (Math.Abs(_startDrag.Y - diff.Y) > SystemParameters.MinimumVerticalDragDistance ||
                                                                   Math.Abs(_startDrag.X - diff.X) > SystemParameters.MinimumHorizontalDragDistance);

      // The row under the pointer is the drag source; if none is found DoDrag returns at once.
      if (AllowDrag && IsEnabled() && hasDragged)
        DoDrag(e.OriginalSource.GetParent<TreeItem>());
    }

    /// <summary>
    /// Escape or the right button cancels and sets CancelDrag, which keeps OnMouseMove from
    /// starting another drag until the button is released. With no key or button held, the left
    /// button was released, so the drop proceeds.
    /// </summary>
    protected override void OnQueryContinueDrag(QueryContinueDragEventArgs e)
    {
      base.OnQueryContinueDrag(e);

      if (e.EscapePressed || (e.KeyStates & DragDropKeyStates.RightMouseButton) != 0)
      {
        e.Action = DragAction.Cancel;
        DragDropHelper.CancelDrag = true;
        return;
      }
      if (e.KeyStates == DragDropKeyStates.None)
      {
        e.Action = DragAction.Drop;
      }
    }
    protected override void OnDragLeave(DragEventArgs e)
    {
      if (e.Source != this)
        DragDropHelper.HideAdorner();
    }

    /// <summary>
    /// Copy is offered only when CanDrop accepts the target. A pointer within 20 units of the top
    /// or bottom scrolls one row per event.
    /// </summary>
    protected override void OnDragOver(DragEventArgs e)
    {
      base.OnDragOver(e);

      e.Handled = true;
      e.Effects = CanDrop(e) ? DragDropEffects.Copy : DragDropEffects.None;

      Point position = e.GetPosition(ctlCanvas);
      // A position near (0,0) is skipped before moving the adorner or scrolling.
      if (Math.Abs(position.X) < 1.0 && Math.Abs(position.Y) < 1.0) return;

      //Move the adorner
      DragDropHelper.MoveAdorner(e);

      //Autoscroll
      double value = 0.0;
      if (position.Y < 20.0) value = -35.0;
      else if (position.Y > ctlCanvas.ActualHeight - 20.0) value = 35.0;
      if (Math.Abs(value) < 1.0) return;
      ctlScroll.Value += value;
      Render();
    }

    /// <summary>
    /// Converts the pointer to a row index, e.g. y 50 at scroll 100 gives floor(150 / 35) = 4, and
    /// returns that row's item or null below the last row. Root must be set.
    /// </summary>
    private Item GetTarget(DragEventArgs e)
    {
      //Collect the target
      double from = e.GetPosition(ctlCanvas).Y + ctlScroll.Value;
      double to = Math.Floor(from / 35.0);

      List<Item> range = new List<Item>();
      foreach (Node node in Root.Node.Children) GetRange(node.Item, to, to, ref range);
      return range.Count > 0 ? range[0] : null;
    }

    protected bool CanDrop(DragEventArgs e)
    {
      WeakReference weakRef = e.Data.GetData("items") as WeakReference;
      if (weakRef == null || !weakRef.IsAlive) return false;

      List<Item> items = weakRef.Target as List<Item>;
      if (items == null) return false;

      //Target must be set
      Item target = GetTarget(e);
      // Every dragged item must accept the target.
      return target != null && items.All(item => item.CanDrop(target));
    }
    protected override void OnDrop(DragEventArgs e)
    {
      if (!CanDrop(e)) return;
      base.OnDrop(e);

      WeakReference weakRef = e.Data.GetData("items") as WeakReference;
      if (weakRef == null || !weakRef.IsAlive) return;

      List<Item> items = weakRef.Target as List<Item>;
      if (items == null) return;

      //Collect the target
      Item target = GetTarget(e);
      // Dragged nodes are removed from their parents first, so the target's index is taken after
      // removal. Items of the target's type become siblings inserted before it in drag order;
      // others are appended as its children. A target inside the dragged set does nothing.
      if (target != null && !items.Contains(target))
      {
        //Add items to target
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

        //Tell everybody that the parent of the dragged items was updated
        ItemHelper.OnUpdateLayout(this, Root);
      }

      if (!DragDropHelper.IsDragging) StopDragging();
    }
    #endregion

    #region Keyboard and actions
    /// <summary>
    /// Selects the first top-level child, which is the first row.
    /// </summary>
    private void GotoFirst(Node node)
    {
      if (node.Children != null && node.Children.Count > 0)
      {
        node = node.Children[0];

        Select(node.Item);
        ItemHelper.SelectItem(this, node.Item);
      }
    }
    /// <summary>
    /// Follows last children down while they are expanded non-Entity nodes, the root counting as
    /// expanded, and selects the last visible row.
    /// </summary>
    private void GotoLast(Node node)
    {
      if (node.Children != null && node.Children.Count > 0 && node.Type != ItemType.Entity && (node == Root.Node || node.Item.IsExpanded))
      {
        GotoLast(node.Children.Last());
      }
      else
      {
        Select(node.Item);
        ItemHelper.SelectItem(this, node.Item);
      }
    }
    /// <summary>
    /// Key states are read with Keyboard.IsKeyDown rather than e.Key, so the first match in this
    /// chain wins. While disabled, keys are swallowed.
    /// </summary>
    private void OnKeyDown(object sender, KeyEventArgs e)
    {
      if (!Equals(Keyboard.FocusedElement, this)) return;
      if (!IsEnabled())
      {
        e.Handled = true;
        return;
      }

      bool shift = Keyboard.IsKeyDown(Key.LeftShift) || Keyboard.IsKeyDown(Key.RightShift);
      if (Keyboard.IsKeyDown(Key.Tab))
      {
        if (shift)
          IPSxControls.NavigationCommands.PrevField.Execute(null);
        else
          IPSxControls.NavigationCommands.NextField.Execute(null);
        e.Handled = true;
      }
      else if (Keyboard.IsKeyDown(Key.Home))
      {
        e.Handled = true;
        if (Root != null) GotoFirst(Root.Node);
      }
      else if (Keyboard.IsKeyDown(Key.Prior))
      {
        e.Handled = true;
        // Page Up and Page Down scroll by one viewport height without moving the selection.
        ctlScroll.Value -= ctlCanvas.ActualHeight;
        Render();
      }
      else if (Keyboard.IsKeyDown(Key.Next))
      {
        e.Handled = true;
        ctlScroll.Value += ctlCanvas.ActualHeight;
        Render();
      }
      else if (Keyboard.IsKeyDown(Key.End))
      {
        e.Handled = true;
        if (Root != null) GotoLast(Root.Node);
      }
      else if (Keyboard.IsKeyDown(Key.Left))
      {
        e.Handled = true;
        // Left and Right collapse or expand a Group or Site; for other items they go to the
        // viewer's move commands.
        if (_last != null && (_last.Type == ItemType.Group || _last.Type == ItemType.Site))
        {
          if (_last.IsExpanded) _last.IsExpanded = false;
        }
        else
        {
          ViewerCommands.MoveLeft.Execute(null);
        }
      }
      else if (Keyboard.IsKeyDown(Key.Right))
      {
        e.Handled = true;
        if (_last != null && (_last.Type == ItemType.Group || _last.Type == ItemType.Site))
        {
          if (!_last.IsExpanded) _last.IsExpanded = true;
        }
        else
        {
          ViewerCommands.MoveRight.Execute(null);
        }
      }
      else
      {
        Item next = null;

        if (Keyboard.IsKeyDown(Key.Up) && _last != null)
        {
          e.Handled = true;
          Node prev = _last.Node.GetPrevVisible();
          if (prev != null) next = prev.Item;
        }
        if (Keyboard.IsKeyDown(Key.Down) && _last != null)
        {
          e.Handled = true;
          Node prev = _last.Node.GetNextVisible();
          if (prev != null) next = prev.Item;
        }

        //Select next item
        if (next == null) return;
        e.Handled = true;

        // Shift extends the range from the unchanged anchor; otherwise the neighbouring visible
        // row becomes the sole selection and both anchors.
        if (shift)
        {
          _last = next;
          SelectRange();
          ItemHelper.SelectItem(this, next);
        }
        else
        {
          BringIntoView(next);

          _selection = true;
          AddSelectedItem(next, true);
          ItemHelper.SelectItem(this, next);

          _from = _last = next;
          _selection = false;
        }
      }
    }

    private void OnScroll(object sender, ScrollEventArgs args)
    {
      Render();
    }

    /// <summary>
    /// The scroll maximum depends on the canvas height, so a resize needs a full Update, not only
    /// Render.
    /// </summary>
    private void OnSizeChanged(object sender, SizeChangedEventArgs args)
    {
      Update();
    }

    /// <summary>
    /// Finds the row under the pointer and ends a rename on any other node. If the node being
    /// renamed is on screen it keeps focus; otherwise the tree takes focus so OnKeyDown's focus
    /// check passes.
    /// </summary>
    private void OnPreviewMouseDown(object sender, MouseButtonEventArgs e)
    {
      if (!IsEnabled())
      {
        e.Handled = true;
        return;
      }

      double y = e.GetPosition(ctlCanvas).Y + ctlScroll.Value;

      //Get range
      double to = Math.Floor(y / 35.0);
      List<Item> range = new List<Item>();
      foreach (Node node in Root.Node.Children) GetRange(node.Item, to, to, ref range);
      Node current = range.Count > 0 ? range[0].Node : null;

      //Stop renaming (if renaming)
      if (Node.Renaming != null && !Equals(Node.Renaming, current))
        Node.Renaming.StopRenaming(false);

      foreach (object child in ctlCanvas.Children)
      {
        TreeItem item = child as TreeItem;
        if (item == null || item.Item == null) continue;

        //Keep the focus on the item being renamed
        if (Node.Renaming != null && Equals(Node.Renaming, item.Item.Node))
        {
          item.SetFocus();
          return;
        }
      }
      Focus();
    }

    private void OnPreviewMouseWheel(object sender, MouseWheelEventArgs e)
    {
      e.Handled = true;

      // The raw wheel delta is used as distance; a standard 120 notch scrolls about 3.4 rows.
      ctlScroll.Value -= e.Delta;
      Render();
    }

    /// <summary>
    /// Only Children and IsExpanded changes relayout, and none while ItemHelper is locked.
    /// </summary>
    public void OnPropertyChanged(object sender, PropertyChangedEventArgs args)
    {
      if (ItemHelper.Locked) return;
      if ((args.PropertyName == "Children") || (args.PropertyName == "IsExpanded")) Update();
    }
    /// <summary>
    /// Exceptions thrown by subscribers are logged instead of reaching the caller.
    /// </summary>
    protected void OnPropertyChanged(string propertyName)
    {
      try
      {
        if (PropertyChanged != null)
          PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
      }
      catch (Exception ex)
      {
        Log.TraceException(ex);
      }
    }
    #endregion
  }
}
