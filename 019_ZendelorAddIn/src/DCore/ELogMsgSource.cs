/*
 * Log message sources, one [Flags] bit each from 1 to 256, hidden from COM. Sources combine with
 * OR, as crMsgSrcScript | crMsgSrcExtender = 96.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	[Flags]
	public enum ELogMsgSource
	{
		crMsgSrcController = 1,
		crMsgSrcComponent = 2,
		crMsgSrcConnector = 4,
		crMsgSrcValidator = 8,
		crMsgSrcScriptManager = 16,
		crMsgSrcScript = 32,
		crMsgSrcExtender = 64,
		crMsgSrcDocHandler = 128,
		crMsgSrcSuperDoc = 256,
		/// <summary>
		/// Each alias reuses an existing bit, so it adds no new source value.
		/// </summary>
		csLogMsgSrc_AddIn = crMsgSrcComponent, // the export writers' spelling (039),
		// 035's spellings
		LMS_ADDIN = crMsgSrcComponent, MsgSourceCOM = crMsgSrcComponent, erLMSAddIn = crMsgSrcComponent, eBooster = crMsgSrcScript, eScript2 = crMsgSrcScript, e_CI_RULE = crMsgSrcScript, logSuperDoc = crMsgSrcSuperDoc,
	}
}
