/*
 * Import states 0 to 5. eImpNoState is 0, and eImpError at 4 comes before eImpCommited at 5.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Import
{
	[ComVisible(false)]
	public enum EState
	{
		eImpNoState = 0,
		eImpScanned = 1,
		eImpImporting = 2,
		eImpImported = 3,
		eImpError = 4,
		eImpCommited = 5,
	}
}
