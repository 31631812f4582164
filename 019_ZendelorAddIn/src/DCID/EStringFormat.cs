/*
 * Ten string formats, numbered 0 to 9 and hidden from COM. The default value 0 is ciFormatDate.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EStringFormat
	{
		ciFormatDate = 0,
		ciFormatInteger = 1,
		ciFormatAmount = 2,
		ciFormatFloat = 3,
		ciFormatNumber = 4,
		ciFormatVouchertype = 5,
		ciFormatPhone = 6,
		ciFormatZipcode = 7,
		ciFormatCustom = 8,
		ciFormatMiscellaneous = 9,
	}
}
