/*
 * Log message categories as [Flags] bits, hidden from COM. Categories combine with OR, as
 * crMsgError | crMsgWarning = 12. Aliases follow that reuse existing bits.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	[Flags]
	public enum ELogMsgCategory
	{
		crMsgAlways = 1,
		crMsgFatal = 2,
		crMsgError = 4,
		crMsgWarning = 8,
		/// <summary>
		/// crMsgWorkflow jumps to 32, and crMsgDebug below is 1024; no member holds 16 or 512.
		/// </summary>
		crMsgWorkflow = 32,
		crMsgMonitoring = 64,
		crMsgLicensing = 128,
		crMsgVersion = 256,
		crMsgDebug = 1024,
		/// <summary>
		/// Aliases add no new bit, so ToString on a shared value may print either name.
		/// </summary>
		csLogMsgDebug2 = crMsgDebug, // the export writers' spelling (039)
		// 035's spellings
		eDebug = crMsgDebug,
		logVerbose = crMsgDebug,
		eLogDebug = crMsgDebug,
		LMC_ADDIN_DEBUG = crMsgDebug,
		e_LOGTYPE_INFO = crMsgWorkflow,
        DEBUG_LOG = crMsgDebug, LogMsgCategoryDebug = crMsgDebug, erLMCDebug = crMsgDebug, BGD_SEPARATION_SPECIALS = crMsgDebug,
        InfoMsg = crMsgWorkflow, eInfo = crMsgWorkflow, Complentary = crMsgWorkflow, CoreConfiguration = crMsgWorkflow,
        Warning = crMsgWarning, eError = crMsgError, eLogError = crMsgError, e_LOGTYPE_ERR = crMsgError, logError = crMsgError, LMC_ADDIN_ERROR = crMsgError,
	}
}
