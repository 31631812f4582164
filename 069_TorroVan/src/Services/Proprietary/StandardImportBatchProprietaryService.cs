/*
 * Drives standard import batches through IStandardImportBatchService, forwarding every call to the
 * static API.StandardImportBatch operation of the same name, with the connection stored at
 * construction as the final argument. Data is addressed as a tree: a batch, identified by
 * tmpthisinstance, holds units; units hold documents; and documents hold pages. Each call takes
 * the codes along the path down to its target, in that order. Batch state changes such as commit,
 * processing start, finish, failure, rollback, retry and cancellation are separate calls. The
 * class keeps nothing but the connection, so it neither tracks nor checks a batch's state between
 * calls.
 */
using System.Collections.Generic;

using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;
using TorroVan.Types;

namespace TorroVan.Services.Proprietary
{
    /// <summary>
    /// Classe d'implémentation des méthodes de l'interface {@link IStandardImportBatchService}.
    /// </summary>
    class StandardImportBatchProprietaryService : IStandardImportBatchService, IService
    {
        /// <summary>
        /// Assigned only by the constructor and appended to every API call, so all batch work from
        /// one instance uses one connection.
        /// </summary>
        private Connection dcc;

        public StandardImportBatchProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        /// <summary>
        /// Returns an MCode, the type every later batch method takes as tmpthisinstance.
        /// </summary>
        public MCode StartCreateBatch(MSIBatchCreateData batch_)
        {
            return API.StandardImportBatch.StartCreateBatch(batch_, dcc);
        }

        /// <summary>
        /// CountBatch and SearchBatchShortInfo take the same criteria type, so one criteria object
        /// gives both the number of matches and their short records.
        /// </summary>
        public MInteger CountBatch(MSIBatchSearchCriteria criteria_)
        {
            return API.StandardImportBatch.CountBatch(criteria_, dcc);
        }

        public IList<MSIBatchShortInfo> SearchBatchShortInfo(MSIBatchSearchCriteria criteria_)
        {
            return API.StandardImportBatch.SearchBatchShortInfo(criteria_, dcc);
        }

        /// <summary>
        /// Batches, units, documents and pages each have a short-info and a full-info loader.
        /// Within each pair, both take the same codes and differ only in return type.
        /// </summary>
        public MSIBatchShortInfo LoadBatchShortInfo(MCode batch_)
        {
            return API.StandardImportBatch.LoadBatchShortInfo(batch_, dcc);
        }

        public MSIBatchInfo LoadBatchInfo(MCode batch_)
        {
            return API.StandardImportBatch.LoadBatchInfo(batch_, dcc);
        }

        public void UpdateBatch(MCode tmpthisinstance, MSIBatchUpdateData data_)
        {
            API.StandardImportBatch.UpdateBatch(tmpthisinstance, data_, dcc);
        }

        /// <summary>
        /// These state-change calls take only the batch code and return nothing, so a caller reads
        /// the resulting state back with a load.
        /// </summary>
        public void CommitBatch(MCode tmpthisinstance)
        {
            API.StandardImportBatch.CommitBatch(tmpthisinstance, dcc);
        }

        public void StartBatchProcessing(MCode tmpthisinstance)
        {
            API.StandardImportBatch.StartBatchProcessing(tmpthisinstance, dcc);
        }

        public void FinishBatchProcessing(MCode tmpthisinstance)
        {
            API.StandardImportBatch.FinishBatchProcessing(tmpthisinstance, dcc);
        }

        public void FailBatchProcessing(MCode tmpthisinstance)
        {
            API.StandardImportBatch.FailBatchProcessing(tmpthisinstance, dcc);
        }

        public void RollbackBatch(MCode tmpthisinstance)
        {
            API.StandardImportBatch.RollbackBatch(tmpthisinstance, dcc);
        }

        public void RetryBatch(MCode tmpthisinstance)
        {
            API.StandardImportBatch.RetryBatch(tmpthisinstance, dcc);
        }

        public void CancelBatch(MCode tmpthisinstance)
        {
            API.StandardImportBatch.CancelBatch(tmpthisinstance, dcc);
        }

        public void DeleteBatch(MCode tmpthisinstance)
        {
            API.StandardImportBatch.DeleteBatch(tmpthisinstance, dcc);
        }

        /// <summary>
        /// Returns the new unit's code, which the unit-level calls, together with the batch code,
        /// take as unit_.
        /// </summary>
        public MCode AddUnit(MCode tmpthisinstance, MSIUnitCreateData unit_)
        {
            return API.StandardImportBatch.AddUnit(tmpthisinstance, unit_, dcc);
        }

        public MSIUnitShortInfo LoadUnitShortInfo(MCode tmpthisinstance, MCode unit_)
        {
            return API.StandardImportBatch.LoadUnitShortInfo(tmpthisinstance, unit_, dcc);
        }

        public MSIUnitInfo LoadUnitInfo(MCode tmpthisinstance, MCode unit_)
        {
            return API.StandardImportBatch.LoadUnitInfo(tmpthisinstance, unit_, dcc);
        }

        public void UpdateUnit(MCode tmpthisinstance, MCode unit_, MSIUnitUpdateData data_)
        {
            API.StandardImportBatch.UpdateUnit(tmpthisinstance, unit_, data_, dcc);
        }

        public void DeleteUnit(MCode tmpthisinstance, MCode unit_)
        {
            API.StandardImportBatch.DeleteUnit(tmpthisinstance, unit_, dcc);
        }

        /// <summary>
        /// A document is addressed by batch code and unit code. The returned code becomes document_
        /// for the document and page calls below.
        /// </summary>
        public MCode AddDocument(MCode tmpthisinstance, MCode unit_, MSIDocumentCreateData document_)
        {
            return API.StandardImportBatch.AddDocument(tmpthisinstance, unit_, document_, dcc);
        }

        public MSIDocumentShortInfo LoadDocumentShortInfo(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            return API.StandardImportBatch.LoadDocumentShortInfo(tmpthisinstance, unit_, document_, dcc);
        }

        public MSIDocumentInfo LoadDocumentInfo(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            return API.StandardImportBatch.LoadDocumentInfo(tmpthisinstance, unit_, document_, dcc);
        }

        /// <summary>
        /// Sends the document's file as BinaryData. DownloadDocument returns the same kind of
        /// object for the same three codes.
        /// </summary>
        public void UploadDocument(MCode tmpthisinstance, MCode unit_, MCode document_, BinaryData uploadedFile_)
        {
            API.StandardImportBatch.UploadDocument(tmpthisinstance, unit_, document_, uploadedFile_, dcc);
        }

        public BinaryData DownloadDocument(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            return API.StandardImportBatch.DownloadDocument(tmpthisinstance, unit_, document_, dcc);
        }

        /// <summary>
        /// UpdateDocument carries the document's own data, separate from the file sent through
        /// UploadDocument.
        /// </summary>
        public void UpdateDocument(MCode tmpthisinstance, MCode unit_, MCode document_, MSIDocumentUpdateData data_)
        {
            API.StandardImportBatch.UpdateDocument(tmpthisinstance, unit_, document_, data_, dcc);
        }

        public void DeleteDocument(MCode tmpthisinstance, MCode unit_, MCode document_)
        {
            API.StandardImportBatch.DeleteDocument(tmpthisinstance, unit_, document_, dcc);
        }

        /// <summary>
        /// Pages sit one level below documents, so every page call needs at least four codes, from
        /// batch down to page. AddPage takes the three parent codes and returns the fourth.
        /// </summary>
        public MCode AddPage(MCode tmpthisinstance, MCode unit_, MCode document_, MSIPageCreateData page_)
        {
            return API.StandardImportBatch.AddPage(tmpthisinstance, unit_, document_, page_, dcc);
        }

        public MSIPageShortInfo LoadPageShortInfo(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            return API.StandardImportBatch.LoadPageShortInfo(tmpthisinstance, unit_, document_, page_, dcc);
        }

        public MSIPageInfo LoadPageInfo(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            return API.StandardImportBatch.LoadPageInfo(tmpthisinstance, unit_, document_, page_, dcc);
        }

        /// <summary>
        /// Page content is uploaded and downloaded separately from the page's own data, which goes
        /// through UpdatePage.
        /// </summary>
        public void UploadPage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_, BinaryData uploadedFile_)
        {
            API.StandardImportBatch.UploadPage(tmpthisinstance, unit_, document_, page_, uploadedFile_, dcc);
        }

        public BinaryData DownloadPage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            return API.StandardImportBatch.DownloadPage(tmpthisinstance, unit_, document_, page_, dcc);
        }

        public void UpdatePage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_, MSIPageUpdateData data_)
        {
            API.StandardImportBatch.UpdatePage(tmpthisinstance, unit_, document_, page_, data_, dcc);
        }

        /// <summary>
        /// Deletion needs the full path as well. No call here removes a unit, document or page by
        /// its own code alone.
        /// </summary>
        public void DeletePage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_)
        {
            API.StandardImportBatch.DeletePage(tmpthisinstance, unit_, document_, page_, dcc);
        }

    }
}
