/*
 * Region types for CID, from ciPage 0 through ciDecimal 11, plus aliases. This differs from
 * DRID.ERegionType, where 0 is riDocument and riPage is 1.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ERegionType
	{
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
		// 035's spellings
		Amount = ciAmount, ERegionType_Amount = ciAmount, RTYPE_MONEY = ciAmount, eAmountField = ciAmount,
		ERegionDate = ciDate, RTYPE_IDATE = ciDate, RT_DATE = ciDate,
		ERegionType_Numeric = ciDecimal, RTYPE_DECIMAL = ciDecimal, RT_NUMBER = ciDecimal, eNumberField = ciDecimal, eRT_Number = ciDecimal,
		/// <summary>
		/// Aliases reuse existing numbers, so a switch can take only one case per value; ftString
		/// and ciWord are both 1.
		/// </summary>
		RTYPE_STRING = ciWord, ftString = ciWord, e_rt_Text = ciWord,
		EField = ciCustomRegion, Field = ciCustomRegion, REGION_TYPE_POSTCODE = ciCustomRegion, REGION_TYPE_ZIPCODE = ciCustomRegion, ERid = ciPage, rtLocal = ciBlock,
	}
}
