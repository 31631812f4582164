/*
 * Job completion reasons: 0 is normal and 1 is a configuration error; eJobCompletionReasonOK
 * shares 0.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EJobCompletionReason
	{
		crcrNormal = 0,
		crcrConfigurationError = 1,
		// 035's spellings
		eJobCompletionReasonOK = crcrNormal,
	}
}
