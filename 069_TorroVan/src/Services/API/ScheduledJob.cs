/*
 * Static wrappers that expose scheduled-job operations as single calls to the "ScheduledJob"
 * service on a caller-supplied Connection: creating jobs, counting and searching jobs and their
 * runs, reading job types, and acting on one job. Every call passes an operation name and three
 * arrays lined up by index: wire names, declared types and argument messages. Query methods create
 * an empty result (MCode, MInteger, an info object or a List), pass it to CallSingle or CallList,
 * and return that same object. Action methods use CallNone and return nothing. The leading flag is
 * true exactly for the calls whose first wire name is "objid" and false for the rest. Create
 * returns an MCode, the same type that the objid-taking methods expect.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.API
{
    /// <summary>
    /// ScheduledJob class.
    /// </summary>
    public class ScheduledJob
    {
        /// <summary>
        /// With only a private constructor and static members, the class is never instantiated.
        /// </summary>
        private ScheduledJob()
        {
        }

        /// <summary>
        /// Creates.
        /// </summary>
        /// <returns></returns>
        public static MCode Create(MScheduledJobCreateData job, Connection connection)
        {
            MCode __result = new MCode();
            // The job data is sent under the wire name "job", and the result is the new job's
            // MCode.
            connection.CallSingle(false, "ScheduledJob", "create", new string[] {"job"}, new Type[] {typeof(MScheduledJobCreateData)}, new IMessage[] {job}, __result);
            return __result;
        }

        /// <summary>
        /// Count.
        /// </summary>
        /// <returns></returns>
        public static MInteger Count(MScheduledJobSearchCriteria criteria, Connection connection)
        {
            MInteger __result = new MInteger();
            // Count and Search both take MScheduledJobSearchCriteria under the wire name
            // "criteria", so one criteria object can be passed to both.
            connection.CallSingle(false, "ScheduledJob", "count", new string[] {"criteria"}, new Type[] {typeof(MScheduledJobSearchCriteria)}, new IMessage[] {criteria}, __result);
            return __result;
        }

        /// <summary>
        /// Searches.
        /// </summary>
        /// <returns></returns>
        public static IList<MScheduledJobInfo> Search(MScheduledJobSearchCriteria criteria, Connection connection)
        {
            // Starting from a new empty list means no matches give an empty list, not null.
            IList<MScheduledJobInfo> __result = new List<MScheduledJobInfo>();
            connection.CallList(false, "ScheduledJob", "search", new string[] {"criteria"}, new Type[] {typeof(MScheduledJobSearchCriteria)}, new IMessage[] {criteria}, __result);
            return __result;
        }

        /// <summary>
        /// Loads.
        /// </summary>
        /// <returns></returns>
        public static MScheduledJobInfo Load(MCode id, Connection connection)
        {
            MScheduledJobInfo __result = new MScheduledJobInfo();
            // Load sends the code under "id" with the flag false, unlike the objid-based actions
            // further down, which set it true.
            connection.CallSingle(false, "ScheduledJob", "load", new string[] {"id"}, new Type[] {typeof(MCode)}, new IMessage[] {id}, __result);
            return __result;
        }

        /// <summary>
        /// Counts the job runs.
        /// </summary>
        /// <returns></returns>
        public static MInteger CountRuns(MScheduledJobRunSearchCriteria criteria, Connection connection)
        {
            MInteger __result = new MInteger();
            // Runs have their own criteria type, MScheduledJobRunSearchCriteria, which CountRuns
            // and SearchRuns share and which is separate from the job criteria.
            connection.CallSingle(false, "ScheduledJob", "countRuns", new string[] {"criteria"}, new Type[] {typeof(MScheduledJobRunSearchCriteria)}, new IMessage[] {criteria}, __result);
            return __result;
        }

        /// <summary>
        /// Searches the job runs.
        /// </summary>
        /// <returns></returns>
        public static IList<MScheduledJobRunInfo> SearchRuns(MScheduledJobRunSearchCriteria criteria, Connection connection)
        {
            IList<MScheduledJobRunInfo> __result = new List<MScheduledJobRunInfo>();
            connection.CallList(false, "ScheduledJob", "searchRuns", new string[] {"criteria"}, new Type[] {typeof(MScheduledJobRunSearchCriteria)}, new IMessage[] {criteria}, __result);
            return __result;
        }

        /// <summary>
        /// Searches the job types.
        /// </summary>
        /// <returns></returns>
        public static IList<MScheduledJobTypeInfo> SearchJobTypes(Connection connection)
        {
            IList<MScheduledJobTypeInfo> __result = new List<MScheduledJobTypeInfo>();
            // With no arguments, all three arrays are passed empty, which keeps them at the same
            // length of zero.
            connection.CallList(false, "ScheduledJob", "searchJobTypes", new string[] {}, new Type[] {}, new IMessage[] {}, __result);
            return __result;
        }

        /// <summary>
        /// Loads the job type.
        /// </summary>
        /// <returns></returns>
        public static MScheduledJobTypeInfo LoadJobType(MCode id, Connection connection)
        {
            MScheduledJobTypeInfo __result = new MScheduledJobTypeInfo();
            // This has the same shape as Load, with an MCode under "id", but it names a different
            // operation and fills an MScheduledJobTypeInfo.
            connection.CallSingle(false, "ScheduledJob", "loadJobType", new string[] {"id"}, new Type[] {typeof(MCode)}, new IMessage[] {id}, __result);
            return __result;
        }

        /// <summary>
        /// Runs.
        /// </summary>
        /// <returns></returns>
        public static void Run(MCode tmpthisinstance, Connection connection)
        {
            // Run sends only the job code and returns nothing, so this call gives the caller no
            // result to inspect.
            connection.CallNone(true, "ScheduledJob", "run", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Updates.
        /// </summary>
        /// <returns></returns>
        public static void Update(MCode tmpthisinstance, MScheduledJobUpdateData job, Connection connection)
        {
            // In all three arrays the order must be objid, then job; the two entries have
            // different types, but only their positions pair them with their names.
            connection.CallNone(true, "ScheduledJob", "update", new string[] {"objid", "job"}, new Type[] {typeof(MCode), typeof(MScheduledJobUpdateData)}, new IMessage[] {tmpthisinstance, job});
        }

        /// <summary>
        /// Desactivates.
        /// </summary>
        /// <returns></returns>
        public static void Desactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "ScheduledJob", "desactivate", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Reactivates.
        /// </summary>
        /// <returns></returns>
        public static void Reactivate(MCode tmpthisinstance, Connection connection)
        {
            connection.CallNone(true, "ScheduledJob", "reactivate", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Cleans the all runs.
        /// </summary>
        /// <returns></returns>
        public static void CleanAllRuns(MCode tmpthisinstance, Connection connection)
        {
            // CleanAllRuns sends only the job code, whereas CleanRun below also sends the code of
            // a single run.
            connection.CallNone(true, "ScheduledJob", "cleanAllRuns", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }

        /// <summary>
        /// Cleans the run.
        /// </summary>
        /// <returns></returns>
        public static void CleanRun(MCode tmpthisinstance, MCode run, Connection connection)
        {
            // Both arguments are MCode, so the type array cannot tell them apart. Only their
            // positions and the wire names "objid" and "run" stop the job code and the run code
            // from being swapped.
            connection.CallNone(true, "ScheduledJob", "cleanRun", new string[] {"objid", "run"}, new Type[] {typeof(MCode), typeof(MCode)}, new IMessage[] {tmpthisinstance, run});
        }

        /// <summary>
        /// Downloads the specified run log.
        /// </summary>
        /// <returns></returns>
        public static IList<MBinaryContent> DownloadRunLog(MCode tmpthisinstance, MCode run, Connection connection)
        {
            IList<MBinaryContent> __result = new List<MBinaryContent>();
            // This is the only objid call in the class that returns data. The log arrives as a
            // list of MBinaryContent filled by CallList, and it stays an empty list if nothing is
            // added.
            connection.CallList(true, "ScheduledJob", "downloadRunLog", new string[] {"objid", "run"}, new Type[] {typeof(MCode), typeof(MCode)}, new IMessage[] {tmpthisinstance, run}, __result);
            return __result;
        }

        /// <summary>
        /// Deletes.
        /// </summary>
        /// <returns></returns>
        public static void Delete(MCode tmpthisinstance, Connection connection)
        {
            // Delete follows the same one-argument objid pattern as Desactivate and Reactivate,
            // with only the operation string changed.
            connection.CallNone(true, "ScheduledJob", "delete", new string[] {"objid"}, new Type[] {typeof(MCode)}, new IMessage[] {tmpthisinstance});
        }
    }
}
