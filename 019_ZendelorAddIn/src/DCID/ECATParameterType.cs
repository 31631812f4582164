/*
 * Names the nine forms a CAT parameter takes, numbered 0 to 8. Each single form is followed by its
 * array or list form, as 1 then 2.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCID
{
	[ComVisible(false)]
	public enum ECATParameterType
	{
		ciValue = 0,
		ciFieldObject = 1,
		ciFieldObjectArray = 2,
		ciFieldName = 3,
		ciFieldNameList = 4,
		ciFieldValue = 5,
		ciFieldValueArray = 6,
		ciMatchparName = 7,
		ciMatchparNameArray = 8,
	}
}
