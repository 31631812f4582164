/*
 * Job and run searches, counts, run cleanup and log access always reach the wrapped service; only
 * Load goes through the cache. Eviction happens at two different points. Update and Delete drop
 * the entry before calling the service, while Desactivate and Reactivate drop it after the call
 * returns.
 */
using TorroVan.DataCache;
using TorroVan.Messages;
using TorroVan.Services;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    /// <summary>
    /// Caching wrapper for import jobs: Load results are cached per job code, and Update, Delete,
    /// Desactivate and Reactivate drop the entry.
    /// </summary>
    public class PresentationImportService : IImportService
    {
        // service implemented
        private IImportService importService;
        private Cache<MCode, MImportJobInfo> cache;

        public PresentationImportService(IImportService importService)
        {
            this.importService = importService;
            cache = new Cache<MCode, MImportJobInfo>();
        }

        public MCode Create(MImportJobCreateData tmpparamjob)
        {
            return this.importService.Create(tmpparamjob);
        }

        public void Update(MCode tmpthisinstance, MImportJobUpdateData tmpparamjob)
        {
            // Removed before the service call, so the entry is gone even if Update throws, and the
            // next Load refetches at the cost of one extra call.
            this.cache.Remove(tmpthisinstance);
            this.importService.Update(tmpthisinstance, tmpparamjob);
        }

        /// <summary>
        /// Cleaning runs leaves the cached job info as it was.
        /// </summary>
        public void CleanAllRuns(MCode tmpthisinstance)
        {
            this.importService.CleanAllRuns(tmpthisinstance);
        }

        public void CleanRun(MCode tmpthisinstance, MCode tmpparamrun)
        {
            this.importService.CleanRun(tmpthisinstance, tmpparamrun);
        }

        public MLong GetRunLogSize(MCode tmpthisinstance, MCode tmpparamrun)
        {
            return this.importService.GetRunLogSize(tmpthisinstance, tmpparamrun);
        }

        public IList<MBinaryContent> DownloadRunLog(MCode tmpthisinstance, MCode tmpparamrun)
        {
            return this.importService.DownloadRunLog(tmpthisinstance, tmpparamrun);
        }

        public MInteger CountJobs(MImportJobSearchCriteria tmpparamcriteria)
        {
            return this.importService.CountJobs(tmpparamcriteria);
        }

        public IList<MImportJobInfo> SearchJobs(MImportJobSearchCriteria tmpparamcriteria)
        {
            // Search results are not put into the per-code cache, so a later Load of a listed job
            // still calls the service once.
            return this.importService.SearchJobs(tmpparamcriteria);
        }

        public MInteger CountRuns(MImportJobRunSearchCriteria tmpparamcriteria)
        {
            return this.importService.CountRuns(tmpparamcriteria);
        }

        public IList<MImportJobRunInfo> SearchRuns(MImportJobRunSearchCriteria tmpparamcriteria)
        {
            return this.importService.SearchRuns(tmpparamcriteria);
        }

        public MImportJobInfo Load(MCode tmpparamid)
        {
            MImportJobInfo cachedValue = cache.Get(tmpparamid);
            if (cachedValue != null)
            {
                return cachedValue;
            }
            // A null from the service is stored but not counted as a hit, so the service is asked
            // again on each Load for that code.
            cachedValue = importService.Load(tmpparamid);
            cache.Put(tmpparamid, cachedValue);
            return cachedValue;
        }

        /// <summary>
        /// Running a job leaves any cached job info unchanged; deactivating or reactivating it drops
        /// the entry, so the next Load shows the new state.
        /// </summary>
        public void Run(MCode tmpthisinstance)
        {
            this.importService.Run(tmpthisinstance);
        }

        public void Desactivate(MCode tmpthisinstance)
        {
            this.importService.Desactivate(tmpthisinstance);
            // Evicted only after the service succeeds; if Desactivate throws, the previous job
            // info stays cached.
            this.cache.Remove(tmpthisinstance);
        }

        public void Reactivate(MCode tmpthisinstance)
        {
            this.importService.Reactivate(tmpthisinstance);
            this.cache.Remove(tmpthisinstance);
        }

        public void Delete(MCode tmpthisinstance)
        {
            // Dropped first, as in Update, so a Delete that throws still leaves no cached info for
            // this code.
            this.cache.Remove(tmpthisinstance);
            this.importService.Delete(tmpthisinstance);
        }
    }
}
