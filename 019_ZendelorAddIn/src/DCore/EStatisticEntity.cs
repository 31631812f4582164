/*
 * Statistics entities 0 to 4: box, batch, unit, document and field, in that order. Box is the
 * default.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EStatisticEntity
	{
		crStatisticsEntityBox = 0,
		crStatisticsEntityBatch = 1,
		crStatisticsEntityUnit = 2,
		crStatisticsEntityDocument = 3,
		crStatisticsEntityField = 4,
	}
}
