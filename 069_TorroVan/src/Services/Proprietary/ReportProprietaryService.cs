/*
 * Reads progress and results for a report identified by an MCode, forwarding each call to
 * API.Report with the connection passed to the constructor.
 */
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	internal class ReportProprietaryService : IReportService
	{
		
		private Connection dcc;
		
		public ReportProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public MReportInfo GetProgressInfo(MCode tmpthisinstance)
		{
			return API.Report.GetProgressInfo(tmpthisinstance, dcc);
		}
		
		public MReportFullInfo DownloadReport(MCode tmpthisinstance)
		{
			return API.Report.DownloadReport(tmpthisinstance, dcc);
		}
	}
}
