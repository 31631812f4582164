using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ERegionType
	{
		/// <summary>
		/// Region granularity and value types; values up to eleven are shared with stored
		/// configurations.
		/// </summary>
		ciPage = 0,
		ciWord = 1,
		ciLine = 2,
		ciBlock = 3,
		ciTableRow = 4,
		ciTable = 5,
		ciSuperTable = 6,
		ciAmount = 7,
		ciDate = 8,
		ciMark = 9,
		ciCustomRegion = 10,
		ciDecimal = 11,
	}
}
