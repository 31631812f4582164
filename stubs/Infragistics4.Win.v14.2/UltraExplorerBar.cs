// Stand-in for the Infragistics explorer bar (Infragistics.Win.UltraWinExplorerBar) on Windows Forms: an accordion
// of groups, each a header button above its container; one group is active (and expanded) at a time.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinExplorerBar
{
    public enum GroupStyle { Default, LargeImages, SmallImages, ControlContainer, ListView }

    public class ItemAreaInnerUIElement : UIElement { }
    public class ItemAreaOuterUIElement : UIElement { }

    public class UltraExplorerBarContainerControl : Panel { }

    public class GroupAppearances { public Appearance HeaderAppearance { get; set; } = new Appearance(); }

    /// <summary>
    /// Style, the large header appearance, the inner margins and item drop are only stored in this
    /// stub and never read by layout or drawing, whereas the real explorer bar applies them.
    /// </summary>
    public class UltraExplorerBarGroupSettings
    {
        public GroupStyle Style { get; set; }
        public GroupAppearances AppearancesLarge { get; } = new GroupAppearances();
        public Padding ItemAreaInnerMargins = new Padding(0);
        public DefaultableBoolean AllowItemDrop { get; set; }
    }

    public class UltraExplorerBarGroup
    {
        internal UltraExplorerBar Owner;
        internal readonly Button Header = new Button { Dock = DockStyle.Top, Height = 24, FlatStyle = FlatStyle.Flat, TextAlign = ContentAlignment.MiddleLeft };
        private UltraExplorerBarContainerControl _container;
        private bool _expanded = true;

        public UltraExplorerBarGroup(string key, string text) { Key = key; Text = text; Header.Click += (s, e) => Active = true; }
        public string Key { get; }
        public string Text { get => Header.Text; set => Header.Text = value; }
        public object Tag { get; set; }
        public UltraExplorerBarGroupSettings Settings { get; } = new UltraExplorerBarGroupSettings();

        public UltraExplorerBarContainerControl Container
        {
            get => _container;
            set { _container = value; if (value != null) value.Dock = DockStyle.Top; Owner?.LayoutGroups(); }
        }

        /// <summary>
        /// Expanding or collapsing raises no event in this stub; the real control raises its group
        /// expanding, expanded, collapsing and collapsed events around the change.
        /// </summary>
        public bool Expanded { get => _expanded; set { _expanded = value; Owner?.LayoutGroups(); } }

        public bool Active
        {
            get => Owner != null && Owner.ActiveGroup == this;
            set { if (value && Owner != null) Owner.ActiveGroup = this; }
        }

        /// <summary>The group on screen: its header and below it the item area (outer, with the inner area of the container).</summary>
        public UIElement UIElement
        {
            get
            {
                if (Owner == null || !Owner.IsHandleCreated) return null;
                var area = _container != null && _container.Visible ? _container.Bounds : new Rectangle(Header.Left, Header.Bottom, Header.Width, 0);
                var inner = new ItemAreaInnerUIElement { Rect = area };
                var outer = new ItemAreaOuterUIElement { Rect = area, ChildElements = { inner } };
                return new UIElement { Rect = Rectangle.Union(Header.Bounds, area), ChildElements = { outer } };
            }
        }
    }

    public class GroupEventArgs : EventArgs
    {
        public GroupEventArgs(UltraExplorerBarGroup group) { Group = group; }
        public UltraExplorerBarGroup Group { get; }
    }

    public delegate void ActiveGroupChangedEventHandler(object sender, GroupEventArgs e);

    public class UltraExplorerBarGroupsCollection : IEnumerable<UltraExplorerBarGroup>
    {
        private readonly UltraExplorerBar _owner;
        private readonly List<UltraExplorerBarGroup> _list = new List<UltraExplorerBarGroup>();
        internal UltraExplorerBarGroupsCollection(UltraExplorerBar owner) { _owner = owner; }
        public int Count => _list.Count;
        public UltraExplorerBarGroup this[int index] => _list[index];
        public UltraExplorerBarGroup this[string key] => _list.Find(g => g.Key == key);
        public UltraExplorerBarGroup Add(string key, string text) { var g = new UltraExplorerBarGroup(key, text) { Owner = _owner }; _list.Add(g); _owner.LayoutGroups(); return g; }
        public IEnumerator<UltraExplorerBarGroup> GetEnumerator() => _list.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraExplorerBar : Panel
    {
        private UltraExplorerBarGroup _active;
        public UltraExplorerBar() { Groups = new UltraExplorerBarGroupsCollection(this); AutoScroll = true; }
        public UltraExplorerBarGroupsCollection Groups { get; }
        public event ActiveGroupChangedEventHandler ActiveGroupChanged;

        public UltraExplorerBarGroup ActiveGroup
        {
            get => _active;
            set
            {
                if (_active == value) return;
                _active = value;
                if (value != null) value.Expanded = true;
                LayoutGroups();
                ActiveGroupChanged?.Invoke(this, new GroupEventArgs(value));
            }
        }

        /// <summary>Headers and containers stacked top-down in group order; a collapsed group shows only its header.</summary>
        internal void LayoutGroups()
        {
            SuspendLayout();
            var wanted = new List<Control>();
            foreach (var g in Groups)
            {
                wanted.Add(g.Header);
                g.Header.Font = new Font(Font, g == _active ? FontStyle.Bold : FontStyle.Regular);
                if (g.Container != null) { g.Container.Visible = g.Expanded; wanted.Add(g.Container); }
            }
            foreach (var c in wanted) if (!Controls.Contains(c)) Controls.Add(c);
            // docked top: the last control added to the collection is laid out first
            for (int i = 0; i < wanted.Count; i++) Controls.SetChildIndex(wanted[i], wanted.Count - 1 - i);
            ResumeLayout(true);
        }
    }
}
