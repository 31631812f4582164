using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Contains the arguments for the event that is raised when a key is pressed over a tool.
	/// </summary>
	[ComVisible(true)]
	public class ToolKeyEventArgs : KeyEventArgs
	{
		private ToolBase tool;

		/// <summary>
		/// Initializes a new <see cref="ToolKeyEventArgs"/>
		/// </summary>
		/// <param name="tool"><see cref="ToolBase"/> object that raised the event</param>
		/// <param name="keyData">A <see cref="Keys"/> value representing the current key code and modifier flags for the event</param>
		public ToolKeyEventArgs(ToolBase tool, Keys keyData)
			: base( keyData )
		{
			// The wrapper passed in is stored. The Tool property resolves it through
			// UnderlyingTool on every read.
			this.tool = tool;
		}

		/// <summary>
		/// Returns the <see cref="ToolBase"/> that raised the event.
		/// </summary>
		public ToolBase Tool
		{
			// This returns UnderlyingTool, not the stored instance, and throws
			// NullReferenceException if a null tool was passed.
			get { return this.tool.UnderlyingTool; }
		}
	}
}
