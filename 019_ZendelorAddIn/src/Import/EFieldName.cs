/*
 * Import field names. Values 0 to 6 match Import.ESignalAttribute, and eImpId is 33, unlike
 * Export's eExpId at 0.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Import
{
	[ComVisible(false)]
	public enum EFieldName
	{
		eImpCreationDate = 0,
		eImpLastModified = 1,
		eImpState = 2,
		eImpSParam1 = 3,
		eImpSParam2 = 4,
		eImpLParam1 = 5,
		eImpLParam2 = 6,
		eImpAction = 30,
		eImpDescription = 31,
		eImpClientID = 32,
		eImpId = 33,
	}
}
