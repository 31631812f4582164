using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	[Flags]
	public enum ELogMsgCategory
	{
		/// <summary>
		/// Bit flags; value 16 is unused, so categories jump from 8 to 32.
		/// </summary>
		crMsgAlways = 1,
		crMsgFatal = 2,
		crMsgError = 4,
		crMsgWarning = 8,
		crMsgWorkflow = 32,
		crMsgMonitoring = 64,
		crMsgLicensing = 128,
		crMsgVersion = 256,
		/// <summary>
		/// Debug is 1024; 512 is unused between crMsgVersion and crMsgDebug.
		/// </summary>
		crMsgDebug = 1024,
	}
}
