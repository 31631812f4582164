// Stand-in for the Infragistics list view (Infragistics.Win.UltraWinListView) on Windows Forms: an owner-drawn
// single-column list with selection, an active item, hit testing and the activation and selection events.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinListView
{
    public enum UltraListViewStyle { Details, List, Icons, Tiles, Thumbnails }

    public class UltraListViewItem
    {
        internal UltraListView Owner;
        public UltraListViewItem(object key, object value) { Key = key as string; Value = value; }
        public string Key { get; }
        public object Value { get; set; }
        public object Tag { get; set; }
        public string Text => Value?.ToString() ?? "";
        public int Index => Owner == null ? -1 : Owner.Items.IndexOf(this);
        /// <summary>The item's row, once the list has a handle; null before.</summary>
        public UIElement UIElement => Owner != null && Owner.IsHandleCreated && Index >= 0 ? new UIElement { Rect = Owner.RowBounds(Index) } : null;
        public bool IsSelected => Owner != null && Owner.SelectedItems.Contains(this);
    }

    public class UltraListViewStateSpecificItemsCollectionBase : IEnumerable<UltraListViewItem>
    {
        protected readonly List<UltraListViewItem> List = new List<UltraListViewItem>();
        public int Count => List.Count;
        public UltraListViewItem this[int index] => List[index];
        public bool Contains(UltraListViewItem item) => List.Contains(item);
        public IEnumerator<UltraListViewItem> GetEnumerator() => List.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraListViewItemsCollection : UltraListViewStateSpecificItemsCollectionBase
    {
        private readonly UltraListView _owner;
        internal UltraListViewItemsCollection(UltraListView owner) { _owner = owner; }
        public UltraListViewItem Add(string key, object value) => Add(new UltraListViewItem(key, value));
        public UltraListViewItem Add(UltraListViewItem item) { item.Owner = _owner; List.Add(item); _owner.Invalidate(); return item; }
        public void Remove(UltraListViewItem item) { List.Remove(item); _owner.SelectedItems.Remove(item); _owner.Invalidate(); }
        public void Clear() { List.Clear(); _owner.SelectedItems.Clear(); _owner.Invalidate(); }
        public int IndexOf(UltraListViewItem item) => List.IndexOf(item);
    }

    public class UltraListViewSelectedItemsCollection : UltraListViewStateSpecificItemsCollectionBase
    {
        private readonly UltraListView _owner;
        internal UltraListViewSelectedItemsCollection(UltraListView owner) { _owner = owner; }
        public void Clear() { if (List.Count == 0) return; List.Clear(); _owner.OnSelectionChangedInternal(); }
        public void Add(UltraListViewItem item) { if (List.Contains(item)) return; List.Add(item); _owner.OnSelectionChangedInternal(); }
        internal void Remove(UltraListViewItem item) => List.Remove(item);
        internal void Set(UltraListViewItem item) { List.Clear(); if (item != null) List.Add(item); _owner.OnSelectionChangedInternal(); }
    }

    public class UltraListViewItemSettings
    {
        public Appearance ActiveAppearance { get; set; } = new Appearance();
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance HotTrackingAppearance { get; set; } = new Appearance();
        public Appearance SelectedAppearance { get; set; } = new Appearance();
        public DefaultableBoolean AllowEdit { get; set; }
        /// <summary>
        /// Hot tracking and its appearance, AllowEdit and the main column's appearance are never
        /// read in this stub, so items neither highlight under the mouse nor edit in place.
        /// </summary>
        public bool HotTracking { get; set; }
    }

    public class UltraListViewMainColumn { public Appearance ItemAppearance { get; set; } = new Appearance(); }
    public class UltraListViewListSettings { public bool MultiColumn { get; set; } = true; }

    public class ItemActivatedEventArgs : EventArgs
    {
        public ItemActivatedEventArgs(UltraListViewItem item) { Item = item; }
        public UltraListViewItem Item { get; }
    }

    public class ItemSelectionChangedEventArgs : EventArgs
    {
        public ItemSelectionChangedEventArgs(UltraListViewSelectedItemsCollection selectedItems) { SelectedItems = selectedItems; }
        public UltraListViewSelectedItemsCollection SelectedItems { get; }
    }

    public class UltraListView : Control, ISupportInitialize
    {
        private UltraListViewItem _active;

        public UltraListView()
        {
            Items = new UltraListViewItemsCollection(this);
            SelectedItems = new UltraListViewSelectedItemsCollection(this);
            SetStyle(ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
        }

        public UltraListViewItemsCollection Items { get; }
        public UltraListViewSelectedItemsCollection SelectedItems { get; }
        public Appearance Appearance { get; set; } = new Appearance();
        public UltraListViewItemSettings ItemSettings { get; } = new UltraListViewItemSettings();
        public UltraListViewMainColumn MainColumn { get; } = new UltraListViewMainColumn();
        public UltraListViewListSettings ViewSettingsList { get; } = new UltraListViewListSettings();
        /// <summary>
        /// View, BorderStyle, the group header settings and keyboard search are only stored:
        /// painting always draws one text row per item and typing searches nothing, whereas the
        /// real control lays items out by its view style.
        /// </summary>
        public UltraListViewStyle View { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public DefaultableBoolean GroupHeadersVisible { get; set; }
        public bool ShowGroups { get; set; }
        public bool AutoKeyboardSearch { get; set; }

        public event EventHandler<ItemActivatedEventArgs> ItemActivated;
        public event EventHandler<ItemSelectionChangedEventArgs> ItemSelectionChanged;

        public UltraListViewItem ActiveItem
        {
            get => _active;
            set { if (_active == value) return; _active = value; Invalidate(); if (value != null) OnItemActivated(new ItemActivatedEventArgs(value)); }
        }

        internal int RowHeight => Font.Height + 4;
        /// <summary>
        /// Rows start at the top of the client area and this stub has no scroll bar, so items below
        /// its height cannot be seen or clicked, unlike the real list, which scrolls.
        /// </summary>
        internal Rectangle RowBounds(int index) => new Rectangle(0, index * RowHeight, ClientSize.Width, RowHeight);

        public UltraListViewItem ItemFromPoint(Point point)
        {
            int i = point.Y / RowHeight;
            return point.Y >= 0 && i < Items.Count ? Items[i] : null;
        }

        protected virtual void OnItemActivated(ItemActivatedEventArgs e) => ItemActivated?.Invoke(this, e);
        protected virtual void OnItemSelectionChanged(ItemSelectionChangedEventArgs e) => ItemSelectionChanged?.Invoke(this, e);
        internal void OnSelectionChangedInternal() { Invalidate(); OnItemSelectionChanged(new ItemSelectionChangedEventArgs(SelectedItems)); }

        /// <summary>
        /// Only a left press on an item selects; this stub handles no keys, so arrow keys neither
        /// move the active item nor change the selection.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            var item = ItemFromPoint(e.Location);
            if (e.Button == MouseButtons.Left && item != null)
            {
                Focus();
                if ((ModifierKeys & Keys.Control) != 0) SelectedItems.Add(item); else SelectedItems.Set(item);
                ActiveItem = item;
            }
            base.OnMouseDown(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            for (int i = 0; i < Items.Count; i++)
            {
                var r = RowBounds(i);
                var item = Items[i];
                var app = item.IsSelected ? ItemSettings.SelectedAppearance : item == _active ? ItemSettings.ActiveAppearance : ItemSettings.Appearance;
                Color back = app.BackColor.IsEmpty ? (item.IsSelected ? SystemColors.Highlight : BackColor) : app.BackColor;
                Color fore = app.ForeColor.IsEmpty ? (item.IsSelected ? SystemColors.HighlightText : ForeColor) : app.ForeColor;
                using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
                TextRenderer.DrawText(g, item.Text, Font, r, fore, TextFormatFlags.Left | TextFormatFlags.VerticalCenter);
            }
            base.OnPaint(e);
        }

        /// <summary>
        /// Both are empty in this stub, so nothing is deferred between them.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
}
