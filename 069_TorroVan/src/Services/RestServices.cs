// Service interfaces of the REST services; their members are those the Proprietary implementations offer.
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.Types;

namespace TorroVan.Services
{
    /// <summary>
    /// Import items form a hierarchy of batch, unit, document and page. A method on each lower
    /// level takes the codes of every level above it in order, starting with tmpthisinstance. For
    /// example, UploadPage takes four codes followed by the content.
    /// </summary>
    public interface IStandardImportBatchService : IService
    {
        /// <summary>
        /// Creation returns the new code, since the create data carries no Id.
        /// </summary>
        MCode StartCreateBatch(MSIBatchCreateData batch_);
        /// <summary>
        /// CountBatch and SearchBatchShortInfo take the same criteria type, so one criteria
        /// instance serves both calls.
        /// </summary>
        MInteger CountBatch(MSIBatchSearchCriteria criteria_);
        IList<MSIBatchShortInfo> SearchBatchShortInfo(MSIBatchSearchCriteria criteria_);
        MSIBatchShortInfo LoadBatchShortInfo(MCode batch_);
        MSIBatchInfo LoadBatchInfo(MCode batch_);
        void UpdateBatch(MCode tmpthisinstance, MSIBatchUpdateData data_);
        /// <summary>
        /// These state changes take only the batch code and return nothing. The resulting state
        /// shows in MSIBatchShortInfo.State when the batch is loaded again.
        /// </summary>
        void CommitBatch(MCode tmpthisinstance);
        void StartBatchProcessing(MCode tmpthisinstance);
        void FinishBatchProcessing(MCode tmpthisinstance);
        void FailBatchProcessing(MCode tmpthisinstance);
        void RollbackBatch(MCode tmpthisinstance);
        void RetryBatch(MCode tmpthisinstance);
        void CancelBatch(MCode tmpthisinstance);
        void DeleteBatch(MCode tmpthisinstance);
        MCode AddUnit(MCode tmpthisinstance, MSIUnitCreateData unit_);
        MSIUnitShortInfo LoadUnitShortInfo(MCode tmpthisinstance, MCode unit_);
        MSIUnitInfo LoadUnitInfo(MCode tmpthisinstance, MCode unit_);
        void UpdateUnit(MCode tmpthisinstance, MCode unit_, MSIUnitUpdateData data_);
        void DeleteUnit(MCode tmpthisinstance, MCode unit_);
        MCode AddDocument(MCode tmpthisinstance, MCode unit_, MSIDocumentCreateData document_);
        MSIDocumentShortInfo LoadDocumentShortInfo(MCode tmpthisinstance, MCode unit_, MCode document_);
        MSIDocumentInfo LoadDocumentInfo(MCode tmpthisinstance, MCode unit_, MCode document_);
        /// <summary>
        /// Content goes separately from the metadata in MSIDocumentCreateData, as BinaryData.
        /// DownloadDocument returns it in the same form.
        /// </summary>
        void UploadDocument(MCode tmpthisinstance, MCode unit_, MCode document_, BinaryData uploadedFile_);
        BinaryData DownloadDocument(MCode tmpthisinstance, MCode unit_, MCode document_);
        void UpdateDocument(MCode tmpthisinstance, MCode unit_, MCode document_, MSIDocumentUpdateData data_);
        void DeleteDocument(MCode tmpthisinstance, MCode unit_, MCode document_);
        MCode AddPage(MCode tmpthisinstance, MCode unit_, MCode document_, MSIPageCreateData page_);
        MSIPageShortInfo LoadPageShortInfo(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_);
        MSIPageInfo LoadPageInfo(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_);
        void UploadPage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_, BinaryData uploadedFile_);
        BinaryData DownloadPage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_);
        void UpdatePage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_, MSIPageUpdateData data_);
        void DeletePage(MCode tmpthisinstance, MCode unit_, MCode document_, MCode page_);
    }

    public interface IDigitalSignatureService : IService
    {
        /// <summary>
        /// PrepareSign and PrepareSignBatch take and return the same definition type. Sign and
        /// SignBatch take the derived create data, which adds the certificate and its password.
        /// </summary>
        MSignatureData PrepareSign(MSignatureData definition_);
        MCode Sign(MSignatureCreateData signData_);
        MSignatureBatchData PrepareSignBatch(MSignatureBatchData batchData_);
        IList<MCode> SignBatch(MSignatureBatchCreateData signBatchData_);
        /// <summary>
        /// AddSignature records an already signed file instead of signing with a certificate, and
        /// returns a code.
        /// </summary>
        MCode AddSignature(MSignatureAddData signData_);
        MInteger Count(MSignatureSearchCriteria criteria_);
        IList<MCode> SearchIds(MSignatureSearchCriteria criteria_);
        IList<MSignatureInfo> Search(MSignatureSearchCriteria criteria_);
        MSignatureInfo Load(MCode digitalsignature_);
        MDocumentSignatureValidationInfo ValidateDocument(MDocumentSignatureValidationRequest validationRequest_);
        void SynchronizeSignatures(MDocumentSignatureSynchronizationRequest synchronizationRequest_);
        BinaryData DownloadVisibleSignature(MString visiblesignature_);
        /// <summary>
        /// Validate and Download act on one signature, given by the code in tmpthisinstance.
        /// </summary>
        MSignatureValidationInfo Validate(MCode tmpthisinstance);
        BinaryData Download(MCode tmpthisinstance);
    }

    public interface IMasterDataService : IService
    {
        /// <summary>
        /// Search and Count take the same criteria type. Update, state changes, Delete and the
        /// download methods act on the code given first.
        /// </summary>
        IList<MMasterDataInfo> Search(MMasterDataSearchCriteria criteria_);
        MInteger Count(MMasterDataSearchCriteria criteria_);
        MCode Create(MMasterDataCreateData data_);
        MMasterDataInfo Load(MCode aiprocessing_);
        void Update(MCode tmpthisinstance, MMasterDataUpdateData data_);
        void Desactivate(MCode tmpthisinstance);
        void Reactivate(MCode tmpthisinstance);
        void Delete(MCode tmpthisinstance);
        BinaryData Download(MCode tmpthisinstance);
        void CreateCompile(MCode tmpthisinstance, MMasterDataCompileCreateData data_);
        BinaryData DownloadCompile(MCode tmpthisinstance);
    }

    public interface IAIProcessingService : IService
    {
        IList<MAIProcessingXSInfo> Search(MAIProcessingSearchCriteria criteria_);
        MInteger Count(MAIProcessingSearchCriteria criteria_);
        MCode Create(MAIProcessingXSCreateData data_);
        MAIProcessingXSInfo Load(MCode aiprocessing_);
        void Update(MCode tmpthisinstance, MAIProcessingXSUpdateData data_);
        void Desactivate(MCode tmpthisinstance);
        void Reactivate(MCode tmpthisinstance);
        void Delete(MCode tmpthisinstance);
        BinaryData Download(MCode tmpthisinstance);
    }

    public interface IRenditionSettingsService : IService
    {
        /// <summary>
        /// Create takes the create data, which carries Code. Update takes the base
        /// MRenditionSettingsData, so Code and Id cannot be changed afterwards.
        /// </summary>
        MCode Create(MRenditionSettingsCreateData renditionSettings_);
        IList<MRenditionSettingsInfo> Search(MRenditionSettingsSearchCriteria criteria_);
        MInteger Count(MRenditionSettingsSearchCriteria criteria_);
        MRenditionSettingsInfo Load(MCode renditionsettings_);
        void Update(MCode tmpthisinstance, MRenditionSettingsData renditionSettingsData_);
        void Desactivate(MCode tmpthisinstance);
        void Reactivate(MCode tmpthisinstance);
        void Delete(MCode tmpthisinstance);
    }

    public interface IThumbnailSettingsService : IService
    {
        /// <summary>
        /// Create takes the create data, which carries Code. Update takes the base
        /// MThumbnailSettingsData, so Code and Id cannot be changed afterwards.
        /// </summary>
        MCode Create(MThumbnailSettingsCreateData thumbnail_);
        MInteger Count(MThumbnailSettingsSearchCriteria searchCriteria_);
        IList<MThumbnailSettingsInfo> Search(MThumbnailSettingsSearchCriteria searchCriteria_);
        MThumbnailSettingsInfo Load(MCode thumbnailsettings_);
        void Update(MCode tmpthisinstance, MThumbnailSettingsData thumbnail_);
        void Desactivate(MCode tmpthisinstance);
        void Reactivate(MCode tmpthisinstance);
        void Delete(MCode tmpthisinstance);
    }

    public interface IStorageEngineS3Service : IService
    {
        /// <summary>
        /// Takes no key: one configuration is loaded and stored as a whole MS3Configuration.
        /// </summary>
        MS3Configuration LoadConfiguration();
        void StoreConfiguration(MS3Configuration configuration_);
    }

}
