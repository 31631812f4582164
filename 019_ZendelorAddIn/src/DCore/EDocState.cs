/*
 * Document states 0 to 6, with aliases. Numbers 0 to 5 match EStatisticsDocState, but 6 there is
 * crStatisticsStateMarkedForDeletion. Casting crStateDeleted therefore gives that member, not
 * crStatisticsStateDeleted (12).
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EDocState
	{
		crStateNone = 0,
		crStateScanned = 1,
		crStateExtracted = 2,
		crStateValidated = 3,
		crStateApprovedByUser = 4,
		crStateApproved = 5,
		crStateDeleted = 6,
		// spellings of the export writers (039)
		Deleted = crStateDeleted, edsDeleted = crStateDeleted, dsDeleted = crStateDeleted, csDocDeleted = crStateDeleted,
		// 035's spellings
		eDocStateChecked = crStateValidated, eDocStateReported = crStateApproved, eDocStateDeleted = crStateDeleted, e_ds_Deleted = crStateDeleted, sDeleted = crStateDeleted,
	}
}
