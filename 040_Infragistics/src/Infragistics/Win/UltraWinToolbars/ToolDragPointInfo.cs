/*
 * Records the state of a single tool drag at one point. It holds the point, the virtual tool under
 * it, the virtual tool that holds the insertion mark, which end the mark is drawn at, and flags
 * for being over the dragged tool, over a no-drop zone, or cancelled. There is no logic here:
 * callers write and read every value through the properties, so each value means only what the
 * code that sets it makes it mean.
 */
using System.Drawing;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Simple class to store the info when dragging.
    /// </summary>
    internal class ToolDragPointInfo
    {
        #region Fields

        private VirtualTool vtoolUnderDragPoint;
        private VirtualTool vtoolContainingInsertionPoint;
        private bool drawInsertionPointAtFarEnd;
        private bool isOverToolBeingDragged;
        private bool isOverNoDropZone;
        private bool dragCancelled;
        /// <summary>
        /// Starts as Point.Empty, (0,0), until a caller assigns a point; the VirtualTool fields
        /// start null and the flags start false.
        /// </summary>
        private Point dragPoint = Point.Empty;

        #endregion //Fields

        #region Constructor

        /// <summary>
        /// Sets nothing, so every field keeps its initializer or its default until a property
        /// setter runs.
        /// </summary>
        internal ToolDragPointInfo()
        {
        }

        #endregion //Constructor

        #region Properties

        internal bool DragCancelled
        {
            get { return this.dragCancelled; }
            set { this.dragCancelled = value; }
        }

        internal Point DragPoint
        {
            get { return this.dragPoint; }
            set { this.dragPoint = value; }
        }

        internal bool DrawInsertionPointAtFarEnd
        {
            get { return this.drawInsertionPointAtFarEnd; }
            set { this.drawInsertionPointAtFarEnd = value; }
        }

        internal bool IsOverNoDropZone
        {
            get { return this.isOverNoDropZone; }
            set { this.isOverNoDropZone = value; }
        }

        internal bool IsOverToolBeingDragged
        {
            get { return this.isOverToolBeingDragged; }
            set { this.isOverToolBeingDragged = value; }
        }

        internal VirtualTool VToolUnderDragPoint
        {
            get { return this.vtoolUnderDragPoint; }
            set { this.vtoolUnderDragPoint = value; }
        }

        internal VirtualTool VToolContainingInsertionPoint
        {
            get { return this.vtoolContainingInsertionPoint; }
            set { this.vtoolContainingInsertionPoint = value; }
        }

        #endregion //Properties
    }
}
