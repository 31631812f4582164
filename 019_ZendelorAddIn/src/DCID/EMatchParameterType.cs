/*
 * Match parameter targets: a table (0) or a column (1).
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EMatchParameterType
	{
		mpTable = 0,
		mpColumn = 1,
	}
}
