using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the event that is raised when the content of a <see cref="TaskPaneTool"/> is being resized.
    /// </summary>
    [ComVisible(true)]
    public class TaskPaneToolResizeEventArgs : ToolEventArgs
    {
        private Control control;
        private Size contentAreaSize;
        /// <summary>
        /// Only newControlSize is writable. Control and contentAreaSize describe the situation and
        /// stay fixed.
        /// </summary>
        private Size newControlSize;

        /// <summary>
        /// Initializes a new <see cref="TaskPaneToolResizeEventArgs"/>
        /// </summary>
        /// <param name="tool"><see cref="TaskPaneTool"/> that is being resized.</param>
        /// <param name="control"><see cref="Control"/> that is being resized.</param>
        /// <param name="contentAreaSize">Size of the content area, the new size of the control can be at most this size.</param>
        /// <param name="newControlSize">The requested new size of the control.</param>
        public TaskPaneToolResizeEventArgs(TaskPaneTool tool, Control control, Size contentAreaSize, Size newControlSize)
            : base(tool)
        {
            this.control = control;
            this.contentAreaSize = contentAreaSize;
            this.newControlSize = newControlSize;
        }

        /// <summary>
        /// The <see cref="Control"/> that has been resized
        /// </summary>
        public Control Control
        {
            get { return this.control; }
        }

        /// <summary>
        /// The size of the content area, the new size of the control can be at most this size.
        /// </summary>
        public Size ContentAreaSize
        {
            get { return this.contentAreaSize; }
        }

        /// <summary>
        /// The requested new size of the <see cref="Control"/>, the Size can be changed in the event and the control will be resized to the value set.
        /// </summary>
        public Size NewControlSize
        {
            get { return this.newControlSize; }
            // The setter stores the value unchanged. Nothing in this class limits it to
            // ContentAreaSize, so any bound is applied by whoever reads it after the event.
            set { this.newControlSize = value; }
        }
    }

}
