using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EFormatFieldFlag
	{
		/// <summary>
		/// Single flag switching date formatting to the American order.
		/// </summary>
		crffDateAmerican = 1,
	}
}
