/*
 * Draws one row of the designer tree for an Item, with indentation, highlight, icon, name or
 * rename box, and chevron, and turns mouse, keyboard and automation input into changes of the
 * item's selection, expansion and renaming flags. Set binds the row to an item and subscribes
 * OnPropertyChanged to it, and Free removes that subscription. Every visual change goes through
 * Refresh, which marshals to the dispatcher thread. Selection is coordinated with the static
 * NodeSelection: its first node gets the strong highlight, and its Preview holds a click that is
 * deferred from mouse down until mouse up.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Automation.Peers;
using System.Windows.Automation.Provider;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using IPSxCore;
using Control = System.Windows.Controls.Control;
using Next;
using Colors = System.Windows.Media.Colors;
using Keyboard = System.Windows.Input.Keyboard;
using Size = System.Windows.Size;
using ToggleButton = System.Windows.Controls.Primitives.ToggleButton;

namespace IPSxDesigner {
    /// <summary>
    /// Exposes the row to UI Automation through the selection-item and expand-collapse patterns,
    /// reading and writing the row's Item flags directly.
    /// </summary>
    public class TreeItemAutomationPeer : FrameworkElementAutomationPeer, ISelectionItemProvider, IExpandCollapseProvider {
        private readonly TreeItem _treeItem;

        public TreeItemAutomationPeer(TreeItem treeItem) : base(treeItem) {
            _treeItem = treeItem;
        }

        public override object GetPattern(PatternInterface patternInterface) {
            // The peer implements both patterns itself, so it returns itself for either request.
            if (patternInterface == PatternInterface.SelectionItem || patternInterface == PatternInterface.ExpandCollapse)
                return this;
            return base.GetPattern(patternInterface);
        }

        protected override string GetClassNameCore() {
            return "TreeItem";
        }

        protected override AutomationControlType GetAutomationControlTypeCore() {
            return AutomationControlType.Custom;
        }

        public IRawElementProviderSimple SelectionContainer => _treeItem.SelectionContainer;
        public bool IsSelected => _treeItem.Item.IsSelected;

        public void AddToSelection() {
            _treeItem.Item.IsSelected = true;
            // Unlike RemoveFromSelection, adding also passes the item to ItemHelper.SelectItem
            // with its default click count.
            ItemHelper.SelectItem(_treeItem, _treeItem.Item);
        }

        public void RemoveFromSelection() {
            _treeItem.Item.IsSelected = false;
        }

        /// <summary>
        /// Select toggles the selection: on a selected item it deselects, and on an unselected one
        /// it selects.
        /// </summary>
        public void Select() {
            if (_treeItem.Item.IsSelected)
                RemoveFromSelection();
            else
                AddToSelection();
        }

        public ExpandCollapseState ExpandCollapseState => _treeItem.Item.IsExpanded
            ? ExpandCollapseState.Expanded
            : ExpandCollapseState.Collapsed;

        public void Expand() {
            _treeItem.Item.IsExpanded = true;
        }

        public void Collapse() {
            _treeItem.Item.IsExpanded = false;
        }
    }

    /// <summary>
    /// Interaction logic for TreeItem.xaml
    /// </summary>
    public partial class TreeItem : UserControl, IRawElementProviderSimple {
        /// <summary>
        /// These are left indents by depth: batches use 0, folders 20 and pages 50, as chosen in
        /// Refresh.
        /// </summary>
        private static readonly Thickness[] Tabs = {
            new Thickness(),
            new Thickness(20, 0, 0, 0),
            new Thickness(50, 0, 0, 0)
        };

        /// <summary>
        /// The images and brushes are static and resolved only on the first construction, so all
        /// rows share them.
        /// </summary>
        private static ImageSource _closed;
        private static ImageSource _opened;
        private static ImageSource _batch;
        private static ImageSource _folder;
        private static ImageSource _folderClosed;
        private static ImageSource _folderOpened;
        private static ImageSource _page;
        /// <summary>
        /// _brush0 is the primary color at full opacity and _brush1 the same color at 40% opacity;
        /// Refresh chooses between them for hover and selection.
        /// </summary>
        private static Brush _brush0;
        private static Brush _brush1;
        private readonly TreeView _container;
        /// <summary>
        /// This is true while the pointer is over the row, and Refresh uses it to choose the hover
        /// background.
        /// </summary>
        private bool _over;

        public TreeItem(TreeView container) {
            _container = container;
            if (_closed == null) _closed = (ImageSource) FindResource("ChevronClosedImage");
            if (_opened == null) _opened = (ImageSource) FindResource("ChevronOpenedImage");
            if (_batch == null) _batch = (ImageSource) FindResource("FolderImage");
            if (_folder == null) _folder = (ImageSource) FindResource("FolderEmptyImage");
            if (_folderClosed == null) _folderClosed = (ImageSource) FindResource("FolderClosedImage");
            if (_folderOpened == null) _folderOpened = (ImageSource) FindResource("FolderOpenedImage");
            if (_page == null) _page = (ImageSource) FindResource("PageImage");
            GetBrush(ref _brush0);
            GetBrush(ref _brush1, 0.4);
            InitializeComponent();
        }

        public Item Item { get; private set; }

        /// <summary>
        /// GetBrush does nothing once the field is set. The frozen brush cannot be modified
        /// afterward, so it can be shared by every row.
        /// </summary>
        private void GetBrush(ref Brush brush, double opacity = 1.0) {
            if (brush != null) return;
            var primary = (SolidColorBrush) FindResource("PrimaryColorBrush");
            if (primary == null) return;
            brush = new SolidColorBrush(primary.Color) {Opacity = opacity};
            if (brush.CanFreeze) brush.Freeze();
        }

        #region Automation

        protected override AutomationPeer OnCreateAutomationPeer() {
            return new TreeItemAutomationPeer(this);
        }

        public IRawElementProviderSimple SelectionContainer => _container;

        protected IntPtr GetWindowHandle() {
            return IntPtr.Zero;
        }

        protected string GetName() {
            return Name;
        }

        protected void AddAutomationProperty(int propertyId, object value) {
        }

        public object GetPatternProvider(int patternId) {
            return null;
        }

        /// <summary>
        /// Only the automation Name property is answered, using the element's Name; every other
        /// property returns null.
        /// </summary>
        public object GetPropertyValue(int propertyId) {
            if (propertyId == AutomationElementIdentifiers.NameProperty.Id)
                return GetName();
            return null;
        }

        public IRawElementProviderSimple HostRawElementProvider => null;

        public ProviderOptions ProviderOptions => ProviderOptions.ServerSideProvider;

        /// <summary>
        /// Focus goes to the rename box only while the item is being renamed; otherwise the call
        /// does nothing.
        /// </summary>
        public void SetFocus() {
            if (Item.IsRenaming)
                ctlRename.Focus();
        }

        #endregion

        private void OnMouseEnter(object sender, MouseEventArgs e) {
            _over = true;
            // Entering the row shows the item's popup, and Refresh repaints the hover highlight.
            ItemHelper.OnShowPopup(this, Item);
            Refresh();
        }

        private void OnMouseLeave(object sender, MouseEventArgs e) {
            _over = false;
            ItemHelper.OnHidePopup(this, Item);
            Refresh();
        }

        private void OnPreviewMouseUp(object sender, MouseButtonEventArgs e) {
            // This finishes a click deferred by OnPreviewMouseDown: the previewed item is selected
            // with a click count of 1, and then Preview is cleared so that only one mouse up acts
            // on it.
            if (NodeSelection.Preview == null || NodeSelection.Preview.Item == null) return;
            var item = NodeSelection.Preview.Item;
            item.IsSelected = true;
            ItemHelper.SelectItem(this, item, 1);
            Refresh();
            NodeSelection.Preview = null;
        }

        private void OnPreviewMouseDown(object sender, MouseButtonEventArgs e) {
            // Clicks are ignored while the global context is scanning or exporting.
            if (GlobalContext.Instance != null && (GlobalContext.Instance.IsScanning || GlobalContext.Instance.IsExporting)) return;
            // The left button always passes this check. Other buttons pass only for a single click
            // on an unselected item with no Ctrl, LeftShift or RightShift held; for example, a
            // right click on an item that is already selected returns here and leaves the
            // selection unchanged.
            if (e.ChangedButton != MouseButton.Left && (!(!Item.IsSelected && e.ClickCount <= 1 && !Keyboard.IsKeyDown(Key.LeftCtrl) && !Keyboard.IsKeyDown(Key.LeftShift) && !Keyboard.IsKeyDown(Key.RightCtrl)) || Keyboard.IsKeyDown(Key.RightShift))) return;

            // a little complicated - i know
            if (Keyboard.IsKeyDown(Key.LeftCtrl) || Keyboard.IsKeyDown(Key.RightCtrl)) {
                // Ctrl toggles this item, and a deselected node is also removed from
                // NodeSelection.
                Item.IsSelected = !Item.IsSelected;
                ItemHelper.SelectItem(this, Item);
                if ((!Item.IsSelected)) NodeSelection.Remove(Item.Node);
                Refresh();
            }
            else if (Item.IsSelected && e.ClickCount == 1) {
                // A single click on an item that is already selected is only recorded here;
                // OnPreviewMouseUp applies it.
                NodeSelection.Preview = Item.Node;
            }
            else {
                Item.IsSelected = true;
                // Any other click selects the item, and the real click count lets ItemHelper tell
                // a double click apart.
                ItemHelper.SelectItem(this, Item, e.ClickCount);
                Refresh();
            }
        }

        private void OnVisibleChanged(object sender, DependencyPropertyChangedEventArgs e) {
            // Focus and select-all happen only when the rename box becomes visible for a node
            // whose IsRenaming flag is set.
            if (!(bool) e.NewValue) return;
            var box = sender as TextBox;
            var node = box?.DataContext as Node;
            

            if (node == null || !node.IsRenaming) return;
            box.SelectAll();
            box.Focus();
        }

        protected void OnTextChanged(object sender, KeyEventArgs e) {
            // Only the Return key ends renaming; the result of HasName on the box text, compared
            // with invariant culture, is passed to StopRenaming.
            if (e.Key != Key.Return) return;
            var box = sender as TextBox;
            var node = box?.DataContext as Node;
            node?.StopRenaming(node.HasName(box.Text, StringComparison.InvariantCulture));
        }

        protected void OnLostKeyboardFocus(object sender, RoutedEventArgs e) {
            var args = e as KeyboardFocusChangedEventArgs;
            if (args == null) return;

            var focus = args.NewFocus;
            var box = sender as TextBox;
            if (box == null) return;

            // Focus moving into a context menu does not end renaming; any other focus loss does,
            // with the same HasName check as Return.
            if (focus is ContextMenu) return;
            var node = box.DataContext as Node;
            node?.StopRenaming(node.HasName(box.Text, StringComparison.InvariantCulture));
        }

        public void Set(Item item, double width) {
            Width = width;
            Height = 35;
            Item = item;
            // Detach runs before Attach, so a row that is set again to the same item does not add
            // the handler twice.
            item.Detach(OnPropertyChanged);
            item.Attach(OnPropertyChanged);
            DataContext = item.Node;
            // The item's name becomes the automation id, so automation can find the row by name.
            SetValue(AutomationProperties.AutomationIdProperty, item.Name);
            Refresh();
        }

        public void Free() {
            // Item must already be assigned by Set, or this line throws a NullReferenceException.
            Item.Detach(OnPropertyChanged);
        }

        private void Refresh() {
            // Refresh is invoked synchronously on the dispatcher when called from another thread.
            if (!Dispatcher.CheckAccess()) {
                Dispatcher.Invoke(Refresh);
                return;
            }

            switch (Item.Type) {
                case ItemType.BATCH: {
                    ctlTabs.Margin = Tabs[0];
                    break;
                }
                case ItemType.FOLDER: {
                    ctlTabs.Margin = Tabs[1];
                    break;
                }
                default: {
                    ctlTabs.Margin = Tabs[2];
                    break;
                }
            }

            var first = NodeSelection.IsFirst(Item.Node);
            // A selected row is strong when hovered or when its node is first in NodeSelection,
            // and faint otherwise; an unselected row is strong only while hovered, else white. For
            // example, selected, not hovered and not first gives _brush1.
            if (Item.IsSelected) ctlItem.Background = _over | first ? _brush0 : _brush1;
            else ctlItem.Background = _over ? _brush0 : Brushes.White;

            ctlIcon.Node = Item.Node;
            // Newlines are removed so a multi-line name fits in the single-line row.
            ctlName.Text = Item.Name.Replace(Environment.NewLine, "");
            // White text appears only on the strongly highlighted first selected node.
            ctlName.Foreground = Item.IsSelected & first ? Brushes.White : Brushes.Black;
            ctlName.Visibility = !Item.Node.IsRenaming ? Visibility.Visible : Visibility.Collapsed;
            ctlRename.Visibility = Item.Node.IsRenaming ? Visibility.Visible : Visibility.Collapsed;
            var popup = Item.Type == ItemType.BATCH || Item.Type == ItemType.FOLDER;
            // Only batches and folders show the chevron.
            ctlChevron.Visibility = popup ? Visibility.Visible : Visibility.Collapsed;
        }

        private void OnPropertyChanged(object sender, PropertyChangedEventArgs args) {
            // While ItemHelper.Locked is set, property changes are ignored and the row is not
            // refreshed.
            if (ItemHelper.Locked) return;
            // Only these property names repaint the row. In FastMode the refresh is queued with
            // BeginInvoke and does not block the caller; otherwise it runs at once.
            if (args.PropertyName == "Name" ||
                args.PropertyName == "Layout" ||
                args.PropertyName == "IsChecked" ||
                args.PropertyName == "IsDeleted" ||
                args.PropertyName == "IsInvalid" ||
                args.PropertyName == "IsAttached" ||
                args.PropertyName == "IsDetached" ||
                args.PropertyName == "IsSelected" ||
                args.PropertyName == "IsExpanded" ||
                args.PropertyName == "IsRenaming")
                if (SystemVariables.FastMode) Dispatcher.BeginInvoke(new Action(Refresh));
                else Refresh();
        }
    }
}
