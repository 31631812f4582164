using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
	/// <summary>
	/// Contains the arguments for the event that is raised when a key is pressed and released over a tool.
	/// </summary>
	[ComVisible(true)]
	public class ToolKeyPressEventArgs : KeyPressEventArgs
	{
		private ToolBase tool;

		/// <summary>
		/// Initializes a new <see cref="ToolKeyPressEventArgs"/>
		/// </summary>
		/// <param name="tool"><see cref="ToolBase"/> object that raised the event</param>
		/// <param name="keyChar">Character corresponding to key pressed</param>
		public ToolKeyPressEventArgs(ToolBase tool, char keyChar)
			: base( keyChar )
		{
			// The tool passed in is stored as is. Tool dereferences it on each read.
			this.tool = tool;
		}

		/// <summary>
		/// Returns the <see cref="ToolBase"/> that raised the event.
		/// </summary>
		public ToolBase Tool
		{
			// This returns UnderlyingTool rather than the stored object, and a null tool throws
			// NullReferenceException here.
			get { return this.tool.UnderlyingTool; }
		}
	}
}
