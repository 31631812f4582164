/*
 * Horizontal alignments 0 to 3, including the either-side (2) and both-sides (3) members.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EHorizontalAlignment
	{
		ciLeft = 0,
		ciRight = 1,
		ciLeftOrRight = 2,
		ciLeftAndRight = 3,
	}
}
