using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// Contains the arguments for the cancelable event that is raised before the <see cref="EditorTool"/> enters edit mode.
    /// </summary>
    [ComVisible(true)]
    public class BeforeToolEnterEditModeEventArgs : CancelableToolEventArgs
    {
        /// <summary>
        /// Initializes a new <see cref="BeforeToolEnterEditModeEventArgs"/>
        /// </summary>
        /// <param name="editorTool"><see cref="ToolBase"/> object that raised the event</param>
        public BeforeToolEnterEditModeEventArgs(ToolBase editorTool)
            : base(editorTool)
        {
            
        }
    }
}
