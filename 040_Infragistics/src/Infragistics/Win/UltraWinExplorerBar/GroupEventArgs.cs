/*
 * Event-argument classes for explorer-bar group events: plain and cancelable notifications,
 * leaving text edit mode, dragging over a target, completing a drop, and opening in a new window.
 * Every class exposes the affected group read-only. The cancelable ones build on CancelEventArgs,
 * so the Cancel value a handler sets is visible to the raiser. Besides Cancel, the only writable
 * state is EditedText on the exit-edit-mode arguments and AllowDrop and DragCursor on the
 * drag-over arguments. The drag target, its relative position and the coordinates cannot be
 * changed.
 */
namespace Infragistics.Win.UltraWinExplorerBar
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class GroupEventArgs : System.EventArgs
    {
        private UltraExplorerBarGroup group;

        public GroupEventArgs(UltraExplorerBarGroup group)
        {
            this.group = group;
        }

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }
    }

    /// <summary>
    /// Two constructors are provided; the one without a cancel argument leaves Cancel at the
    /// CancelEventArgs default of false.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableGroupEventArgs : System.ComponentModel.CancelEventArgs
    {
        private UltraExplorerBarGroup group;

        public CancelableGroupEventArgs(UltraExplorerBarGroup group)
        {
            this.group = group;
        }

        public CancelableGroupEventArgs(UltraExplorerBarGroup group, bool cancel) : base(cancel)
        {
            this.group = group;
        }

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }
    }

    /// <summary>
    /// Unlike the other cancelable classes, this one assigns Cancel after the implicit
    /// parameterless base constructor instead of passing it to base; the resulting Cancel value is
    /// the same.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class CancelableGroupExitingEditModeEventArgs : System.ComponentModel.CancelEventArgs
    {
        private UltraExplorerBarGroup group;
        /// <summary>
        /// The empty-string initializer is always overwritten by the constructor, so EditedText is
        /// null if the raiser passes null.
        /// </summary>
        private string editedText = string.Empty;

        public CancelableGroupExitingEditModeEventArgs(UltraExplorerBarGroup group, bool cancel, string editedText)
        {
            this.group = group;
            Cancel = cancel;
            this.editedText = editedText;
        }

        /// <summary>
        /// Writable so a handler can replace the edited text that was passed to the constructor.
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

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }
    }

    /// <summary>
    /// Describes a group drag in progress. TargetGroup and TargetGroupRelativePosition say where
    /// the group would land, while AllowDrop and DragCursor carry the handler's answer back.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class GroupDragOverEventArgs : System.EventArgs
    {
        private UltraExplorerBarGroup group;
        private UltraExplorerBarGroup targetGroup;
        private GroupDropPosition targetGroupRelativePosition;
        /// <summary>
        /// Like the defaults below, this initializer is overwritten by the constructor, so handlers
        /// first see the raiser's arguments rather than true, Cursors.Default or Point.Empty.
        /// </summary>
        private bool allowDrop = true;
        private System.Windows.Forms.Cursor dragCursor = System.Windows.Forms.Cursors.Default;
        private System.Drawing.Point dragPoint = System.Drawing.Point.Empty;

        public GroupDragOverEventArgs(UltraExplorerBarGroup group, bool allowDrop, System.Windows.Forms.Cursor dragCursor, UltraExplorerBarGroup targetGroup, GroupDropPosition targetGroupRelativePosition, System.Drawing.Point dragPoint)
        {
            this.group = group;
            this.allowDrop = allowDrop;
            this.dragCursor = dragCursor;
            this.targetGroup = targetGroup;
            this.targetGroupRelativePosition = targetGroupRelativePosition;
            this.dragPoint = dragPoint;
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

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }

        public UltraExplorerBarGroup TargetGroup
        {
            get
            {
                return targetGroup;
            }
        }

        public GroupDropPosition TargetGroupRelativePosition
        {
            get
            {
                return targetGroupRelativePosition;
            }
        }

        /// <summary>
        /// X and Y split the constructor's dragPoint into its components; unlike AllowDrop and
        /// DragCursor, they are read-only.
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
    /// Reports a finished group drop; OriginalIndex is read-only and holds whatever index the
    /// raiser supplied.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class GroupDroppedEventArgs : System.EventArgs
    {
        private UltraExplorerBarGroup group;
        private int originalIndex;

        public GroupDroppedEventArgs(UltraExplorerBarGroup group, int originalIndex)
        {
            this.group = group;
            this.originalIndex = originalIndex;
        }

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }

        public int OriginalIndex
        {
            get
            {
                return originalIndex;
            }
        }
    }

    /// <summary>
    /// Carries only the group, with no way to cancel.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public class OpenInNewWindowEventArgs : System.EventArgs
    {
        private UltraExplorerBarGroup group;

        public OpenInNewWindowEventArgs(UltraExplorerBarGroup group)
        {
            this.group = group;
        }

        public UltraExplorerBarGroup Group
        {
            get
            {
                return group;
            }
        }
    }
}
