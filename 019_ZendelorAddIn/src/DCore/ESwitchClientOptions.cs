/*
 * Client switch options: crNone 0 and crForceReload 1, declared without [Flags].
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum ESwitchClientOptions
	{
		crNone = 0,
		crForceReload = 1,
	}
}
