/*
 * Region kinds 0 to 2. ciOptional is 0 and therefore the default.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ERegionKind
	{
		ciOptional = 0,
		ciUnlimited = 1,
		ciLimited = 2,
	}
}
