/*
 * Two positioning modes, ciFix (0) and ciLineAdjust (1), hidden from COM.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EPositioning
	{
		ciFix = 0,
		ciLineAdjust = 1,
	}
}
