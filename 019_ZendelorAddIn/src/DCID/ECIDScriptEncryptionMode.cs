/*
 * Holds one encryption mode, ciSEModeSimple, valued 1. The default value 0 has no name.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ECIDScriptEncryptionMode
	{
		ciSEModeSimple = 1,
	}
}
