/*
 * Manages the target-class choices shown under one tool-strip menu item, next to a recent-items
 * list. The constructor adds a hidden placeholder item and builds an inline MRU menu on it.
 * SetStaticList then fills the menu in one of two ways, replacing whatever was built before: plain
 * entries when the count fits _maxGroupSize, or else a single combo box that holds every entry.
 * Clicks on the MRU list, the plain entries or the combo box all reach the public Click delegate
 * as a ClickEventArgs. It carries the chosen entry's tag and the manager's own tag. HideItem hides
 * one tag across the MRU list and every group, and Dispose releases the groups.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Forms;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Infragistics.Win.UltraWinExplorerBar;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.MruStripMenu;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.UI.MruStripMenu
{
    public class TargetClassCtxMenuMgr : CabService
    {
        /// <summary>
        /// Caller-supplied context object, set once in the constructor and copied into every
        /// ClickEventArgs raised by this manager.
        /// </summary>
        object _tag;
        bool _disposed = false;
        ToolStripMenuItem _menuItem;
        MruStripMenu _mruStripMenu;

        #region[Debug output]
        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        private static extern void OutputDebugString(string lpOutputString);

        /// <summary>
        /// Writes the fixed prefix and the source name, plus a newline, to the debugger output
        /// through kernel32 OutputDebugString.
        /// </summary>
        private static void safeTrace(string source, string message)
        {
            OutputDebugString("SolutionDesigner::CommonViews::CtxMenuMgr::" + source + System.Environment.NewLine);
        }
        #endregion

        #region[CabService]
        protected override string TraceSwitchName
        {
            get
            {
                return "CommonViews";
            }
        }

        protected override string TraceObjectName
        {
            get
            {
                return "CtxMenuMgr::";
            }
        }

        protected override void OnRun()
        {
            _t.trace("OnRun");
        }

        /// <summary>
        /// Read-only view of the tag given to the constructor, the same value handed out as
        /// ClickEventArgs.Tag.
        /// </summary>
        public object Tag
        {
            get
            {
                return _tag;
            }
        }

        /// <summary>
        /// Groups are released before the base service is disposed, by Dispose() only (the finalizer
        /// touches no tool-strip item). _disposed keeps repeated calls from disposing them twice.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (!_disposed && disposing)
            {
                if (_flatGroup != null)
                {
                    _flatGroup.Dispose();
                    _flatGroup = null;
                }
                if (_groups != null)
                {
                    foreach (MenuGroup grp in _groups)
                        grp.Dispose();
                    _groups = null;
                }

                _disposed = true;
            }
            // The base Dispose runs on every call, including repeated ones and finalizer calls,
            // while the group cleanup above runs at most once.
            base.Dispose(disposing);
        }
        #endregion
        /// <summary>
        /// Exposes the inline MRU menu built in the constructor, so callers can reach it directly.
        /// </summary>
        public MruStripMenu MruStripMenu
        {
            get { return _mruStripMenu; }
        }

        #region[Event handlers]
        private int _maxGroupSize;                  // maximum group size
        /// <summary>
        /// After SetStaticList at most one of _flatGroup and _groups is non-null, because each
        /// branch disposes and clears the other mode's state.
        /// </summary>
        private MenuGroup _flatGroup;               // flat menu list where number of entries <= _maxGroupSize
        private Collection<MenuGroup> _groups;      // multiple groups

        /// <summary>
        /// A public delegate field rather than an event, so every raise site null-checks it. It is
        /// raised from FireOnClick and from the MRU click handler set up in the constructor.
        /// </summary>
        public EventHandler<ClickEventArgs> Click;
        /// <summary>
        /// Shared click path for plain entries and the combo box. An MruMenuItem reports its
        /// ItemTag, while the combo box reports the Tag of its selected ComboBoxItem.
        /// </summary>
        protected void FireOnClick(object sender, EventArgs e)
        {
            if (sender is MruStripMenu.MruMenuItem) // explicit selection
            {
                MruStripMenu.MruMenuItem item = (MruStripMenu.MruMenuItem)sender;
                if (Click != null)
                    Click(sender, new ClickEventArgs(item.ItemTag, _tag));
            }
            else if (sender is ToolStripComboBox)
            {
                ToolStripComboBox comboBox = (ToolStripComboBox)sender;
                if (comboBox.SelectedItem != null && Click != null)
                {
                    ComboBoxItem item = (ComboBoxItem)comboBox.SelectedItem;
                    Click(sender, new ClickEventArgs(item.Tag, _tag));
                }
                // Selection returns to index 0, the prompt entry, after every combo click, so the
                // next open shows the prompt again. This happens even when no handler is attached.
                comboBox.SelectedIndex = 0;
            }
        }
        #endregion
        /// <summary>
        /// ItemTag identifies the chosen entry, and Tag is the owning manager's tag, letting one
        /// handler serve several managers.
        /// </summary>
        public class ClickEventArgs : EventArgs
        {
            public string ItemTag;
            public object Tag;
            public ClickEventArgs(string itemTag, object tag)
            {
                ItemTag = itemTag;
                Tag = tag;
            }
        }
        /// <summary>
        /// maxGroupSize is the largest entry count SetStaticList will show as plain menu entries;
        /// any larger list goes into a combo box.
        /// </summary>
        public TargetClassCtxMenuMgr(ToolStripMenuItem menuItem, object tag, int maxGroupSize)
        {
            _menuItem = menuItem;
            _tag = tag;
            _maxGroupSize = maxGroupSize;

            // The hidden placeholder is the anchor MruStripMenuInline is built on. It is named
            // "dummy" because the combo-width logic in MenuGroup skips items with that text.
            ToolStripMenuItem dummy = new ToolStripMenuItem("dummy");
            dummy.Visible = false;
            _menuItem.DropDownItems.Add(dummy);

            _mruStripMenu = new MruStripMenuInline(_menuItem, dummy
                , null           // fileName
                , false          // showShortName
                , 5);            // displayedFiles
            // Re-raises MRU clicks through this manager's own Click, replacing the MRU event args
            // with ones that also carry _tag.
            _mruStripMenu.Click += delegate(object ss, MruStripMenu.ClickEventArgs ee)
            {
                if (Click != null)
                    Click(ss, new ClickEventArgs(ee.ItemTag, _tag));
            };
        }

        #region  [Public methods - SetStaticList, HideItems]
        /// <summary>
        /// itemTags and itemTexts must be the same length, because Construct reads texts[i] for
        /// each tag. Tags must be distinct, since each is a dictionary key. Example: with
        /// maxGroupSize 10, eight tags become plain entries, and 25 tags become one combo box.
        /// </summary>
        public void SetStaticList(string[] itemTags, string[] itemTexts)
        {
            // _tag.ToString() is called here, so this method needs a non-null tag.
            safeTrace("SetStaticList", _tag.ToString());

            if (itemTags.Length <= _maxGroupSize) // add items directly to the parent menu
            {
                // DELETE THE GROUPS IF THEY's ALREADY EXIST
                if (_groups != null)
                {
                    foreach (MenuGroup grp in _groups)
                        grp.Dispose();
                    _groups = null;
                }
                if (_flatGroup != null)
                {
                    _flatGroup.Dispose();
                    _flatGroup = null;
                }

                // newGroup is false, so the entries go straight into the parent menu item next to
                // the MRU entries instead of into a submenu.
                _flatGroup = new MenuGroup(this, _menuItem, false, false);
                _flatGroup.AddItems(itemTags, itemTexts);
                _flatGroup.Construct();
            }
            else // show all items in a single combo box group
            {
                // DELETE THE FLAT GROUP IF THEY's ALREADY EXIST
                if (_flatGroup != null)
                {
                    _flatGroup.Dispose();
                    _flatGroup = null;
                }
                if (_groups != null)
                {
                    foreach (MenuGroup grp in _groups)
                        grp.Dispose();
                }

                _groups = new Collection<MenuGroup>();
                MenuGroup group = null;

                // Combo mode also places the combo box directly in the parent menu item. That is
                // why the group hooks the parent's DropDownOpening to size it.
                group = new MenuGroup(this, _menuItem, false, true);
                group.AddItems(itemTags, itemTexts);
                group.Construct();
                _groups.Add(group);
            }
        }
        /// <summary>
        /// Hides the tag everywhere it may appear. Inside each group the previously hidden tag is
        /// restored first, so only one tag stays hidden per group at a time.
        /// </summary>
        public void HideItem(string itemTag)
        {
            _mruStripMenu.HideItem(itemTag);
            if (_flatGroup != null)
                _flatGroup.HideItem(itemTag);
            if (_groups != null)
                foreach (MenuGroup grp in _groups)
                    grp.HideItem(itemTag);
        }
        #endregion

        #region[Privates]
        /// <summary>
        /// One set of entries built either as menu items or as a single combo box. AddItems
        /// collects tags and texts, and Construct turns them into controls, so it must run after
        /// them.
        /// </summary>
        private class MenuGroup
        {
            private const string csPseudoComboItemTag = "@@@\\###";

            private TargetClassCtxMenuMgr _mgr;
            private ToolStripMenuItem _groupMenuItem;
            private bool _useComboBox;
            private ToolStripComboBox _tscb;
            /// <summary>
            /// Maps tag to menu item in plain mode; the combo-mode map holds every ComboBoxItem,
            /// including the prompt entry.
            /// </summary>
            private Dictionary<string, MruStripMenuInline.MruMenuItem> _dcItems;
            private Dictionary<string, ComboBoxItem> _cbItems;

            private List<string> _itemTags;
            private List<string> _itemTexts;

            /// <summary>
            /// Tags currently hidden. In combo mode the values are null, because hiding there
            /// removes the ComboBoxItem instead of disabling a menu item.
            /// </summary>
            private Dictionary<string, MruStripMenuInline.MruMenuItem> _hiddenItems;

            public MenuGroup(TargetClassCtxMenuMgr mgr, ToolStripMenuItem parentMenuItem, bool newGroup, bool useComboBox)
            {
                _dcItems = new Dictionary<string, MruStripMenuInline.MruMenuItem>();
                _cbItems = new Dictionary<string, TargetClassCtxMenuMgr.ComboBoxItem>();
                _itemTags = new List<string>();
                _itemTexts = new List<string>();
                _hiddenItems = new Dictionary<string, MruStripMenuInline.MruMenuItem>();

                _mgr = mgr;
                if (useComboBox)
                {
                    _useComboBox = true;
                    _groupMenuItem = parentMenuItem;
                    _groupMenuItem.DropDownOpening += _groupMenuItem_DropDownOpening;
                }
                else
                {
                    if (newGroup)
                    { // create new group
                        _groupMenuItem = new ToolStripMenuItem();
                        parentMenuItem.DropDownItems.Add(_groupMenuItem);
                    }
                    else // use parent menu item
                    {
                        _groupMenuItem = parentMenuItem;
                    }
                }
            }

            /// <summary>
            /// Widens the combo box to match the menu when it opens. It uses the first item that is
            /// not the combo, not the placeholder and wider than 200 pixels, and sets the combo 50
            /// pixels narrower. Example: a 320-pixel item gives a 270-pixel combo.
            /// </summary>
            void _groupMenuItem_DropDownOpening(object sender, EventArgs e)
            {
                if (_tscb == null) return;
                // A count of one means only the hidden placeholder is present, so there is nothing
                // to measure against.
                if (_groupMenuItem.DropDownItems.Count > 1)// exclude dummy_item
                {
                    foreach (ToolStripItem item in _groupMenuItem.DropDownItems)
                    {
                        if (item is ToolStripComboBox || 
                            item.Text == "dummy" || 
                            item.Width <= 200) continue;

                        if (_tscb.Width != item.Width - 50) _tscb.Width = item.Width - 50;
                        break;
                    }
                }
            }

            #region[Constuctors/Destructor]
            internal void Construct()
            {
                // Snapshots the collected tags and texts, so entries added later through AddItem
                // are not shown until Construct runs again.
                string[] tags = _itemTags.ToArray();
                string[] texts = _itemTexts.ToArray();

                if (_useComboBox)
                {
                    _tscb = new ToolStripComboBox();
                    _tscb.AutoSize = false;
                    _tscb.Width = 200;
                    _tscb.MaxDropDownItems = 20;
                    _tscb.AutoCompleteMode = AutoCompleteMode.Suggest;
                    _tscb.AutoCompleteSource = AutoCompleteSource.ListItems;
                    _tscb.DropDownStyle = ComboBoxStyle.DropDownList;
                    _tscb.ToolTipText = "Select a target class and press enter to complete the operation";

                    ComboBoxItem item;
                    // The prompt entry comes first and is selected, so the list opens showing the
                    // hint. Its tag is filtered out by the click and key handlers, so choosing it
                    // raises nothing.
                    item = new ComboBoxItem(csPseudoComboItemTag, "Select a target class and press enter ...");
                    _cbItems.Add(csPseudoComboItemTag, item);
                    _tscb.Items.Add(item);
                    _tscb.SelectedIndex = 0;

                    for (int i = 0; i < tags.Length; i++)
                    {
                        item = new ComboBoxItem(tags[i], texts[i]);
                        _cbItems.Add(tags[i], item);
                        _tscb.Items.Add(item);
                    }

                    _tscb.KeyDown += _tscb_KeyDown;
                    _tscb.Click += _tscb_Click;
                    _groupMenuItem.DropDownItems.Add(_tscb);
                    // Disposed with its menu item, not left to the finalizer thread.
                    _groupMenuItem.Disposed += delegate { _tscb.Dispose(); };
                    if (_groupMenuItem != _mgr._menuItem)
                        _groupMenuItem.Text = "Select class ...";
                }
                else
                {
                    MruStripMenuInline.MruMenuItem[] menuItems = new MruStripMenuInline.MruMenuItem[tags.Length];
                    for (int i = 0; i < tags.Length; i++)
                    {
                        MruStripMenuInline.MruMenuItem tsmi = new MruStripMenuInline.MruMenuItem(tags[i], texts[i], _mgr.FireOnClick);
                        _dcItems.Add(tags[i], tsmi);
                        menuItems[i] = tsmi;
                    }
                    _groupMenuItem.DropDownItems.AddRange(menuItems);
                    if (_groupMenuItem != _mgr._menuItem)
                        _groupMenuItem.Text = string.Format("{0} .. {1}", texts[0], texts[texts.Length - 1]);
                }
            }

            /// <summary>
            /// Ignores clicks that only open or close the drop-down and clicks on the prompt entry.
            /// A null selection still goes through, but FireOnClick then raises nothing.
            /// </summary>
            void _tscb_Click(object sender, EventArgs e)
            {
                ComboBoxItem selected = _tscb.SelectedItem as ComboBoxItem;
                if (!_tscb.ComboBox.DroppedDown && (selected == null || selected.Tag != csPseudoComboItemTag))
                    _mgr.FireOnClick(sender, e);
            }

            void _tscb_KeyDown(object sender, KeyEventArgs e)
            {
                // Enter on a closed list with a real, non-empty entry calls PerformClick, so the
                // choice travels the same path as a mouse click through _tscb_Click.
                if (!_tscb.ComboBox.DroppedDown && e.KeyCode == Keys.Return && _tscb.SelectedItem != null)
                {
                    ComboBoxItem item = _tscb.SelectedItem as ComboBoxItem;
                    if (item != null && !string.IsNullOrEmpty(item.Text) && item.Tag != csPseudoComboItemTag)
                        _tscb.PerformClick();
                }
            }
            #endregion

            public void AddItems(string[] itemTags, string[] itemTexts)
            {
                _itemTags.AddRange(itemTags);
                _itemTexts.AddRange(itemTexts);
            }
            /// <summary>
            /// Returns the new entry count, which is the one-based position of the added entry.
            /// </summary>
            public int AddItem(string itemTag, string itemText)
            {
                _itemTags.Add(itemTag);
                _itemTexts.Add(itemText);
                return _itemTags.Count;
            }
            #region[Hide/Restore methods]
            public void HideItem(string itemTag)
            { // item order is not important
                // Hiding the tag that is already the only hidden one is skipped. Any other call
                // first brings back every hidden entry, so at most the newest tag stays hidden.
                if (_hiddenItems.Count == 1 && _hiddenItems.ContainsKey(itemTag))
                    return; // already hiden
                RestoreAllItems();

                if (_useComboBox)
                {
                    if (_cbItems.ContainsKey(itemTag))
                    {
                        _tscb.Items.Remove(_cbItems[itemTag]);
                        if (!_hiddenItems.ContainsKey(itemTag)) _hiddenItems.Add(itemTag, null);
                    }
                }
                else
                {
                    foreach (KeyValuePair<string, MruStripMenuInline.MruMenuItem> kv in _dcItems)
                        if (kv.Value.ItemTag == itemTag)
                        {
                            kv.Value.Enabled = false;
                            if (!_hiddenItems.ContainsKey(itemTag)) _hiddenItems.Add(itemTag, kv.Value);
                        }
                }
            }

            /// <summary>
            /// Combo mode rebuilds the list from every stored ComboBoxItem, the prompt included;
            /// plain mode re-enables each disabled menu item and empties the hidden set.
            /// </summary>
            public void RestoreAllItems()
            {
                if (_hiddenItems.Count < 1)
                    return;
                if (_useComboBox)
                {
                    _tscb.Items.Clear();
                    ComboBoxItem[] ii = new ComboBoxItem[_cbItems.Count];
                    _cbItems.Values.CopyTo(ii, 0);
                    _tscb.Items.AddRange(ii);
                }
                else
                {
                    foreach (KeyValuePair<string, MruStripMenuInline.MruMenuItem> kv in _hiddenItems)
                        kv.Value.Enabled = true;
                    _hiddenItems.Clear();
                }
            }
            #endregion
            /// <summary>
            /// When the group lives in the manager's own menu item, only the items it added are
            /// removed and disposed, so the MRU entries and the placeholder survive. A separate
            /// submenu item is disposed whole instead.
            /// </summary>
            public void Dispose()
            {
                if (_groupMenuItem == _mgr._menuItem)
                {
                    if (_useComboBox)
                    {
                        _groupMenuItem.DropDownOpening -= _groupMenuItem_DropDownOpening;
                        _groupMenuItem.DropDownItems.Remove(_tscb);
                        _tscb.Dispose();
                    }
                    else
                        foreach (KeyValuePair<string, MruStripMenuInline.MruMenuItem> kv in _dcItems)
                        {
                            _groupMenuItem.DropDownItems.Remove(kv.Value);
                            kv.Value.Dispose();
                        }
                }
                else
                    _groupMenuItem.Dispose();
            }
        } //--!class MenuGroup
        /// <summary>
        /// Combo-box entry whose ToString returns Text, which is what the combo box displays; Tag
        /// is the value reported on click.
        /// </summary>
        private class ComboBoxItem
        {
            public string Text;
            public string Tag;
            public ComboBoxItem(string tag, string text)
            {
                Tag = tag; Text = text;
            }
            public override string ToString()
            {
                return Text;
            }
        }
        #endregion
    } //--!class TargetClassCtxMenuMgr
} //--!ns
