/*
 * Splitter modes for verify: default 0, horizontal 1, vertical 2.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EVerifySplitterMode
	{
		ciSplitterDefault = 0,
		ciSplitterHorizontal = 1,
		ciSplitterVertical = 2,
	}
}
