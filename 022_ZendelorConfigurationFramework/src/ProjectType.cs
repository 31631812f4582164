/*
 * Two project types, 0 and 1; the five other members alias them.
 */
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	[ComVisible(false)]
	public enum ProjectType
	{
		Jalnevo,
		SysCfg,
		Designer = Jalnevo,
		XCE = Jalnevo,
		Server = SysCfg,
		System = SysCfg,
		XML = SysCfg
	}
}
