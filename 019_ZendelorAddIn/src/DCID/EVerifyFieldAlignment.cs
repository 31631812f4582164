/*
 * Field alignment for verify: default 0, left 1, right 2.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EVerifyFieldAlignment
	{
		ciFieldAlignDefault = 0,
		ciFieldAlignLeft = 1,
		ciFieldAlignRight = 2,
	}
}
