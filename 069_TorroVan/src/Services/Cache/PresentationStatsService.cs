/*
 * Forwards each usage-report request to the matching compute method of the wrapped stats service
 * and returns the code that service gives back, with no caching.
 */
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationStatsService : IStatsService , IService
	{
		#region Construction
		public PresentationStatsService (IStatsService statsService) 
		{
			this.statsService = statsService;
		}
		#endregion
		#region Fields
		IStatsService statsService ;
		#endregion
		#region Methods
		/// <summary>
		/// The returned MCode is the wrapped service's answer; nothing here waits for or reads the
		/// report.
		/// </summary>
		public MCode ComputeAuthoryListUsageReport(MAuthorityListUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeAuthoryListUsageReport(tmpparamreportDescription);
		}
		public MCode ComputeThesaurusConceptUsageReport(MThesaurusConceptUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeThesaurusConceptUsageReport(tmpparamreportDescription);
		}
		/// <summary>
		/// Takes MDCObjectProgressionUsageReport, while the monthly, yearly and average methods
		/// below share MDCObjectUsageReport.
		/// </summary>
		public MCode ComputeDCObjectCreationReport(MDCObjectProgressionUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeDCObjectCreationReport(tmpparamreportDescription);
		}
		/// <summary>
		/// The monthly, yearly, average daily and average monthly variants differ only in which
		/// wrapped method they call, and the argument passes through unchanged.
		/// </summary>
		public MCode ComputeDCObjectMonthlyCreationReport(MDCObjectUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeDCObjectMonthlyCreationReport(tmpparamreportDescription);
		}
		public MCode ComputeDCObjectYearlyCreationReport(MDCObjectUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeDCObjectYearlyCreationReport(tmpparamreportDescription);
		}
		public MCode ComputeDCObjectAverageDailyCreationReport(MDCObjectUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeDCObjectAverageDailyCreationReport(tmpparamreportDescription);
		}
		public MCode ComputeDCObjectAverageMonthlyCreationReport(MDCObjectUsageReport tmpparamreportDescription)
		{
			return this.statsService.ComputeDCObjectAverageMonthlyCreationReport(tmpparamreportDescription);
		}
		/// <summary>
		/// Task reports take their own description type, MTaskReport.
		/// </summary>
		public MCode ComputeTaskReport(MTaskReport tmpparamreportDescription)
		{
			return this.statsService.ComputeTaskReport(tmpparamreportDescription);
		}
		#endregion
	}
}
