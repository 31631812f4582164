/*
 * Vertical alignments: top 0, bottom 1, and ciNoVA 2. The default value is ciTop.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EVerticalAlignment
	{
		ciTop = 0,
		ciBottom = 1,
		ciNoVA = 2,
	}
}
