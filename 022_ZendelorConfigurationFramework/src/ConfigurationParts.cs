/*
 * Names configuration parts, numbered 0 to 3, with All as 3.
 */
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	[ComVisible(false)]
	public enum ConfigurationParts
	{
		Core,
		Design,
		Bechmarks,
		All
	}
}
