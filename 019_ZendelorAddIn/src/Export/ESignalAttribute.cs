/*
 * Signal attributes 0 to 9, matching EFieldName, then batch id, name and BLOB at 30 to 32. No
 * member here holds 20.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
	[ComVisible(false)]
	public enum ESignalAttribute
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
		eExpBatchId = 30,
		eExpBatchName = 31,
		eExpBLOB = 32,
	}
}
