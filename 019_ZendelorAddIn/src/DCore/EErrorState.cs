/*
 * Document error states 0 to 13, declared without [Flags]. crNoError is 0, and esStapling shares
 * crCut's value of 13.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EErrorState
	{
		crNoError = 0,
		crExtractionError = 1,
		crFSideClassError = 2,
		crRSideClassError = 3,
		crClassError = 4,
		crScriptFailed = 5,
		crScriptRuntimeError = 6,
		crConfigError = 7,
		crSupervisor = 8,
		crResultValidationFailed = 9,
		crAttachmentError = 10,
		crUserMustApprove = 11,
		crRescan = 12,
		crCut = 13,
		// 035's spelling
		esStapling = crCut,
	}
}
