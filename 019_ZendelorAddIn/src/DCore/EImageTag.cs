/*
 * Image tags 0 to 3. crScanImage is 0 and therefore the default.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EImageTag
	{
		crScanImage = 0,
		crProcessedImage = 1,
		crColorImage = 2,
		crExtImage = 3,
	}
}
