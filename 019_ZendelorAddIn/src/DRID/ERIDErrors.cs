/*
 * RID error codes, hidden from COM. ceNoError is 0 and the rest are negative.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
{
	[ComVisible(false)]
	public enum ERIDErrors
	{
		/// <summary>
		/// Values rise by one from -2147220864 to -2147220842 for ceInvalidCookie. That gives 23
		/// error members, each with its own value, so a raw code maps back to one name.
		/// </summary>
		ceParsingError = -2147220864,
		ceInternalError = -2147220863,
		ceItemExists = -2147220862,
		ceItemNotFound = -2147220861,
		ceItemReferenced = -2147220860,
		ceParseTagMismatch = -2147220859,
		ceEmptyName = -2147220858,
		ceTagNotFound = -2147220857,
		ceZombie = -2147220856,
		ceParseSingle = -2147220855,
		ceParseInvalidNodeType = -2147220854,
		ceParseNoNode = -2147220853,
		ceParseNoAttribute = -2147220852,
		ceNotZombie = -2147220851,
		ceAssertionFail = -2147220850,
		ceCollReadonly = -2147220849,
		ceResultTypeRO = -2147220848,
		ceInvRegTypeForTable = -2147220847,
		ceRowsExist = -2147220846,
		ceInvResultType = -2147220845,
		ceInvalidVariantType = -2147220844,
		ceGraphNoRID = -2147220843,
		ceInvalidCookie = -2147220842,
		ceNoError = 0,
	}
}
