/*
 * Comparison outcomes: match 0, newer 1, older 2, not defined 3.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EMatchResult
	{
		crMatch = 0,
		crNewer = 1,
		crOlder = 2,
		crNotDefined = 3,
	}
}
