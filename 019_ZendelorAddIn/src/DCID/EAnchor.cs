using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	// Enumeration for the anchor position in a scan
	[ComVisible(false)]
	public enum EAnchor
	{
		// Left-Top Anchor
		ciTopLeft = 0,
		// Right-Top Anchor
		ciTopRight = 1,
		// Left-Bottom Anchor
		ciBottomLeft = 2,
		// Right-Bottom Anchor
		ciBottomRight = 3,
	}
}
