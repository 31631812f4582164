/*
 * Passes progress queries and report downloads, each by code, straight to the wrapped report
 * service and caches nothing.
 */
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationReportService : IReportService , IService
	{
		#region Construction
		public PresentationReportService (IReportService reportService) 
		{
			this.reportService = reportService;
		}
		#endregion
		#region Fields
		IReportService reportService ;
		#endregion
		#region Methods
		public MReportInfo GetProgressInfo(MCode tmpthisinstance)
		{
			return this.reportService.GetProgressInfo(tmpthisinstance);
		}
		/// <summary>
		/// Each download reaches the wrapped service, because no report content is kept here.
		/// </summary>
		public MReportFullInfo DownloadReport(MCode tmpthisinstance)
		{
			return this.reportService.DownloadReport(tmpthisinstance);
		}
		#endregion
	}
}
