/*
 * Wraps an IImportBatchService and implements each member explicitly, so the members can only be
 * called through an IImportBatchService reference. Only the full info returned by Load is cached,
 * per batch code; searches, counts, and document and log reads pass through. UpdateBatch,
 * UpdateDocument, DeleteDocument, Retry, Cancel and Delete call the service first and then clear
 * the batch's entry by storing null, which Load treats as a miss.
 */
using TorroVan.DataCache;
using TorroVan.Messages;
using TorroVan.Services;
using System;
using System.Collections.Generic;

namespace TorroVan.Services.Cache
{
    public class PresentationImportBatchService : IImportBatchService
    {
        private IImportBatchService importBatchService;
        /// <summary>
        /// Full batch info cached per batch code and filled only by Load; members that change a
        /// batch clear its entry by storing null.
        /// </summary>
        private Cache<MCode, MImportBatchFullInfo> cache;

        public PresentationImportBatchService(IImportBatchService importBatchService)
        {
            this.importBatchService = importBatchService;
            cache = new Cache<MCode, MImportBatchFullInfo>();
        }

        #region IImportBatchService Members

        /// <summary>
        /// Starting a creation adds nothing to the cache; the batch gets no entry until its first
        /// Load.
        /// </summary>
        MCode IImportBatchService.StartCreate(MImportBatchCreateData batch)
        {
            return importBatchService.StartCreate(batch);
        }

        MInteger IImportBatchService.Count(MImportBatchSearchCriteria criteria)
        {
            return importBatchService.Count(criteria);
        }

        IList<MImportBatchInfo> IImportBatchService.Search(MImportBatchSearchCriteria criteria)
        {
            return importBatchService.Search(criteria);
        }

        /// <summary>
        /// Once loaded, a batch is served from memory even after AddDocument or CommitCreate on the
        /// same code, because those do not touch the cache.
        /// </summary>
        MImportBatchFullInfo IImportBatchService.Load(MCode id)
        {
            MImportBatchFullInfo cachedValue = cache.Get(id);
            if (cachedValue != null)
            {
                return cachedValue;
            }
            cachedValue = importBatchService.Load(id);
            cache.Put(id, cachedValue);
            return cachedValue;
        }

        void IImportBatchService.AddDocument(MCode tmpthisinstance, MImportBatchDocumentCreateData document)
        {
            importBatchService.AddDocument(tmpthisinstance, document);
        }

        void IImportBatchService.CommitCreate(MCode tmpthisinstance)
        {
            importBatchService.CommitCreate(tmpthisinstance);
        }

        void IImportBatchService.RollbackCreate(MCode tmpthisinstance)
        {
            // Rolling back, like DeleteLog, leaves any cached full info for the batch in place.
            importBatchService.RollbackCreate(tmpthisinstance);
        }

        MImportBatchDocumentInfo IImportBatchService.LoadDocument(MCode tmpthisinstance, MString document)
        {
            // Documents are read from the service each time and never stored here.
            return importBatchService.LoadDocument(tmpthisinstance, document);
        }

        MImportBatchDocumentFullInfo IImportBatchService.LoadDocumentFullInfo(MCode tmpthisinstance, MString document)
        {
            return importBatchService.LoadDocumentFullInfo(tmpthisinstance, document);
        }

        MBinaryContent IImportBatchService.DownloadLog(MCode tmpthisinstance, MString log)
        {
            return importBatchService.DownloadLog(tmpthisinstance, log);
        }

        void IImportBatchService.DeleteLog(MCode tmpthisinstance, MString log)
        {
            importBatchService.DeleteLog(tmpthisinstance, log);
        }

        void IImportBatchService.UpdateBatch(MCode tmpthisinstance, MImportBatchUpdateData data)
        {
            importBatchService.UpdateBatch(tmpthisinstance, data);
            cache.Put(tmpthisinstance, null);
        }

        void IImportBatchService.UpdateDocument(MCode tmpthisinstance, MString document, MImportBatchDocumentUpdateData data)
        {
            importBatchService.UpdateDocument(tmpthisinstance, document, data);
            // A change to one document clears the whole batch entry, because the cache holds a
            // single full info per batch code.
            cache.Put(tmpthisinstance, null);
        }

        void IImportBatchService.DeleteDocument(MCode tmpthisinstance, MString document)
        {
            importBatchService.DeleteDocument(tmpthisinstance, document);
            cache.Put(tmpthisinstance, null);
        }

        MImportBatchInfo IImportBatchService.Retry(MCode tmpthisinstance)
        {
            // The result is taken before the entry is cleared and returned as the service gave it;
            // if Retry throws, nothing is cleared.
            MImportBatchInfo result = importBatchService.Retry(tmpthisinstance);
            cache.Put(tmpthisinstance, null);
            return result;
        }

        MImportBatchInfo IImportBatchService.Cancel(MCode tmpthisinstance)
        {
            MImportBatchInfo result = importBatchService.Cancel(tmpthisinstance);
            cache.Put(tmpthisinstance, null);
            return result;
        }

        void IImportBatchService.Delete(MCode tmpthisinstance)
        {
            importBatchService.Delete(tmpthisinstance);
            // Clearing after a delete means a later Load of this code asks the service again
            // instead of returning the deleted batch's info.
            cache.Put(tmpthisinstance, null);
        }

        #endregion
    }
}
