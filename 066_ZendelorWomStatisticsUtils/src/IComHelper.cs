/*
 * Declares the COM contract that ComHelper implements, along with the two enums its methods take.
 * Members fall into three groups: statistics registration, CID management and module management.
 * In the statistics group, the methods with a "2" suffix take ids, birthDate values or an explicit
 * state instead of, or alongside, Document objects. Callers can pass a SupportedFeature value to
 * SupportsFeature to ask whether a feature is available.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.WOMC.Interop;
using Document = Zendelor.WOMC.Interop.Document;

namespace Zendelor.WomStatistics.Utils
{
    /// <summary>
    /// Explicit values keep the numbers seen by COM clients fixed. New features should get new
    /// numbers rather than reuse existing ones.
    /// </summary>
    [Guid("eee7bd27-54e8-4c07-ab16-bdbfef4709f9")]
    public enum SupportedFeature
    {
        None = 0,
        StatisticsV4 = 1,
        CidManagement = 2,
        ModuleManagement = 3,
    }

    /// <summary>
    /// Members run from 0 (JobStart) to 7 (JobKill), each offset from JobStart. Reordering them
    /// would change the values that callers pass.
    /// </summary>
    [Guid("62e94de4-6f08-4a00-ba10-92303bed82fe")]
    public enum JobType
    {
        JobStart = 0,
        JobSend = (JobStart + 1),
        JobCommit = (JobStart + 2),
        JobCancel = (JobStart + 3),
        JobRestart = (JobStart + 4),
        JobTimeout = (JobStart + 5),
        JobRelease = (JobStart + 6),
        JobKill = (JobStart + 7),
    }

    /// <summary>
    /// The fixed interface Guid is the IID COM clients bind to. Changing member order or signatures
    /// breaks compiled clients.
    /// </summary>
    [Guid("32E7C710-C481-3C9D-AD1B-2BCA68DA9047")]
    [Description("Zendelor WomStatistics.Utils.IComHelper: interface to X4D statistics layer")]
    public interface IComHelper
    {
        bool StatisticsEnabled(int womConnectionId);
        void RegisterBatchContext(int womConnectionId, Document dcbatch, string client, string cfg);
        void RegisterBatchContext2(int womConnectionId, int batchId, string client, string cfg, string batchName);
        void RegisterDocContext(int womConnectionId, Document doc, int batchId, int unitId);
        void RegisterDocContext2(int womConnectionId, int docId, double birthDate, int batchId, int unitId);
        void RegisterDocTreeAsTrashed(int womConnectionId, int batchId, string client, string cfg, bool trashed);
        void RegisterSuperDocStateChange(int womConnectionId, Document womDoc, int batchId);
        void RegisterSuperDocStateChange2(int womConnectionId, Document womDoc, int batchId, EStatisticsDocState statDocState);
        void RegisterUnitContext(int womConnectionId, Document unit, int batchId);
        void RegisterUnitContext2(int womConnectionId, int unitId, double birthDate, int batchId);
        /// <summary>
        /// jobCommand, jobResult and jobPriority are plain integers that ComHelper passes to Helper
        /// unchanged.
        /// </summary>
        void RegisterWorkflowAction(int womConnectionId, string queueName, Document dcbatch, int jobId, JobType jobType,
                                    int jobCommand, int jobResult, int jobPriority, string jobComment);

        /* CID management */
        bool IsStatisticsSuppressedByCID(object cid);

        bool SupportsFeature(SupportedFeature feature);

        void RegisterConfiguration(int womConnectionId, object cid);
        /// <summary>
        /// In ComHelper, flags 0 requires moduleVersion to be Base64 text, flags 1 ignores it, and
        /// any other flags value fails.
        /// </summary>
        string RegisterModule(int flags, string moduleName, string moduleVersion);
        object CreateInstance(int flags, string moduleName, string moduleVersion);
    }
}
