/*
 * Import script results 1 to 4. No member is zero, unlike Export's esuccess.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Import
{
	[ComVisible(false)]
	public enum EImportScriptResult
	{
		eSuccess = 1,
		eFailed = 2,
		eRetryLater = 3,
		eImportError = 4,
	}
}
