/*
 * Format field flag: crffDateAmerican is 1, and the aliases all name 0.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EFormatFieldFlag
	{
		crffDateAmerican = 1,
		// 035's spellings
		None = 0, FFF_NONE = 0, FMT_FIELD__NORMAL = 0, eFormatDefault = 0,
	}
}
