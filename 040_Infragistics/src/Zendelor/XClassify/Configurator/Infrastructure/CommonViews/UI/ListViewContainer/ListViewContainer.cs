/*
 * A list view that sits inside a container control shown as the content of one explorer bar group,
 * copying its look from a reference list view and group. Item activation is held back until the
 * owning group is active. A left click or activation in an inactive group stores the pending
 * activation and activates the group, and the bar's ActiveGroupChanged handler then raises
 * ItemActivatedFiltered. Selection changes raise it too. A right click records the item under the
 * pointer, so that context menu clicks, raised as ExecuteCtxOp, and GetSelectedItems act on that
 * item or on the selection. Height and group size are set lazily on paint, once item UI elements
 * exist.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;

using Infragistics.Win;
using Infragistics.Win.UltraWinExplorerBar;
using Infragistics.Win.UltraWinListView;
using Appearance = Infragistics.Win.Appearance;

using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.ListViewContainer
{
    /// <summary>
    /// The constructor dereferences xbar, group, contextMenu, refGroup and refListView, so those
    /// must not be null. ddm may be null, which leaves drop disabled and the drag handlers
    /// unhooked.
    /// </summary>
    public class ListViewContainer : UltraListView
    {
        private UltraExplorerBar _xbar;
        private string _instance;
        private Action<string> _mylog;

        /// <summary>
        /// Win32 call that sends a string to an attached debugger or debug viewer.
        /// </summary>
        [DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
        static extern void OutputDebugString(string lpOutputString);

        private void safeTrace(string source, string message)
        {
            // Writes in every build configuration, unlike debugTrace.
            OutputDebugString("SolutionDesigner::CommonViews::ListViewContainer::" + source + ": " + message + Environment.NewLine);
        }

        /// <summary>
        /// Calls to this method are dropped from builds that don't define the DEBUG symbol.
        /// </summary>
        [Conditional("DEBUG")]
        private void debugTrace(string source, string message)
        {
            OutputDebugString("SolutionDesigner::CommonViews::ListViewContainer::" + source + ": " + message + Environment.NewLine);
        }

        private UltraExplorerBarGroup _group;
        private UltraExplorerBarContainerControl _container;
        private ContextMenuStrip _contextMenu;
        private DragDropManager _ddm;

        /// <summary>
        /// Public delegate fields rather than events, so callers can assign or replace them. This
        /// one is raised only through fireItemActivatedFiltered.
        /// </summary>
        public EventHandler<ItemActivatedEventArgs> ItemActivatedFiltered;
        /// <summary>
        /// Raised for context menu item clicks, and only while this container's group is active.
        /// </summary>
        public EventHandler<ExecuteCtxOpEventArgs> ExecuteCtxOp;

        private Appearance _lvItemsActiveAppearance;
        private Appearance _lvItemsInactiveAppearance;
        private bool _disposed;
        /// <summary>
        /// Activation waiting to be delivered once the group is active. It is cleared every time
        /// fireItemActivatedFiltered runs.
        /// </summary>
        private ItemActivatedEventArgs _lastItemActivatedEventArgs;
        /// <summary>
        /// True only after a right-button press in this list. It tells the context menu code to
        /// target _mouseRightClickItem instead of the selection. It is cleared by any other button
        /// press, by a menu item click, or by the menu closing without an item click.
        /// </summary>
        private bool _mouseDown;

        private void mylog(string message)
        {
        }

        public UltraExplorerBarGroup XGroup
        {
            get { return _group; }
        }

        /// <summary>
        /// The steps run in order: suspend layout, BeginInit, configure the list, put it in a new
        /// container, add the container to the bar, make it the group's content, resume, EndInit,
        /// and only then hook the bar, menu and mouse events.
        /// </summary>
        public ListViewContainer(DragDropManager ddm, UltraExplorerBar xbar, UltraExplorerBarGroup group, ContextMenuStrip contextMenu, UltraExplorerBarGroup refGroup, UltraListView refListView, Appearance activeAppearance, Appearance inactiveAppearance, string instance, Action<string> log)
        {
            _ddm = ddm;
            _xbar = xbar;
            _instance = instance;
            _mylog = log;
            _contextMenu = contextMenu;
            _lvItemsActiveAppearance = activeAppearance;
            _lvItemsInactiveAppearance = inactiveAppearance;
            _container = new UltraExplorerBarContainerControl();
            _container.SuspendLayout();

            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();

            this.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.Appearance = refListView.Appearance;
            // Drop is only switched on when a drag-drop manager is supplied, matching the handlers
            // hooked further down.
            if (_ddm != null)
            {
                this.AllowDrop = true;
            }
            this.AutoKeyboardSearch = false;
            this.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            this.ContextMenuStrip = contextMenu;

            this.GroupHeadersVisible = Infragistics.Win.DefaultableBoolean.False;
            // The list starts with the inactive appearance. _xbar_ActiveGroupChanged switches to
            // the active one when this group becomes active.
            this.ItemSettings.ActiveAppearance = _lvItemsInactiveAppearance;
            this.ItemSettings.AllowEdit = Infragistics.Win.DefaultableBoolean.False;
            this.ItemSettings.Appearance = refListView.ItemSettings.Appearance;
            this.ItemSettings.HotTracking = true;
            this.ItemSettings.HotTrackingAppearance = refListView.ItemSettings.HotTrackingAppearance;
            this.ItemSettings.SelectedAppearance = refListView.ItemSettings.SelectedAppearance;
            this.MainColumn.ItemAppearance = refListView.MainColumn.ItemAppearance;
            this.Margin = new System.Windows.Forms.Padding(0, 0, 0, 0);
            this.ShowGroups = false;
            this.Text = "ultraListView1";
            this.View = Infragistics.Win.UltraWinListView.UltraListViewStyle.List;
            this.ViewSettingsList.MultiColumn = false;

            // The container grows and shrinks with the list, so setting Height on the list drives
            // the container height used by setGroupSize.
            _container.Controls.Add(this);
            _container.AutoSize = true;
            _container.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            _xbar.Controls.Add(_container);

            _group = group;
            // ControlContainer style makes the group display _container instead of its own items.
            group.Settings.Style = Infragistics.Win.UltraWinExplorerBar.GroupStyle.ControlContainer;
            group.Container = _container;
            group.Expanded = false;
            group.Settings.AppearancesLarge.HeaderAppearance = refGroup.Settings.AppearancesLarge.HeaderAppearance;
            group.Settings.ItemAreaInnerMargins.Left = 5;
            group.Settings.AllowItemDrop = DefaultableBoolean.False;

            _container.ResumeLayout(true);

            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();

            // Every container on the same bar receives every group change, so the handler compares
            // e.Group with its own group.
            _xbar.ActiveGroupChanged += new ActiveGroupChangedEventHandler(_xbar_ActiveGroupChanged);

            _contextMenu.Closed += new ToolStripDropDownClosedEventHandler(_contextMenu_Closed);
            // Only items already in the menu at construction get the click handler.
            foreach (ToolStripItem item in _contextMenu.Items)
            {
                item.Click += new System.EventHandler(contextMenuItem_Click);
            }

            if (_ddm != null)
            {
                MouseDown += _ddm.LvcMouseDown;
                MouseMove += _ddm.LvcMouseMove;
                DragDrop += _ddm.LvcDragDrop;
                DragOver += _ddm.LvcDragOver;
            }

            UIElement e = _group.UIElement;
        }

        protected override void Dispose(bool disposing)
        {
            if (!_disposed)
            {
                _disposed = true;
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Left and Right are reported as unhandled without running the base dialog-key processing,
        /// so they are not used for dialog navigation. All other keys get the base behavior.
        /// </summary>
        protected override bool ProcessDialogKey(System.Windows.Forms.Keys keyData)
        {
            if (keyData == System.Windows.Forms.Keys.Left || keyData == System.Windows.Forms.Keys.Right)
            {
                return false;
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// _paintDone is set once the width has been fitted to the container. _heightDone is set
        /// once the list height has been computed. _paintEntered stops re-entry while sizing inside
        /// a paint.
        /// </summary>
        bool _paintDone;
        bool _heightDone;
        bool _paintEntered;

        /// <summary>
        /// Sizing is done on paint because item UI elements, needed for row height, only exist
        /// after layout. The block repeats on each paint until the container has a positive width.
        /// After that, only SetLvSize changes the height.
        /// </summary>
        protected override void OnPaint(PaintEventArgs eventArgs)
        {
            base.OnPaint(eventArgs);
            if (!_paintDone && !_paintEntered)
            {
                _paintEntered = true;
                UIElement e = _group.UIElement;
                _container.SuspendLayout();
                if (!_heightDone && Items.Count > 0)
                {
                    UltraListViewItem item = Items[0];
                    if (item.UIElement != null)
                    {
                        int h = getListViewHeight();
                        Height = h;
                        _heightDone = true;
                    }
                }
                if (_container.Width > 0)
                {
                    Width = _container.Width;
                    setGroupSize();
                    _paintDone = true;
                }
                else
                {
                    _container.ResumeLayout(true);
                }
                _container.ResumeLayout(true);
                _paintEntered = false;
            }
        }
        
        bool _groupHeightDone;

        /// <summary>
        /// Stretches the group's inner item area to the container height minus 2, for example a
        /// container 84 high gives an inner rect 82 high. The flag is set only when the rect was
        /// actually changed, so an already matching height is rechecked on later calls.
        /// </summary>
        void setGroupSize()
        {
            if (_groupHeightDone)
            {
                return;
            }
            if (_group.UIElement != null)
            {
                UIElement groupUIElement = _group.UIElement;
                UIElement innerArea = groupUIElement.GetDescendant(typeof(ItemAreaInnerUIElement));
                UIElement outerArea = groupUIElement.GetDescendant(typeof(ItemAreaOuterUIElement));
                if (innerArea != null && outerArea != null)
                {
                    ItemAreaOuterUIElement outer = (ItemAreaOuterUIElement)outerArea;
                    ItemAreaInnerUIElement inner = (ItemAreaInnerUIElement)innerArea;
                    if (inner.Rect.Height != _container.Size.Height - 2)
                    {
                        inner.Rect = new Rectangle(inner.Rect.X, inner.Rect.Y, inner.Rect.Width, _container.Size.Height - 2);
                        _groupHeightDone = true;
                    }
                }
            }
        }

        /// <summary>
        /// Requires at least one item, with Items[0].UIElement already created. It assumes every
        /// row is as tall as the first: 5 items of 20 px give 5 * 20 + 4 = 104.
        /// </summary>
        int getListViewHeight()
        {
            UltraListViewItem item = Items[0];
            return item.UIElement.Rect.Height * Items.Count + 4;
        }

        /// <summary>
        /// Public re-measure for callers after the items change. It does nothing while the list is
        /// empty or the first item has no UI element yet.
        /// </summary>
        public void SetLvSize()
        {
            if (Items.Count > 0)
            {
                UltraListViewItem item = Items[0];
                if (item.UIElement != null)
                {
                    Height = getListViewHeight();
                    setGroupSize();
                }
            }
        }

        /// <summary>
        /// When this group becomes active, the held-back activation is delivered. When another
        /// group becomes active, the selection is cleared and the inactive appearance is given the
        /// normal item background.
        /// </summary>
        void _xbar_ActiveGroupChanged(object sender, GroupEventArgs e)
        {
            if (e.Group == _group)
            {
                mylog("_xbar_ActiveGroupChanged: activated");
                ItemSettings.ActiveAppearance = _lvItemsActiveAppearance;
                // fire the item activated event that has been held back
                if (_lastItemActivatedEventArgs != null && ItemActivatedFiltered != null)
                {
                    fireItemActivatedFiltered();
                }
            }
            else
            {
                mylog("_xbar_ActiveGroupChanged: deactivated");
                SelectedItems.Clear();
                ItemSettings.ActiveAppearance = _lvItemsInactiveAppearance;
                ItemSettings.ActiveAppearance.BackColor = this.ItemSettings.Appearance.BackColor;
                // Resetting this lets the next single selection after returning to the group raise
                // ItemActivatedFiltered again, even for the same item.
                _lastFiredItemActivated = null;
            }
        }

        /// <summary>
        /// Records the delivered item so that OnItemSelectionChanged does not raise it again. The
        /// pending args are cleared even with no subscriber, so an unheard activation is dropped
        /// rather than kept.
        /// </summary>
        void fireItemActivatedFiltered()
        {
            if (ItemActivatedFiltered != null && _lastItemActivatedEventArgs != null)
            {
                _lastFiredItemActivated = _lastItemActivatedEventArgs.Item;
                ItemActivatedFiltered(this, _lastItemActivatedEventArgs);
            }
            _lastItemActivatedEventArgs = null;
        }

        /// <summary>
        /// In an active group, the args are only stored. They are delivered by the next selection
        /// change or group activation. In an inactive group nothing is stored here: the group is
        /// activated, and any pending args left by OnMouseDown are then delivered by
        /// _xbar_ActiveGroupChanged.
        /// </summary>
        protected override void OnItemActivated(ItemActivatedEventArgs e)
        {
            base.OnItemActivated(e);

            if (e.Item == null)
            {
                mylog("OnItemActivated - <null>");
            }
            else
            {
                mylog("OnItemActivated - " + e.Item.Text);
            }
            if (_group.Active)
            {
                if (e.Item != null)
                {
                    _lastItemActivatedEventArgs = e;
                }
            }
            else
            {
                _group.Active = true;
            }
        }

        /// <summary>
        /// Item last passed to ItemActivatedFiltered. It is cleared when another group becomes
        /// active.
        /// </summary>
        UltraListViewItem _lastFiredItemActivated;

        /// <summary>
        /// Pending activation args take priority. Without them, a single selected item that differs
        /// from the last delivered one gets a synthesized activation. An empty selection or several
        /// selected items never raise the event from here.
        /// </summary>
        protected override void OnItemSelectionChanged(ItemSelectionChangedEventArgs e)
        {
            base.OnItemSelectionChanged(e);
            mylog("OnItemSelectionChanged");
            dumpSelectedItems();
            if (_lastItemActivatedEventArgs != null)
            {
                fireItemActivatedFiltered();
            }
            else
            {
                if (e.SelectedItems.Count == 1 && e.SelectedItems[0] != _lastFiredItemActivated)
                {
                    // when last action was mouse down in other listview of this xbar but 
                    // not in this one, a selection will happen, so the active item of this listview 
                    // is also fired...
                    _lastItemActivatedEventArgs = new ItemActivatedEventArgs(e.SelectedItems[0]);
                    fireItemActivatedFiltered();
                }
            }
        }

        /// <summary>
        /// Builds a one-line summary. Up to 4 selected items are named one by one. With 5 or more,
        /// only the count, first and last are given: 7 items give "7 items selected: first last".
        /// </summary>
        void dumpSelectedItems()
        {
            string text = string.Empty;
            if (SelectedItems.Count == 0)
            {
                text += "    no items selected";
            }
            else
            {
                if (SelectedItems.Count < 5)
                {
                    text += "    items selected: ";
                    foreach (UltraListViewItem item in SelectedItems)
                    {
                        text += " " + item.Text;
                    }
                }
                else
                {
                    text += "    " + SelectedItems.Count.ToString() + " items selected: " + SelectedItems[0].Text + " " + SelectedItems[SelectedItems.Count - 1].Text;
                }
            }
            if (ActiveItem != null)
            {
                text += ", ActiveItem=" + ActiveItem.Text;
            }
            mylog(text);
        }        

        /// <summary>
        /// Item under the pointer at the last right-button press, or null if that press hit empty
        /// space. It is only replaced by the next right press.
        /// </summary>
        UltraListViewItem _mouseRightClickItem;

        public UltraListViewItem LastMouseRightClickItem
        {
            get { return _mouseRightClickItem; }
        }

        /// <summary>
        /// A left click in an inactive group stores the item under the pointer as the pending
        /// activation before activating the group, so the group change handler delivers it. A right
        /// click activates the group only when it lands on an item.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left)
            {
                mylog("OnMouseDown: e.Button=" + e.Button);
            }
            if (e.Button != MouseButtons.Left)
            {
                dumpSelectedItems();
            }
            if (e.Button == MouseButtons.Left && !_group.Active)
            {
                mylog("OnMouseDown: activate group");
                UltraListViewItem item = ItemFromPoint(e.Location);
                if (item != null)
                {
                    _lastItemActivatedEventArgs = new ItemActivatedEventArgs(item);
                }
                _group.Active = true;
            }
            if (e.Button == MouseButtons.Right)
            {
                _mouseDown = true;
                _mouseRightClickItem = ItemFromPoint(e.Location);
                if (_mouseRightClickItem == null)
                {
                    mylog("OnMouseDown: ItemFromPoint: (null)");
                }
                else
                {
                    mylog("OnMouseDown: ItemFromPoint: " + _mouseRightClickItem.Text);
                    if (!_group.Active)
                    {
                        mylog("OnMouseDown: activate group");
                        _group.Active = true;
                    }
                }
            }
            else
            {
                _mouseDown = false;
            }
        }

        /// <summary>
        /// An item click in an active group keeps _mouseDown, so contextMenuItem_Click can still
        /// tell that the menu came from a right press. contextMenuItem_Click clears the flag
        /// itself.
        /// </summary>
        void _contextMenu_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            if (!_group.Active)
            {
                _mouseDown = false;
            }
            else
            {
                if (e.CloseReason == ToolStripDropDownCloseReason.ItemClicked)
                {
                    return;
                }
                mylog("_contextMenu_Closed");
                _mouseDown = false;
            }
        }

        /// <summary>
        /// Called from outside this class before the menu opens. After a right press, the menu is
        /// cancelled only when no item was under the pointer. Otherwise, such as from the keyboard,
        /// it is cancelled when nothing is selected, or shown near the first selected item, offset
        /// 60 right and 20 down from its corner.
        /// </summary>
        internal void OnContextMenuOpening(CancelEventArgs e)
        {
            if (_mouseDown)
            {
                mylog("OnContextMenuOpening: _mouseDown");
                UltraListViewItem item = _mouseRightClickItem;
                if (item == null)
                {
                    mylog("  no item - canceling");
                    e.Cancel = true;
                }
                else
                {
                    mylog(" item " + item.Text);
                }
                return;
            }

            if (SelectedItems.Count == 0)
            {
                e.Cancel = true;
                return;
            }

            UltraListViewItem baseItem = SelectedItems[0];
            if (baseItem.UIElement != null)
            {
                mylog("OnContextMenuOpening: " + baseItem.UIElement.Rect.Left + " " + baseItem.UIElement.Rect.Top);
                Point point = PointToScreen(new Point(baseItem.UIElement.Rect.X, baseItem.UIElement.Rect.Top));
                _contextMenu.SetBounds(point.X, point.Y, 0, 0, BoundsSpecified.Location);
                _contextMenu.Show(this, new Point(baseItem.UIElement.Rect.X + 60, baseItem.UIElement.Rect.Y + 20));
            }
        }

        /// <summary>
        /// Only the container whose group is active reacts. After a right press on an item inside
        /// the selection, the whole selection is used. On an item outside it, the selection and
        /// active item are cleared and only that item is used. Without a right press, the current
        /// selection is used as is.
        /// </summary>
        void contextMenuItem_Click(object sender, EventArgs e)
        {
            if (!_group.Active) return;

            ToolStripItem item = sender as ToolStripItem;
            mylog("contextMenuItem_Click: " + item.Text);
            dumpSelectedItems();

            if (_mouseDown)
            {
                _mouseDown = false;
                mylog("contextMenuItem_Click: _mouseDown");

                // A right press on empty space raises no operation at all.
                if (_mouseRightClickItem == null)
                {
                    mylog("  no items");
                    return;
                }
                else
                {
                    if (SelectedItems.Count > 0)
                    {
                        if (SelectedItems.Contains (_mouseRightClickItem))
                        {
                            mylog("  SelectedItems contain the current item");
                            fireExecuteCtxOp(new ExecuteCtxOpEventArgs(item, SelectedItems));
                        }
                        else
                        {
                            mylog("  the current item is not in SelectedItems");
                            SelectedItems.Clear();
                            ActiveItem = null;
                            fireExecuteCtxOp(new ExecuteCtxOpEventArgs(item, _mouseRightClickItem));
                        }
                    }
                    else
                    {
                        mylog("  current item " + _mouseRightClickItem.Text);
                        fireExecuteCtxOp(new ExecuteCtxOpEventArgs(item, _mouseRightClickItem));
                    }
                }
            }
            else
            {
                fireExecuteCtxOp(new ExecuteCtxOpEventArgs(item, SelectedItems));
            }
        }

        void fireExecuteCtxOp(ExecuteCtxOpEventArgs args)
        {
            if (ExecuteCtxOp != null)
            {
                ExecuteCtxOp(this, args);
            }
        }

        /// <summary>
        /// The Items collection is filled when the args are built, so clearing SelectedItems
        /// afterwards, as contextMenuItem_Click does, leaves it unchanged.
        /// </summary>
        public class ExecuteCtxOpEventArgs : EventArgs
        {
            public ToolStripItem ContextMenuItem;
            public System.Collections.ObjectModel.Collection<UltraListViewItem> Items = new System.Collections.ObjectModel.Collection<UltraListViewItem>();

            public ExecuteCtxOpEventArgs (ToolStripItem menuItem , UltraListViewItem item)
            {
                Items.Add(item);
                ContextMenuItem = menuItem;
            }
            public ExecuteCtxOpEventArgs (ToolStripItem menuItem , UltraListViewStateSpecificItemsCollectionBase coll)
            {
                foreach (UltraListViewItem item in coll)
                {
                    Items.Add(item);
                }
                ContextMenuItem = menuItem;
            }
        }

        /// <summary>
        /// Applies the same precedence as the context menu. With no selection, it returns the
        /// right-clicked item, else the active item, else an empty list. A selection that doesn't
        /// contain the right-clicked item yields just that item. Otherwise it returns a copy of the
        /// selection. _mouseDown is not checked, so an item from an earlier right press still
        /// counts.
        /// </summary>
        public List<UltraListViewItem> GetSelectedItems()
        {
            List<UltraListViewItem> returned = new List<UltraListViewItem>();
            if (SelectedItems.Count == 0)
            {
                if (_mouseRightClickItem != null)
                {
                    returned.Add(_mouseRightClickItem);
                }
                else if (ActiveItem != null)
                {
                    returned.Add(ActiveItem);
                }
            }
            else
            {
                if (_mouseRightClickItem != null && !SelectedItems.Contains(_mouseRightClickItem))
                {
                    returned.Add(_mouseRightClickItem);
                }
                else
                {
                    foreach (UltraListViewItem item in SelectedItems)
                    {
                        returned.Add(item);
                    }
                }
            }
            return returned;
        }
    }
}
