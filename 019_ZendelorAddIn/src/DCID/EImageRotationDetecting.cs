/*
 * Ways to detect image rotation. default(...) is ciLines, while ciNone is 2.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EImageRotationDetecting
	{
		ciLines = 0,
		ciAnchors = 1,
		ciNone = 2,
	}
}
