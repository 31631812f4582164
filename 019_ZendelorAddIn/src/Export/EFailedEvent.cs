/*
 * Export events that can fail. eExpUnknown is -1, so the default value 0 reads as
 * eExpOnInitClient.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Export
{
	[ComVisible(false)]
	public enum EFailedEvent
	{
		eExpUnknown = -1,
		eExpOnInitClient = 0,
		eExpOnClenaup = 1,
		eExpOnResumeExport = 2,
		eExpOnExportBatch = 3,
		eExpFindAcceptedBatches = 4,
		eExpOnRollBack = 5,
	}
}
