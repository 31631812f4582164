/*
 * Date field formats: 0 is ciDFF_Default, and 1 to 4 name day-month and month-day orders with
 * four- or two-digit years.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum EVerifyDateFieldFormat
	{
		ciDFF_Default = 0,
		ciDFF_DD_MM_YYYY = 1,
		ciDFF_DD_MM_YY = 2,
		ciDFF_MM_DD_YYYY = 3,
		ciDFF_MM_DD_YY = 4,
	}
}
