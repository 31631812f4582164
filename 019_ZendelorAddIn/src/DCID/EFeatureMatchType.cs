/*
 * Five ways of matching features, numbered 0 to 4 and hidden from COM.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EFeatureMatchType
	{
		ciMatchImageSize = 0,
		ciMatchTextKey = 1,
		ciMatchTextLine = 2,
		ciMatchObjectShape = 3,
		ciMatchGreyTone = 4,
	}
}
