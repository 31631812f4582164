/*
 * Document states for statistics, numbered 0 to 12. Values 0 to 5 share numbers with EDocState.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EStatisticsDocState
	{
		crStatisticsStateNone = 0,
		crStatisticsStateScanned = 1,
		crStatisticsStateExtracted = 2,
		crStatisticsStateValidated = 3,
		crStatisticsStateApprovedByUser = 4,
		crStatisticsStateApproved = 5,
		/// <summary>
		/// From here the values part from EDocState: 6 means marked for deletion here but
		/// crStateDeleted there, and deletion itself is 12.
		/// </summary>
		crStatisticsStateMarkedForDeletion = 6,
		crStatisticsStateSupervisor = 7,
		crStatisticsStateExported = 8,
		crStatisticsStateCutted = 9,
		crStatisticsStateClientSwitch = 10,
		crStatisticsStateMarkedForRescan = 11,
		crStatisticsStateDeleted = 12,
	}
}
