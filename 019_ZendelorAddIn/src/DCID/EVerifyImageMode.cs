/*
 * Two verify image modes: ciImageDefault is 0 and ciImageStatic is 1.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EVerifyImageMode
	{
		ciImageDefault = 0,
		ciImageStatic = 1,
	}
}
