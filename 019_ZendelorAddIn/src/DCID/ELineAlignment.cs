/*
 * Line alignments numbered 0 to 4. ciIgnoreLineAlignment is 0, so an unset value reads as that
 * member.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ELineAlignment
	{
		ciIgnoreLineAlignment = 0,
		ciLeftLineAlignment = 1,
		ciRightLineAlignment = 2,
		ciLeftOrRightLineAlignment = 3,
		ciCenteredLineAlignment = 4,
	}
}
