/*
 * Export script results. Success is 0 here, but eSuccess is 1 in EImportScriptResult.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
	[ComVisible(false)]
	public enum EExportScriptResult
	{
		esuccess = 0,
		eRetryLater = 1,
		eFailed = 2,
		eSendToSupervisor = 101,
		eSendToTrash = 102,
	}
}
