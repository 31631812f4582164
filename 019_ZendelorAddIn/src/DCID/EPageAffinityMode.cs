/*
 * Three page affinity modes, numbered 0 to 2. The default value 0 is ciBestRegion.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EPageAffinityMode
	{
		ciBestRegion = 0,
		ciFirstRegion = 1,
		ciLastRegion = 2,
	}
}
