/*
 * Starts usage and creation reports by forwarding each description object to the matching
 * API.Stats method with the stored connection. Every method returns an MCode, the type
 * ReportProprietaryService takes to read progress and to download a report. No report data is
 * computed in this class.
 */
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	internal class StatsProprietaryService : IStatsService
	{
		
		private Connection dcc;
		
		public StatsProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		/// <summary>
		/// The method name is spelled AuthoryList and forwards to
		/// API.Stats.ComputeAuthoryListUsageReport under the same spelling.
		/// </summary>
		public MCode ComputeAuthoryListUsageReport(MAuthorityListUsageReport reportDescription) {
			return API.Stats.ComputeAuthoryListUsageReport(reportDescription, dcc);
		}
		
		public MCode ComputeThesaurusConceptUsageReport(MThesaurusConceptUsageReport reportDescription) {
			return API.Stats.ComputeThesaurusConceptUsageReport(reportDescription, dcc);
		}
		
		/// <summary>
		/// Unlike the other DCObject reports, this one takes an MDCObjectProgressionUsageReport
		/// rather than an MDCObjectUsageReport.
		/// </summary>
		public MCode ComputeDCObjectCreationReport(MDCObjectProgressionUsageReport reportDescription) {
			return API.Stats.ComputeDCObjectCreationReport(reportDescription, dcc);
		}
		
		/// <summary>
		/// The monthly, yearly and two average variants share the MDCObjectUsageReport type and
		/// differ only in the API.Stats method called.
		/// </summary>
		public MCode ComputeDCObjectMonthlyCreationReport(MDCObjectUsageReport reportDescription) {
			return API.Stats.ComputeDCObjectMonthlyCreationReport(reportDescription, dcc);
		}
		
		public MCode ComputeDCObjectYearlyCreationReport(MDCObjectUsageReport reportDescription) {
			return API.Stats.ComputeDCObjectYearlyCreationReport(reportDescription, dcc);
		}
		
		public MCode ComputeDCObjectAverageDailyCreationReport(MDCObjectUsageReport reportDescription) {
			return API.Stats.ComputeDCObjectAverageDailyCreationReport(reportDescription, dcc);
		}
		
		public MCode ComputeDCObjectAverageMonthlyCreationReport(MDCObjectUsageReport reportDescription) {
			return API.Stats.ComputeDCObjectAverageMonthlyCreationReport(reportDescription, dcc);
		}
		
		public MCode ComputeTaskReport(MTaskReport reportDescription) {
			return API.Stats.ComputeTaskReport(reportDescription, dcc);
		}
	}
}
