/*
 * Event-argument classes for explorer-bar item events: plain and cancelable notifications, leaving
 * text edit mode, dragging over a target group, and completing a drop. Each class exposes the
 * affected item read-only, and the cancelable ones inherit Cancel from CancelEventArgs. The
 * drag-over arguments let a handler change AllowDrop, DragAction and DragCursor, but not the
 * target group or the coordinates. After the drop, the arguments report the action and the group
 * the item came from, as the raiser supplied them.
 */
namespace Infragistics.Win.UltraWinExplorerBar
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ItemEventArgs : System.EventArgs
    {
        private UltraExplorerBarItem item;

        public ItemEventArgs(UltraExplorerBarItem item)
        {
            this.item = item;
        }

        public UltraExplorerBarItem Item
        {
            get
            {
                return item;
            }
        }
    }

    /// <summary>
    /// The constructor without a cancel argument leaves Cancel at its default of false, while the
    /// other passes cancel to the base.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableItemEventArgs : System.ComponentModel.CancelEventArgs
    {
        private UltraExplorerBarItem item;

        public CancelableItemEventArgs(UltraExplorerBarItem item)
        {
            this.item = item;
        }

        public CancelableItemEventArgs(UltraExplorerBarItem item, bool cancel) : base(cancel)
        {
            this.item = item;
        }

        public UltraExplorerBarItem Item
        {
            get
            {
                return item;
            }
        }
    }

    /// <summary>
    /// Assigns Cancel after the implicit base constructor instead of passing it to base, which
    /// gives the same result as the other cancelable classes.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableItemExitingEditModeEventArgs : System.ComponentModel.CancelEventArgs
    {
        private UltraExplorerBarItem item;
        /// <summary>
        /// Always overwritten by the constructor, so EditedText can be null if the raiser passes
        /// null.
        /// </summary>
        private string editedText = string.Empty;

        public CancelableItemExitingEditModeEventArgs(UltraExplorerBarItem item, bool cancel, string editedText)
        {
            this.item = item;
            Cancel = cancel;
            this.editedText = editedText;
        }

        /// <summary>
        /// A handler can replace the text passed to the constructor by setting this property.
        /// </summary>
        public string EditedText
        {
            get
            {
                return editedText;
            }
            set
            {
                editedText = value;
            }
        }

        public UltraExplorerBarItem Item
        {
            get
            {
                return item;
            }
        }
    }

    /// <summary>
    /// Describes an item drag in progress over TargetGroup, which is a group rather than an item.
    /// AllowDrop, DragAction and DragCursor are the writable parts a handler can answer with.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ItemDragOverEventArgs : System.EventArgs
    {
        private UltraExplorerBarItem item;
        private UltraExplorerBarGroup targetGroup;
        /// <summary>
        /// These initial values (true, Move, Cursors.Default, Point.Empty) are all overwritten by
        /// the constructor arguments.
        /// </summary>
        private bool allowDrop = true;
        private ItemDragAction dragAction = ItemDragAction.Move;
        private System.Windows.Forms.Cursor dragCursor = System.Windows.Forms.Cursors.Default;
        private System.Drawing.Point dragPoint = System.Drawing.Point.Empty;

        public ItemDragOverEventArgs(UltraExplorerBarItem item, bool allowDrop, ItemDragAction dragAction, System.Windows.Forms.Cursor dragCursor, System.Drawing.Point dragPoint, UltraExplorerBarGroup targetGroup)
        {
            this.item = item;
            this.allowDrop = allowDrop;
            this.dragAction = dragAction;
            this.dragCursor = dragCursor;
            this.dragPoint = dragPoint;
            this.targetGroup = targetGroup;
        }

        public bool AllowDrop
        {
            get
            {
                return allowDrop;
            }
            set
            {
                allowDrop = value;
            }
        }

        /// <summary>
        /// Writable alongside AllowDrop and DragCursor, so a handler can change the action reported
        /// for this drag.
        /// </summary>
        public ItemDragAction DragAction
        {
            get
            {
                return dragAction;
            }
            set
            {
                dragAction = value;
            }
        }

        public System.Windows.Forms.Cursor DragCursor
        {
            get
            {
                return dragCursor;
            }
            set
            {
                dragCursor = value;
            }
        }

        public UltraExplorerBarItem Item
        {
            get
            {
                return item;
            }
        }

        public UltraExplorerBarGroup TargetGroup
        {
            get
            {
                return targetGroup;
            }
        }

        /// <summary>
        /// X and Y expose the components of the dragPoint passed to the constructor and cannot be
        /// changed.
        /// </summary>
        public int X
        {
            get
            {
                return dragPoint.X;
            }
        }

        public int Y
        {
            get
            {
                return dragPoint.Y;
            }
        }
    }

    /// <summary>
    /// Reports a completed item drop. The item and OriginalGroup are read-only, while DragAction
    /// starts from the constructor argument and can be reassigned by a handler.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class ItemDroppedEventArgs : System.EventArgs
    {
        private UltraExplorerBarItem item;
        private UltraExplorerBarGroup originalGroup;
        private ItemDragAction dragAction = ItemDragAction.Move;

        public ItemDroppedEventArgs(UltraExplorerBarItem item, ItemDragAction dragAction, UltraExplorerBarGroup originalGroup)
        {
            this.item = item;
            this.dragAction = dragAction;
            this.originalGroup = originalGroup;
        }

        public ItemDragAction DragAction
        {
            get
            {
                return dragAction;
            }
            set
            {
                dragAction = value;
            }
        }

        public UltraExplorerBarItem Item
        {
            get
            {
                return item;
            }
        }

        public UltraExplorerBarGroup OriginalGroup
        {
            get
            {
                return originalGroup;
            }
        }
    }
}
