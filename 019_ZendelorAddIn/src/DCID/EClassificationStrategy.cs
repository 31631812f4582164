/*
 * Two classification strategies. ciDefault is 0, so it is also the default value.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EClassificationStrategy
	{
		ciDefault = 0,
		ciPageTypeSet = 1,
	}
}
