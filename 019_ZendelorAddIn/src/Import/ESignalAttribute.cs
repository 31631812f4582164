/*
 * Import signal attributes 0 to 6, then eImpBatchId at 20, a number Import.EFieldName leaves
 * unused.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Import
{
	[ComVisible(false)]
	public enum ESignalAttribute
	{
		eImpCreationDate = 0,
		eImpLastModified = 1,
		eImpState = 2,
		eImpSParam1 = 3,
		eImpSParam2 = 4,
		eImpLParam1 = 5,
		eImpLParam2 = 6,
		eImpBatchId = 20,
	}
}
