// The menu of most recently used entries that the target-class menu builds on (MruStripMenu, MruStripMenuInline,
// MruMenuItem), declared in no folder: entries carry a tag, a click reports it, an entry can be hidden.
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.MruStripMenu
{
    public class MruStripMenu
    {
        public class ClickEventArgs : EventArgs
        {
            public ClickEventArgs(string itemTag) { ItemTag = itemTag; }
            public string ItemTag { get; }
        }

        public delegate void ClickedHandler(object sender, ClickEventArgs e);

        /// <summary>A menu entry that carries its tag.</summary>
        public class MruMenuItem : ToolStripMenuItem
        {
            public MruMenuItem(string itemTag, string text, EventHandler onClick) : base(text, null, onClick) { ItemTag = itemTag; }
            public string ItemTag { get; }
        }

        protected readonly ToolStripMenuItem RecentParent;
        protected readonly List<MruMenuItem> Entries = new List<MruMenuItem>();
        protected readonly int MaxShown;

        public MruStripMenu(ToolStripMenuItem recentFileMenuItem, int maxShown)
        {
            RecentParent = recentFileMenuItem; MaxShown = maxShown;
        }

        public event ClickedHandler Click;

        protected void OnEntryClick(object sender, EventArgs e) => Click?.Invoke(sender, new ClickEventArgs(((MruMenuItem)sender).ItemTag));

        /// <summary>Disables the entry with this tag (the others are enabled again).</summary>
        public void HideItem(string itemTag)
        {
            foreach (var m in Entries) m.Enabled = m.ItemTag != itemTag;
        }
    }

    /// <summary>An MRU list shown inline in its parent menu, after an anchor entry.</summary>
    public class MruStripMenuInline : MruStripMenu
    {
        private readonly ToolStripMenuItem _anchor;

        public MruStripMenuInline(ToolStripMenuItem owningMenu, ToolStripMenuItem recentFileMenuItem, string registryKeyName, bool showShortNames, int maxShown)
            : base(owningMenu, maxShown)
        {
            _anchor = recentFileMenuItem;
        }
    }
}
