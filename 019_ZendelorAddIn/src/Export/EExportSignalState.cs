/*
 * Export signal states 0 to 6, in declaration order. eExpNoState is 0 and therefore the default.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
	[ComVisible(false)]
	public enum EExportSignalState
	{
		eExpNoState = 0,
		eExpPreparing = 1,
		eExpExporting = 2,
		eExpExported_No_Committed = 3,
		eExpExported = 4,
		eExpAccepted = 5,
		eExpPurged = 6,
	}
}
