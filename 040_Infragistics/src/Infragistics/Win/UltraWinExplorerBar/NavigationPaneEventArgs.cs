/*
 * Event-argument classes for the navigation pane: before it collapses or expands, before its
 * flyout is displayed, and after the flyout closes. Collapse and expand share an abstract
 * cancelable base whose PreferredWidth a handler may rewrite. The flyout-displaying arguments hold
 * a preferred size and location that a handler can adjust piecemeal or as a whole. The closed
 * arguments are plain EventArgs that only report the outcome.
 */
namespace Infragistics.Win.UltraWinExplorerBar
{
    /// <summary>
    /// Shared by the collapsing and expanding arguments; PreferredWidth starts at the constructor
    /// value and can be changed by a handler along with Cancel.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public abstract class NavigationPaneExpandedStateChangingEventArgsBase : System.ComponentModel.CancelEventArgs
    {
        private int preferredWidth;

        public NavigationPaneExpandedStateChangingEventArgsBase(int preferredWidth)
        {
            this.preferredWidth = preferredWidth;
        }

        public int PreferredWidth
        {
            get
            {
                return preferredWidth;
            }
            set
            {
                preferredWidth = value;
            }
        }
    }

    /// <summary>
    /// Adds nothing to the base; having a separate type lets collapse and expand handlers be told
    /// apart.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class NavigationPaneCollapsingEventArgs : NavigationPaneExpandedStateChangingEventArgsBase
    {
        public NavigationPaneCollapsingEventArgs(int preferredWidth) : base(preferredWidth)
        {
        }
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public class NavigationPaneExpandingEventArgs : NavigationPaneExpandedStateChangingEventArgsBase
    {
        public NavigationPaneExpandingEventArgs(int preferredWidth) : base(preferredWidth)
        {
        }
    }

    /// <summary>
    /// Each constructor sets only part of the bounds, and whatever it leaves out stays Empty. For
    /// example, the Size-only constructor leaves Left and Top at 0, and the parameterless one
    /// leaves everything at 0.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class NavigationPaneFlyoutDisplayingEventArgs : System.ComponentModel.CancelEventArgs
    {
        private System.Drawing.Size preferredSize = System.Drawing.Size.Empty;
        private System.Drawing.Point preferredLocation = System.Drawing.Point.Empty;

        public NavigationPaneFlyoutDisplayingEventArgs()
        {
        }

        public NavigationPaneFlyoutDisplayingEventArgs(System.Drawing.Rectangle bounds)
        {
            preferredLocation = bounds.Location;
            preferredSize = bounds.Size;
        }

        public NavigationPaneFlyoutDisplayingEventArgs(System.Drawing.Size size)
        {
            preferredSize = size;
        }

        public NavigationPaneFlyoutDisplayingEventArgs(System.Drawing.Point location)
        {
            preferredLocation = location;
        }

        public int Width
        {
            get
            {
                return preferredSize.Width;
            }
            set
            {
                // Because preferredSize is a field, assigning its Width changes the stored struct
                // in place; through a property that returned a copy, this assignment would not
                // compile. Height, Left and Top rely on the same fact.
                preferredSize.Width = value;
            }
        }

        public int Height
        {
            get
            {
                return preferredSize.Height;
            }
            set
            {
                preferredSize.Height = value;
            }
        }

        public System.Drawing.Size PreferredSize
        {
            get
            {
                return preferredSize;
            }
            set
            {
                preferredSize = value;
            }
        }

        public int Left
        {
            get
            {
                return preferredLocation.X;
            }
            set
            {
                preferredLocation.X = value;
            }
        }

        public int Top
        {
            get
            {
                return preferredLocation.Y;
            }
            set
            {
                preferredLocation.Y = value;
            }
        }

        /// <summary>
        /// Replaces both coordinates at once, whereas Left and Top each change a single one.
        /// </summary>
        public System.Drawing.Point PreferredLocation
        {
            get
            {
                return preferredLocation;
            }
            set
            {
                preferredLocation = value;
            }
        }
    }

    /// <summary>
    /// Not cancelable: Canceled and SelectedItem only report how the flyout closed, as the raiser
    /// supplied them.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class NavigationPaneFlyoutClosedEventArgs : System.EventArgs
    {
        private UltraExplorerBarItem selectedItem;
        private bool canceled;

        public NavigationPaneFlyoutClosedEventArgs(bool canceled, UltraExplorerBarItem selectedItem)
        {
            this.canceled = canceled;
            this.selectedItem = selectedItem;
        }

        public UltraExplorerBarItem SelectedItem
        {
            get
            {
                return selectedItem;
            }
        }

        public bool Canceled
        {
            get
            {
                return canceled;
            }
        }
    }
}
