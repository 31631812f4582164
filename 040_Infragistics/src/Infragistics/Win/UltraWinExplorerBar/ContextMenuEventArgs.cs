/*
 * Event-argument classes that the explorer bar hands to handlers before it shows a context menu,
 * the navigation-pane context menu or the navigation pane options dialog. Each class derives from
 * CancelEventArgs, so a handler can set Cancel to stop the display. Each one also exposes the menu
 * or dialog as a settable property, so the handler can substitute its own. The two menu classes
 * can classify a menu item by its MergeOrder. Their ResetMenu method gets a freshly reset default
 * menu from the explorer bar, which the handler can then assign back to the menu property.
 */
namespace Infragistics.Win.UltraWinExplorerBar
{
    /// <summary>
    /// Carries the menu for a click in one area of the explorer bar, together with the group and
    /// item that the raiser supplies. ClickArea and ContextMenu are writable, so a handler can
    /// redirect the request or replace the menu outright.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableContextMenuInitializingEventArgs : System.ComponentModel.CancelEventArgs
    {
        private System.Windows.Forms.ContextMenu contextMenu;
        private UltraExplorerBarGroup group;
        private UltraExplorerBarItem item;
        private UltraExplorerBar explorerBar;
        /// <summary>
        /// The initializer value Other is always overwritten by the constructor's clickArea
        /// argument.
        /// </summary>
        private ClickArea clickArea = Infragistics.Win.UltraWinExplorerBar.ClickArea.Other;

        /// <summary>
        /// Passing cancel to the base constructor sets the initial Cancel value that handlers see.
        /// </summary>
        public CancelableContextMenuInitializingEventArgs(UltraExplorerBar explorerBar, System.Windows.Forms.ContextMenu contextMenu, ClickArea clickArea, bool cancel, UltraExplorerBarGroup group, UltraExplorerBarItem item) : base(cancel)
        {
            this.explorerBar = explorerBar;
            this.contextMenu = contextMenu;
            this.clickArea = clickArea;
            this.group = group;
            this.item = item;
        }

        public ClickArea ClickArea
        {
            get
            {
                return clickArea;
            }
            set
            {
                clickArea = value;
            }
        }

        public System.Windows.Forms.ContextMenu ContextMenu
        {
            get
            {
                return contextMenu;
            }
            set
            {
                contextMenu = value;
            }
        }

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }

        public UltraExplorerBarItem Item
        {
            get
            {
                return item;
            }
        }

        /// <summary>
        /// Classifies a menu item only by its MergeOrder, so an item a handler adds is typed by
        /// whatever MergeOrder it carries. A null menuItem throws NullReferenceException.
        /// </summary>
        public ContextMenuItemType GetMenuItemType(System.Windows.Forms.MenuItem menuItem)
        {
            return UltraExplorerBarUtility.MergeOrderToContextMenuItemType(menuItem.MergeOrder);
        }

        /// <summary>
        /// Asks the explorer bar to reset the default menu for the current ClickArea and returns
        /// the bar's menu for that area. It does not store the result in ContextMenu, so the
        /// handler must assign it. Because the switch reads the ClickArea property, a handler that
        /// changed ClickArea first gets the new area's menu: setting Item and then calling this
        /// returns ItemContextMenu. The result is null when no explorer bar was supplied or the
        /// area matches none of the four cases.
        /// </summary>
        public System.Windows.Forms.ContextMenu ResetMenu()
        {
            System.Windows.Forms.ContextMenu menu = null;
            switch (this.ClickArea)
            {
                case Infragistics.Win.UltraWinExplorerBar.ClickArea.GroupHeader:
                    if (explorerBar != null)
                    {
                        explorerBar.ResetGroupHeaderContextMenu();
                        menu = explorerBar.GroupHeaderContextMenu;
                    }
                    break;
                case Infragistics.Win.UltraWinExplorerBar.ClickArea.GroupItemArea:
                    if (explorerBar != null)
                    {
                        explorerBar.ResetGroupItemAreaContextMenu();
                        menu = explorerBar.GroupItemAreaContextMenu;
                    }
                    break;
                case Infragistics.Win.UltraWinExplorerBar.ClickArea.Item:
                    if (explorerBar != null)
                    {
                        explorerBar.ResetItemContextMenu();
                        menu = explorerBar.ItemContextMenu;
                    }
                    break;
                case Infragistics.Win.UltraWinExplorerBar.ClickArea.Other:
                    if (explorerBar != null)
                    {
                        explorerBar.ResetOtherContextMenu();
                        menu = explorerBar.OtherContextMenu;
                    }
                    break;
            }
            return menu;
        }
    }

    /// <summary>
    /// Navigation-pane counterpart of the class above: it holds a single menu instead of one per
    /// area, and handlers can read ClickArea but not write it.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableNavigationContextMenuInitializingEventArgs : System.ComponentModel.CancelEventArgs
    {
        private System.Windows.Forms.ContextMenu navigationContextMenu;
        private UltraExplorerBarGroup group;
        private UltraExplorerBar explorerBar;
        /// <summary>
        /// Stays GroupHeader until the bar calls SetClickArea, because the constructor takes no
        /// click-area argument.
        /// </summary>
        private NavigationPaneClickArea clickArea = NavigationPaneClickArea.GroupHeader;

        public CancelableNavigationContextMenuInitializingEventArgs(UltraExplorerBar explorerBar, System.Windows.Forms.ContextMenu navigationContextMenu, bool cancel, UltraExplorerBarGroup group) : base(cancel)
        {
            this.explorerBar = explorerBar;
            this.navigationContextMenu = navigationContextMenu;
            this.group = group;
        }

        public System.Windows.Forms.ContextMenu NavigationContextMenu
        {
            get
            {
                return navigationContextMenu;
            }
            set
            {
                navigationContextMenu = value;
            }
        }

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }

        public NavigationPaneClickArea ClickArea
        {
            get
            {
                return clickArea;
            }
        }

        internal void SetClickArea(NavigationPaneClickArea value)
        {
            clickArea = value;
        }

        public ContextMenuItemType GetMenuItemType(System.Windows.Forms.MenuItem menuItem)
        {
            return UltraExplorerBarUtility.MergeOrderToContextMenuItemType(menuItem.MergeOrder);
        }

        /// <summary>
        /// Same contract as the other ResetMenu: it resets and returns the bar's navigation menu
        /// without assigning NavigationContextMenu, and returns null when there is no explorer bar.
        /// </summary>
        public System.Windows.Forms.ContextMenu ResetMenu()
        {
            if (explorerBar != null)
            {
                explorerBar.ResetNavigationContextMenu();
                return explorerBar.NavigationContextMenu;
            }
            return null;
        }
    }

    /// <summary>
    /// A handler can cancel the options dialog, or swap in a different dialog instance through the
    /// settable Dialog property.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableNavigationOptionsDialogDisplayingEventArgs : System.ComponentModel.CancelEventArgs
    {
        private NavigationPaneOptionsDialog navigationPaneOptionsDialog;

        public CancelableNavigationOptionsDialogDisplayingEventArgs(NavigationPaneOptionsDialog navigationPaneOptionsDialog, bool cancel) : base(cancel)
        {
            this.navigationPaneOptionsDialog = navigationPaneOptionsDialog;
        }

        public NavigationPaneOptionsDialog Dialog
        {
            get
            {
                return navigationPaneOptionsDialog;
            }
            set
            {
                navigationPaneOptionsDialog = value;
            }
        }
    }
}
