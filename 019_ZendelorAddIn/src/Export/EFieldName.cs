/*
 * Export field names 0 to 9 plus eExpAction at 20. The first ten match the numbers in
 * ESignalAttribute.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
	[ComVisible(false)]
	public enum EFieldName
	{
		eExpId = 0,
		eExpCreationDate = 1,
		eExpLastModified = 2,
		eExpState = 3,
		eExpSParam1 = 4,
		eExpSParam2 = 5,
		eExpLParam1 = 6,
		eExpLParam2 = 7,
		eExpDescription = 8,
		eExpClientID = 9,
		eExpAction = 20,
	}
}
