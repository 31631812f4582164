/*
 * Wraps another IStandardImportBatchService and forwards every call to it, while keeping eight
 * caches keyed by MCode: a full-info and a short-info cache for each of batches, units, documents
 * and pages. Load and search calls always go to the wrapped service first and then store what it
 * returned. Calls that change data go to the wrapped service first and then drop the entries they
 * affect. Deletes drop the removed item together with its direct parent (page to document,
 * document to unit, unit to batch), while updates drop only the item itself. Add and create calls
 * pass through and leave every cache unchanged.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.Types;
using TorroVan.DataCache;

namespace TorroVan.Services.Cache
{
    /// <summary>
    /// Implements the same interface it wraps, so callers can use it in place of the inner service
    /// without changing any call.
    /// </summary>
    public class PresentationStandardImportBatchService : IStandardImportBatchService
    {
        // Propiedades
        private IStandardImportBatchService stdImportBatchService;

        // Caché
        private readonly Cache<MCode, MSIPageInfo> pageInfoCache = new Cache<MCode, MSIPageInfo>();
        /// <summary>
        /// Each entity kind has a full and a short cache, and both are filled and cleared in pairs,
        /// so one change never leaves either form of that entity stale.
        /// </summary>
        private readonly Cache<MCode, MSIPageShortInfo> pageShortInfoCache = new Cache<MCode, MSIPageShortInfo>();
        private readonly Cache<MCode, MSIUnitInfo> unitInfoCache = new Cache<MCode, MSIUnitInfo>();
        private readonly Cache<MCode, MSIUnitShortInfo> unitShortInfoCache = new Cache<MCode, MSIUnitShortInfo>();
        private readonly Cache<MCode, MSIDocumentInfo> docInfoCache = new Cache<MCode, MSIDocumentInfo>();
        private readonly Cache<MCode, MSIDocumentShortInfo> docShortInfoCache = new Cache<MCode, MSIDocumentShortInfo>();
        private readonly Cache<MCode, MSIBatchInfo> batchInfoCache = new Cache<MCode, MSIBatchInfo>();
        private readonly Cache<MCode, MSIBatchShortInfo> batchShortInfoCache = new Cache<MCode, MSIBatchShortInfo>();

        // Constructores
        public PresentationStandardImportBatchService(IStandardImportBatchService standardImportBatchService)
        {
            // The service is stored as given with no null check, so a null argument only fails
            // later, with the first forwarded call.
            this.stdImportBatchService = standardImportBatchService;
        }

        // Métodos
        public MCode AddDocument(MCode tmpthisinstance, MCode unit_, MSIDocumentCreateData document_)
        {
            // Adding passes straight through, and no cached unit or document entry is cleared
            // here.
            return stdImportBatchService.AddDocument(tmpthisinstance, unit_, document_);
        }
        public MCode AddPage(MCode tmpthisinstance, MCode unit_, MCode document_, MSIPageCreateData page_)
        {
            return stdImportBatchService.AddPage(tmpthisinstance, unit_, document_, page_);
        }
        public MCode AddUnit(MCode tmpthisinstance, MSIUnitCreateData unit_)
        {
            return stdImportBatchService.AddUnit(tmpthisinstance, unit_);
        }
        public void CancelBatch(MCode tmpthisinstance)
        {
            stdImportBatchService.CancelBatch(tmpthisinstance);
            // Entries are removed only after the wrapped call returns; if that call throws, the
            // cached batch entries are kept.
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public void CommitBatch(MCode tmpthisinstance)
        {
            stdImportBatchService.CommitBatch(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public MInteger CountBatch(MSIBatchSearchCriteria criteria_)
        {
            // Counts are forwarded and never cached.
            return stdImportBatchService.CountBatch(criteria_);
        }
        public void DeleteBatch(MCode tmpthisinstance)
        {
            stdImportBatchService.DeleteBatch(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public void DeleteDocument(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            stdImportBatchService.DeleteDocument(tmpthisinstance, unit_, document_);
            // Deleting document D from unit U clears D from both document caches and U from both
            // unit caches, because U's contents changed; the batch entries for tmpthisinstance are
            // left as they are.
            this.docInfoCache.Remove(document_);
            this.docShortInfoCache.Remove(document_);
            this.unitInfoCache.Remove(unit_);
            this.unitShortInfoCache.Remove(unit_);
        }
        public void DeletePage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            stdImportBatchService.DeletePage(tmpthisinstance, unit_, document_, page_);
            // Both page entries for page_ are cleared, and so are both entries for the document
            // that held it.
            this.pageInfoCache.Remove(page_);
            this.pageShortInfoCache.Remove(page_);
            this.docInfoCache.Remove(document_);
            this.docShortInfoCache.Remove(document_);
        }
        public void DeleteUnit(MCode tmpthisinstance, MCode unit_)
        {
            stdImportBatchService.DeleteUnit(tmpthisinstance, unit_);
            // Both unit entries are cleared, and so are both entries for the batch that held the
            // unit.
            this.unitInfoCache.Remove(unit_);
            this.unitShortInfoCache.Remove(unit_);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public TorroVan.Types.BinaryData DownloadDocument(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            // Downloads are forwarded and their binary data is never cached.
            return stdImportBatchService.DownloadDocument(tmpthisinstance, unit_, document_);
        }
        public TorroVan.Types.BinaryData DownloadPage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            return stdImportBatchService.DownloadPage(tmpthisinstance, unit_, document_, page_);
        }
        public void FinishBatchProcessing(MCode tmpthisinstance)
        {
            // Finishing changes the batch's state, so both batch entries are dropped and the next
            // load fetches it again.
            stdImportBatchService.FinishBatchProcessing(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public void FailBatchProcessing(MCode tmpthisinstance)
        {
            stdImportBatchService.FailBatchProcessing(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public MSIBatchInfo LoadBatchInfo(MCode importbatch_)
        {
            MSIBatchInfo value = stdImportBatchService.LoadBatchInfo(importbatch_);
            // Every load asks the wrapped service and then overwrites the cached entry for
            // importbatch_; this method never reads the cache before calling.
            this.batchInfoCache.Put(importbatch_, value);
			return value;
        }
        public MSIBatchShortInfo LoadBatchShortInfo(MCode importbatch_)
        {
            MSIBatchShortInfo value = stdImportBatchService.LoadBatchShortInfo(importbatch_);
            this.batchShortInfoCache.Put(importbatch_, value);
            return value;
        }
        public MSIDocumentInfo LoadDocumentInfo(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            // Document entries are keyed by the document code alone; tmpthisinstance and unit_
            // only go to the wrapped service.
            MSIDocumentInfo value = stdImportBatchService.LoadDocumentInfo(tmpthisinstance, unit_, document_);
            this.docInfoCache.Put(document_, value);
            return value;
        }
        public MSIDocumentShortInfo LoadDocumentShortInfo(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            MSIDocumentShortInfo value = stdImportBatchService.LoadDocumentShortInfo(tmpthisinstance, unit_, document_);
            this.docShortInfoCache.Put(document_, value);
            return value;
        }
        public MSIPageInfo LoadPageInfo(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            MSIPageInfo value = stdImportBatchService.LoadPageInfo(tmpthisinstance, unit_, document_, page_);
            // Page entries are likewise keyed by page_ only, whatever batch, unit or document is
            // passed.
            this.pageInfoCache.Put(page_, value);
            return value;
        }
        public MSIPageShortInfo LoadPageShortInfo(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            MSIPageShortInfo value = stdImportBatchService.LoadPageShortInfo(tmpthisinstance, unit_, document_, page_);
            this.pageShortInfoCache.Put(page_, value);
            return value;
        }
        public MSIUnitInfo LoadUnitInfo(MCode tmpthisinstance, MCode unit_)
        {
            MSIUnitInfo value = stdImportBatchService.LoadUnitInfo(tmpthisinstance, unit_);
            // Stores the result under unit_, replacing any earlier entry for that code.
            this.unitInfoCache.Put(unit_, value);
            return value;
        }
        public MSIUnitShortInfo LoadUnitShortInfo(MCode tmpthisinstance, MCode unit_)
        {
            MSIUnitShortInfo value = stdImportBatchService.LoadUnitShortInfo(tmpthisinstance, unit_);
            this.unitShortInfoCache.Put(unit_, value);
            return value;
        }
        public void RetryBatch(MCode tmpthisinstance)
        {
            // A retry changes the batch's state, so its cached forms are dropped just as in the
            // other batch transitions.
            stdImportBatchService.RetryBatch(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public void RollbackBatch(MCode tmpthisinstance)
        {
            stdImportBatchService.RollbackBatch(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public IList<MSIBatchShortInfo> SearchBatchShortInfo(MSIBatchSearchCriteria criteria_)
        {
            // A null list from the wrapped service would throw in the loop below before anything
            // is returned.
            IList<MSIBatchShortInfo> value = stdImportBatchService.SearchBatchShortInfo(criteria_);

            // Guardamos en la caché
            foreach (MSIBatchShortInfo item in value)
            {
                // Only the short-info cache is filled, one entry per result under its own Id; the
                // full-info batch cache is untouched.
                this.batchShortInfoCache.Put(item.Id, item);
            }
            return value;
        }
        public MCode StartCreateBatch(MSIBatchCreateData batch_)
        {
            // Creation returns the new batch code, and nothing is cached until that batch is
            // loaded.
            return stdImportBatchService.StartCreateBatch(batch_);
        }
        public void StartBatchProcessing(MCode tmpthisinstance)
        {
            // Both batch entries are dropped after the wrapped call succeeds.
            stdImportBatchService.StartBatchProcessing(tmpthisinstance);
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public void UpdateBatch(MCode tmpthisinstance, MSIBatchUpdateData data_)
        {
            stdImportBatchService.UpdateBatch(tmpthisinstance, data_);
            // Updating a batch drops only its own entries.
            this.batchInfoCache.Remove(tmpthisinstance);
            this.batchShortInfoCache.Remove(tmpthisinstance);
        }
        public void UpdateDocument(MCode tmpthisinstance, MCode unit_, MCode document_, MSIDocumentUpdateData data_)
        {
            stdImportBatchService.UpdateDocument(tmpthisinstance, unit_, document_, data_);
            // Only the document's entries are cleared; its unit and batch entries stay cached.
            this.docInfoCache.Remove(document_);
            this.docShortInfoCache.Remove(document_);
        }
        public void UpdatePage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_, MSIPageUpdateData data_)
        {
            stdImportBatchService.UpdatePage(tmpthisinstance, unit_, document_, page_, data_);
            // Only the page's entries are cleared; its document entries stay cached.
            this.pageInfoCache.Remove(page_);
            this.pageShortInfoCache.Remove(page_);
        }
        public void UpdateUnit(MCode tmpthisinstance, MCode unit_, MSIUnitUpdateData data_)
        {
            stdImportBatchService.UpdateUnit(tmpthisinstance, unit_, data_);
            // Only the unit's entries are cleared; the batch entries stay cached.
            this.unitInfoCache.Remove(unit_);
            this.unitShortInfoCache.Remove(unit_);
        }
        public void UploadDocument(MCode tmpthisinstance, MCode unit_, MCode document_, BinaryData uploadedFile_)
        {
            // New content for document_ makes both cached document forms outdated, so both are
            // removed.
            stdImportBatchService.UploadDocument(tmpthisinstance, unit_, document_, uploadedFile_);
            this.docInfoCache.Remove(document_);
            this.docShortInfoCache.Remove(document_);
        }
        public void UploadPage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_, BinaryData uploadedFile_)
        {
            stdImportBatchService.UploadPage(tmpthisinstance, unit_, document_, page_, uploadedFile_);
            this.docInfoCache.Remove(page_);
            this.docShortInfoCache.Remove(page_);
        }
    }
}
