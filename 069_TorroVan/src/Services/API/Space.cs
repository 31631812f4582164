using TorroVan.LowLevel;
using TorroVan.Messages;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
    /// <summary>
    /// Space class.
    /// </summary>
    public class Space
    {
        /// <summary>
        /// The private constructor means this class cannot be instantiated. The wire service is
        /// "Space" although the data types are chunk types.
        /// </summary>
        private Space()
        {
        }

        /// <summary>
        /// Creates.
        /// </summary>
        /// <returns></returns>
        public static void Create(MChunkCreateData chunkData, Connection connection)
        {
            // Create returns nothing, unlike the other Create methods, so the new chunk's code
            // must be found through Search.
            connection.CallNone(true, "Space", "create", new string[] {"chunkData"}, new Type[] {typeof(MChunkCreateData)}, new IMessage[] {chunkData});
        }

        /// <summary>
        /// Search chunks.
        /// </summary>
        /// <returns></returns>
        public static IList<MChunkInfo> Search(MChunkSearchCriteria criteria, Connection connection)
        {
            IList<MChunkInfo> __result = new List<MChunkInfo>();
            connection.CallList(false, "Space", "search", new string[] {"criteria"}, new Type[] {typeof(MChunkSearchCriteria)}, new IMessage[] {criteria}, __result);
            return __result;
        }

        /// <summary>
        /// Load a chunk.
        /// </summary>
        /// <returns></returns>
        public static MChunkInfo Load(MCode id, Connection connection)
        {
            MChunkInfo __result = new MChunkInfo();
            connection.CallSingle(false, "Space", "load", new string[] {"id"}, new Type[] {typeof(MCode)}, new IMessage[] {id}, __result);
            return __result;
        }

        /// <summary>
        /// Updates.
        /// </summary>
        /// <returns></returns>
        public static void Update(MCode tmpthisinstance, MChunkData chunkData, Connection connection)
        {
            // The update takes MChunkData, not MChunkCreateData. The two types are not
            // interchangeable on the wire.
            connection.CallNone(true, "Space", "update", new string[] {"objid", "chunkData"}, new Type[] {typeof(MCode), typeof(MChunkData)}, new IMessage[] {tmpthisinstance, chunkData});
        }

        /// <summary>
        /// Desactivate.
        /// </summary>
        /// <returns></returns>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "Space", "desactivate", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Reactivate.
        /// </summary>
        /// <returns></returns>
        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "Space", "reactivate", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Generates the check report with no job.
        /// Warning: can take quite a lot of time to generate.
        /// </summary>
        /// <returns></returns>
        public static MReportFullInfo GenerateCheckReportDirectly(MCode tmpthisinstance, Connection connection)
        {
            MReportFullInfo __result = new MReportFullInfo();
            // This waits until the whole report is built, which can be very long.
            // GenerateCheckReport avoids the wait by running it as a job.
            connection.CallSingle(true, "Space", "generateCheckReportDirectly", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance}, __result);
            return __result;
        }

        /// <summary>
        /// Generates the check report as a Job, and returns the Job's code.
        /// Job can then be monitored to check progress and retrieve the result.
        /// </summary>
        /// <returns></returns>
        public static MCode GenerateCheckReport(MCode tmpthisinstance, Connection connection)
        {
            MCode __result = new MCode();
            // The returned MCode identifies the job. Its progress can be read with
            // Report.GetProgressInfo and the result fetched with Report.DownloadReport.
            connection.CallSingle(true, "Space", "generateCheckReport", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance}, __result);
            return __result;
        }

        /// <summary>
        /// Deletes.
        /// </summary>
        /// <returns></returns>
        public static void Delete(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "Space", "delete", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }
    }
}
