using TorroVan.LowLevel;
using TorroVan.Messages;
using System;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Report class.
    /// </summary>
    public class Report
    {
        /// <summary>
        /// The private constructor means this class cannot be instantiated, so every call goes
        /// through the static wrappers that take a Connection.
        /// </summary>
        private Report()
        {
        }

        /// <summary>
        /// Retrieves information about the progress of the report's generation.
        /// </summary>
        /// <returns></returns>
        public static MReportInfo GetProgressInfo(MCode tmpthisinstance, Connection connection)
        {
            MReportInfo __result = new MReportInfo();
            // The first argument is true for calls that act on one object identified by "objid"
            // and false for the others. The wire parameter names and types must stay aligned with
            // the server method.
            connection.CallSingle(true, "Report", "getProgressInfo", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance}, __result);
            return __result;
        }

        /// <summary>
        /// Retrieves the report.
        /// This method should only be called when the report's generation has been completed.
        /// Otherwise, generation is forced and waiting time can be very high.
        /// Call GetProgressInfo method to be sure.
        /// </summary>
        /// <returns>
        /// The report.
        /// </returns>
        public static MReportFullInfo DownloadReport(MCode tmpthisinstance, Connection connection)
        {
            MReportFullInfo __result = new MReportFullInfo();
            // This call is blocking, and if generation is unfinished the server forces it, so the
            // call can hang for a long time. Check GetProgressInfo first.
            connection.CallSingle(true, "Report", "downloadReport", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance}, __result);
            return __result;
        }
    }
}
