using System;
using System.Collections.Generic;
using System.Linq;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services {
    /// <summary>
    /// Full text interface.
    /// </summary>
    public interface IFullTextService : IService {

        /// <summary>
        /// Returns the name and the capabilities of the available full text engines
        /// </summary>
        /// <returns> the available full text engines</returns>
        IList<MFullTextCapabilities> GetAvailableEngines();
        /// <summary>
        /// Configures the current full text engine
        /// </summary>
        /// <param name="configuration">the full text parameters (i.E. name indexation language, query language)</param>
        void ConfigureEngine(MFullTextConfiguration configuration);
        /// <summary>
        /// Gets the current full text engine parameters
        /// </summary>
        /// <returns>the current full text configuration</returns>
        MFullTextConfiguration GetEngineConfiguration();
        /// <summary>
        /// Gets the capabilities of the current full text engine
        /// </summary>
        /// <returns>the full text capabilities</returns>
        MFullTextCapabilities GetCapabilities();
        /// <summary>
        /// Constructs a full text query string from a decompose query elements.
        /// </summary>
        /// <param name="elements">full text query elements</param>
        /// <returns>the full query string</returns>
        MString ConstructQueryString(MFullTextQueryElements elements);
        /// <summary>
        /// Analyzes the given raw query string and returns a normalized query with
        /// specific sub-queries highlighted.
        /// </summary>
        /// <param name="queryString">raw query string</param>
        /// <returns>normalized query string</returns>
        MString AnalyzeQuery(MString queryString);
        /// <summary>
        /// Extracts words from given query string. Words are searchable terms of the
        /// string and do not include special words, like operators.
        /// </summary>
        /// <param name="queryString">raw full text query string</param>
        /// <returns>found word instances</returns>
        IList<MString> ExtractWordsFromQueryString(MString queryString);
        /// <summary>
        /// Returns count of the pending indexes corresponding to the given search criteria.
        /// </summary>
        /// <param name="criteria">Search criteria</param>
        /// <returns>Count of full text indexes corresponding to criteria</returns>
        MInteger Count(MPendingIndexingSearchCriteria criteria);
        /// <summary>
        /// Search full text pending indexes corresponding to the given search criteria.
        /// </summary>
        /// <param name="criteria">Search criteria</param>
        /// <returns>Pending indexes corresponding to criteria</returns>
        IList<MPendingIndexingInfo> Search(MPendingIndexingSearchCriteria criteria);
        /// <summary>
        /// Retries all pending indexation.
        /// </summary>
        void RetryAll();
        /// <summary>
        /// Cancels all pending indexation.
        /// </summary>
        void CancelAll();
        /// <summary>
        /// Compute an html version of a document with words of the given rawQueryString highlighted.
        /// </summary>
        /// <param name="tmpthisinstance">Code of the document to treat</param>
        /// <param name="rawQueryString">Search criteria containing search words</param>
        /// <returns>Resulting html binary content.</returns>
        MBinaryContent ComputeHtmlHighlightedRendition(MCode tmpthisinstance, MString rawQueryString);
        /// <summary>
        /// Compute an html summary for a document containing main information relative to the given theme.
        /// </summary>
        /// <param name="tmpthisinstance">Code of the document to treat</param>
        /// <param name="theme">Theme to search for in the document</param>
        /// <returns>Resulting html binary content.</returns>
        MBinaryContent ComputeHtmlSummary(MCode tmpthisinstance, MString theme);
        /// <summary>
        /// Compute list of weighted themes for document.
        /// </summary>
        /// <param name="tmpthisinstance">Code of the document to treat</param>
        /// <returns>List of weighted themes corresponding to asked document.</returns>
        IList<MWeightedTheme> ComputeThemes(MCode tmpthisinstance);
        /// <summary>
        /// Retries the indexation.
        /// </summary>
        /// <param name="tmpthisinstance">the document</param>
        void Retry(MCode tmpthisinstance);
        /// <summary>
        /// Cancels the indexation.
        /// </summary>
        /// <param name="tmpthisinstance">the document</param>
        void Cancel(MCode tmpthisinstance);
    }

    /// <summary>
    /// Manages id generation.
    /// </summary>
    public interface IIdGenerationService : IService {
        /// <summary>
        /// Gets next available Id.
        /// </summary>
        /// <param name="tmpthisinstance">the generator</param>
        /// <param name="increment">the increment, ignored if 0</param>
        MLong GetNextId(MString tmpthisinstance, MLong increment);
        /// <summary>
        /// Resets the last used identifier.
        /// </summary>
        /// <param name="tmpthisinstance">the generator</param>
        /// <param name="initialValue">the initial value</param>
        void Reset(MString tmpthisinstance, MLong initialValue);
        /// <summary>
        /// Deletes the Id generator (and resets all used identifiers to 0).
        /// </summary>
        /// <param name="tmpthisinstance">the generator</param>
        void Delete(MString tmpthisinstance);
    }

    /// <summary>
    /// Import batch interface.
    /// </summary>
    public interface IImportBatchService : IService {
        /// <summary>Creates a new import batch.</summary>
        /// <param name="batch">import batch to create. Cannot be null.</param>
        /// <returns>The created import batch.</returns>
        MCode StartCreate(MImportBatchCreateData batch);
        /// <summary>
        /// Counts the import batches matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria. Shall not be null.</param>
        /// <returns>Number of import batches matching the criteria</returns>
        MInteger Count(MImportBatchSearchCriteria criteria);
        /// <summary>
        /// Lists import batches matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria. Shall not be null.</param>
        /// <returns>the list of import batches matching the criteria</returns>
        IList<MImportBatchInfo> Search(MImportBatchSearchCriteria criteria);
        /// <summary>
        /// Loads an import batch.
        /// </summary>
        /// <param name="id">identifier of the import batch. Shall not be null.</param>
        /// <returns>the import batch</returns>
        MImportBatchFullInfo Load(MCode id);
        /// <summary>
        /// Adds a document to an import.
        /// </summary>
        /// <param name="tmpthisinstance">the batch. Shall not be null.</param>
        /// <param name="document">document to create. Shall not be null.</param>
        void AddDocument(MCode tmpthisinstance, MImportBatchDocumentCreateData document);
        /// <summary>
        /// Commits an import batch.
        /// </summary>
        /// <param name="tmpthisinstance">import batch to commit</param>
        void CommitCreate(MCode tmpthisinstance);
        /// <summary>
        /// Cancels pending import batch.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the batch. Shall not be null.</param>
        void RollbackCreate(MCode tmpthisinstance);
        /// <summary>
        /// Load an document in a batch.
        /// <param name="tmpthisinstance">code of the batch</param>
        /// <param name="document">fileName of the document to load</param>
        /// </summary>
        MImportBatchDocumentInfo LoadDocument(MCode tmpthisinstance, MString document);
        /// <summary>
        /// Load an document in a batch.
        /// <param name="tmpthisinstance">code of the batch</param>
        /// <param name="document">fileName of the document to load</param>
        /// </summary>
        MImportBatchDocumentFullInfo LoadDocumentFullInfo(MCode tmpthisinstance, MString document);
        /// <summary>
        /// Downloads log file of the given import batch.
        /// </summary>
        /// <param name="tmpthisinstance">the batch</param>
        /// <param name="log">the log file name</param>
        MBinaryContent DownloadLog(MCode tmpthisinstance, MString log);
        /// <summary>
        /// Deletes log file of the given import batch.
        /// </summary>
        /// <param name="tmpthisinstance">the batch</param>
        /// <param name="log">the log file name</param>
        void DeleteLog(MCode tmpthisinstance, MString log);
        /// <summary>
        /// Updates an import batch.
        /// </summary>
        /// <param name="tmpthisinstance">the batch</param>
        /// <param name="data">the data to update</param>
        void UpdateBatch(MCode tmpthisinstance, MImportBatchUpdateData data);
        /// <summary>
        /// Updates a document of an import batch.
        /// </summary>
        /// <param name="tmpthisinstance">the batch</param>
        /// <param name="document">the document to update</param>
        /// <param name="data">the data to update</param>
        void UpdateDocument(MCode tmpthisinstance, MString document, MImportBatchDocumentUpdateData data);
        /// <summary>
        /// Deletes a document from an import batch
        /// </summary>
        /// <param name="tmpthisinstance">the batch</param>
        /// <param name="document">the document</param>
        void DeleteDocument(MCode tmpthisinstance, MString document);
        /// <summary>Retries an import batch</summary>
        /// <param name="tmpthisinstance">batch to retry</param>
        MImportBatchInfo Retry(MCode tmpthisinstance);
        /// <summary>Cancels an import batch</summary>
        /// <param name="tmpthisinstance">batch to cancel</param>
        MImportBatchInfo Cancel(MCode tmpthisinstance);
        /// <summary>
        /// Deletes an import batch.
        /// </summary>
        /// <param name="tmpthisinstance">the batch</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Import service.
    /// </summary>
    public interface IImportService : IService {
        /// <summary>
        /// Creates a new import job.
        /// </summary>
        /// <param name="job">the job to create</param>
        /// <returns>the created job</returns>
        MCode Create(MImportJobCreateData job);
        /// <summary>
        /// Counts the import jobs matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria</param>
        /// <returns>Number of import jobs matching the criteria</returns>
        MInteger CountJobs(MImportJobSearchCriteria criteria);
        /// <summary>
        /// Lists import jobs matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria</param>
        /// <returns>the import jobs corresponding to criteria</returns>
        IList<MImportJobInfo> SearchJobs(MImportJobSearchCriteria criteria);
        /// <summary>
        /// Counts the import job runs matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria</param>
        /// <returns>Number of import job runs matching the criteria</returns>
        MInteger CountRuns(MImportJobRunSearchCriteria criteria);
        /// <summary>
        /// Lists import job runs matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria</param>
        /// <returns>the import job runs corresponding to criteria</returns>
        IList<MImportJobRunInfo> SearchRuns(MImportJobRunSearchCriteria criteria);
        /// <summary>
        /// Loads an import job.
        /// </summary>
        /// <param name="id">the identifier of the import job</param>
        /// <returns>the import job</returns>
        MImportJobInfo Load(MCode id);
        /// <summary>
        /// Runs the import job.
        /// </summary>
        /// <param name="tmpthisinstance">the job to run</param>
        void Run(MCode tmpthisinstance);
        /// <summary>
        /// Updates an import job.
        /// </summary>
        /// <param name="tmpthisinstance">the job to update</param>
        /// <param name="job">the data to update</param>
        void Update(MCode tmpthisinstance, MImportJobUpdateData job);
        /// <summary>
        /// Cleans all runs of an import job.
        /// </summary>
        /// <param name="tmpthisinstance">the import job</param>
        void CleanAllRuns(MCode tmpthisinstance);
        /// <summary>
        /// Cleans a run of an import job.
        /// </summary>
        /// <param name="tmpthisinstance">the import job</param>
        /// <param name="run">the run to clean</param>
        void CleanRun(MCode tmpthisinstance, MCode run);
        /// <summary>
        /// Downloads log file of the given run.
        /// </summary>
        /// <param name="tmpthisinstance">the job</param>
        /// <param name="run">the run</param>
        IList<MBinaryContent> DownloadRunLog(MCode tmpthisinstance, MCode run);
        /// <summary>
        /// Downloads size of the log file of the given run.
        /// </summary>
        /// <param name="tmpthisinstance">the job</param>
        /// <param name="run">the run</param>
        MLong GetRunLogSize(MCode tmpthisinstance, MCode run);
        /// <summary>
        /// Desactivates an import job.
        /// </summary>
        /// <param name="tmpthisinstance">the job</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates an import job.
        /// </summary>
        /// <param name="tmpthisinstance">the job</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes an import job.
        /// </summary>
        /// <param name="tmpthisinstance">the job</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for index model.
    /// </summary>
    public interface IIndexModelService : IService {
        /// <summary>
        /// Creates an index model.
        /// </summary>
        /// <param name="definition">index model to create</param>
        MCode Create(MIndexModelCreateData definition);
        /// <summary>
        /// Load an index models.
        /// </summary>
        /// <param name="instance">id of the index model</param>
        MIndexModelInfo Load(MCode instance);
        /// <summary>
        /// Count of index models.
        /// </summary>
        MInteger Count(MIndexModelSearchCriteria criteria);
        /// <summary>
        /// Returns all index models.
        /// </summary>
        IList<MIndexModelInfo> Search();
        /// <summary>
        /// Searches index models by id.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MCode> SearchId(MIndexModelSearchCriteria criteria);
        /// <summary>
        /// Searches index models corresponding to the given criteria.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MIndexModelInfo> SearchWithCriteria(MIndexModelSearchCriteria criteria);
        /// <summary>
        /// Updates an index model.
        /// </summary>
        /// <param name="tmpthisinstance">index model to update</param>
        /// <param name="model">data to update</param>
        void Update(MCode tmpthisinstance, MIndexModelData model);
        /// <summary>
        /// Desactivates an index model.
        /// </summary>
        /// <param name="tmpthisinstance">index model to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates an index model.
        /// </summary>
        /// <param name="tmpthisinstance">index model to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes an index model.
        /// </summary>
        /// <param name="tmpthisinstance">index model to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Service associated to the Storage host.
    /// </summary>
    public interface ILTAService : IService {
        /// <summary>
        /// Counts transfers matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria</param>
        MInteger CountTransfers(MLTATransferSearchCriteria criteria);
        /// <summary>
        /// Lists the transfers matching a criteria.
        /// </summary>
        IList<MLTATransferInfo> SearchTransfers(MLTATransferSearchCriteria criteria);
        /// <summary>
        /// Counts requests matching a criteria.
        /// </summary>
        /// <param name="criteria">the search criteria</param>
        MInteger CountRequests(MLTARequestSearchCriteria criteria);
        /// <summary>
        /// Lists the requests matching a criteria.
        /// </summary>
        IList<MLTARequestInfo> SearchRequests(MLTARequestSearchCriteria criteria);
        /// <summary>
        /// Retries all pending requests.
        /// </summary>
        void RetryAllRequests();
        /// <summary>
        /// Cancels all pending requests.
        /// </summary>
        void CancelAllRequests();
        /// <summary>
        /// Retries a request.
        /// </summary>
        /// <param name="tmpthisinstance">the request</param>
        void RetryRequest(MCode tmpthisinstance);
        /// <summary>
        /// Cancels a request.
        /// </summary>
        /// <param name="tmpthisinstance">the request</param>
        void CancelRequest(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for life cycle.
    /// </summary>
    public interface ILifeCycleService : IService {
        /// <summary>
        /// Creates a life cycle.
        /// </summary>
        /// <param name="lifeCycle">life cycle to create</param>
        void Create(MFSM lifeCycle);
        /// <summary>
        /// Count all life cycles.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MLifeCycleSearchCriteria criteria);
        /// <summary>
        /// Searches life cycles.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MLifeCycleInfo> Search(MLifeCycleSearchCriteria criteria);
        /// <summary>
        /// Load a life cycle.
        /// </summary>
        /// <param name="code">code of the life cycle</param>
        MLifeCycleInfo Load(MCode code);
        /// <summary>
        /// Updates a life cycle.
        /// </summary>
        /// <param name="tmpthisinstance">code of the life cycle to update</param>
        /// <param name="data">life cycle data to update</param>
        void Update(MCode tmpthisinstance, MFSM data);
        /// <summary>
        /// Desactivates a life cycle.
        /// </summary>
        /// <param name="tmpthisinstance">life cycle to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a life cycle.
        /// </summary>
        /// <param name="tmpthisinstance">life cycle to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a life cycle.
        /// </summary>
        /// <param name="tmpthisinstance">life cycle to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for link category service.
    /// </summary>
    public interface ILinkCategoryService : IService {
        /// <summary>
        /// Creates a link category.
        /// </summary>
        /// <param name="category">link category to create</param>
        MCode Create(MLinkCategoryCreateData category);
        /// <summary>
        /// Count all link categories.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MLinkCategorySearchCriteria criteria);
        /// <summary>
        /// Search link categories.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MLinkCategoryInfo> Search(MLinkCategorySearchCriteria criteria);
        /// <summary>
        /// Load a link category.
        /// </summary>
        /// <param name="id">id of the link category</param>
        MLinkCategoryInfo Load(MCode id);
        /// <summary>
        /// Updates a link category.
        /// </summary>
        /// <param name="tmpthisinstance">id of the link category to update</param>
        /// <param name="category">link category to update</param>
        void Update(MCode tmpthisinstance, MLinkCategoryData category);
        /// <summary>
        /// Updates a link category.
        /// </summary>
        /// <param name="tmpthisinstance">link category to update</param>
        /// <param name="rules">rules to update</param>
        void UpdateRules(MCode tmpthisinstance, MLinkCategoryRules rules);
        /// <summary>
        /// Desactivates a link category.
        /// </summary>
        /// <param name="tmpthisinstance">link category to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a link category.
        /// </summary>
        /// <param name="tmpthisinstance">link category to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a link category.
        /// </summary>
        /// <param name="tmpthisinstance">link category to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Service for event logging.
    /// </summary>
    public interface ILoggingService : IService {
        /// <summary>
        /// Counts events.
        /// </summary>
        MInteger Count(MLoggingSearchCriteria criteria);
        /// <summary>
        /// Searches logging events.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MLoggingShortData> Search(MLoggingSearchCriteria criteria);
        /// <summary>
        /// Load a logging event.
        /// </summary>
        /// <param name="id">id of the event</param>
        MLoggingData Load(MCode id);
        /// <summary>
        /// Saves the logging configuration.
        /// </summary>
        /// <param name="configuration">new configuration</param>
        void SaveConfiguration(MLoggingConfiguration configuration);
        /// <summary>
        /// Returns the current logging configuration.
        /// </summary>
        MLoggingConfiguration LoadConfiguration();
    }

    /// <summary>
    /// Interface for notification service.
    /// </summary>
    public interface INotificationService : IService {
        /// <summary>
        /// Creates a notification.
        /// </summary>
        /// <param name="definition">notification to create</param>
        MCode Create(MNotificationCreateData definition);
        /// <summary>
        /// Count all notifications.
        /// </summary>
        MInteger Count(MNotificationSearchCriteria criteria);
        /// <summary>
        /// Searches notifications.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MNotificationInfo> Search(MNotificationSearchCriteria criteria);
        /// <summary>
        /// Load a notification.
        /// </summary>
        /// <param name="instance">the notification</param>
        MNotificationInfo Load(MCode instance);
        /// <summary>
        /// Loads the configuration for mark unread service.
        /// </summary>
        MDatabaseMarkUnreadOptions LoadConfiguration();
        /// <summary>
        /// Saves the configuration for mark unread service.
        /// </summary>
        /// <param name="markUnreadConfiguration">mark unread configuration</param>
        void SaveConfiguration(MDatabaseMarkUnreadOptions markUnreadConfiguration);

        /// <summary>
        /// Updates a notification.
        /// </summary>
        /// <param name="tmpthisinstance">code of the notification</param>
        /// <param name="data">data of the notification to update</param>
        void Update(MCode tmpthisinstance, MNotificationOptions data);
        /// <summary>
        /// Deletes a notification.
        /// </summary>
        /// <param name="tmpthisinstance">code of the notification</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for recent documents service.
    /// </summary>
    public interface IRecentDocumentsService : IService {
        /// <summary>
        /// Add a recent document.
        /// </summary>
        /// <param name="recentDocument">recent document to create</param>
        void AddRecentDocument(MRecentDocumentData recentDocument);
        /// <summary>
        /// Lists recent documents.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MCode> SearchRecentDocuments(MRecentDocumentsSearchCriteria criteria);

    }

    /// <summary>
    /// Interface for rendition request service.
    /// </summary>
    public interface IRenditionRequestService : IService {
        /// <summary>
        /// Count all rendition requests.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MRenditionRequestSearchCriteria criteria);
        /// <summary>
        /// Searches rendition requests.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MRenditionRequestInfo> Search(MRenditionRequestSearchCriteria criteria);

        /// <summary>
        /// Retries all rendition requests.
        /// </summary>
        void RetryAll();
        /// <summary>
        /// Cancels all rendition requests.
        /// </summary>
        void CancelAll();
        /// <summary>
        /// Loads the rendition request configuration.
        /// </summary>
        MRenditionRequestConfiguration LoadConfiguration();
        /// <summary>
        /// Saves the rendition request configuration.
        /// </summary>
        /// <param name="configuration">configuration to save</param>
        void SaveConfiguration(MRenditionRequestConfiguration configuration);

        /// <summary>
        /// Retry a rendition request.
        /// </summary>
        /// <param name="tmpthisinstance">the request</param>
        void Retry(MCode tmpthisinstance);
        /// <summary>
        /// Cancels a rendition request.
        /// </summary>
        /// <param name="tmpthisinstance">the request</param>
        void Cancel(MCode tmpthisinstance);
    }

    /// <summary>
    /// Service for rendition server management.
    /// </summary>
    public interface IRenditionServerService : IService {
        /// <summary>
        /// Counts rendition request servers.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MRenditionServerSearchCriteria criteria);
        /// <summary>
        /// Searches rendition servers.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MRenditionServerInfo> Search(MRenditionServerSearchCriteria criteria);
    }

    /// <summary>
    /// Service for report management
    /// </summary>
    public interface IReportService : IService {
        /// <summary>
        /// Load progress info
        /// </summary>
        /// <param name="tmpthisinstance">the report</param>
        MReportInfo GetProgressInfo(MCode tmpthisinstance);
        /// <summary>
        /// Downloads the report
        /// </summary>
        /// <param name="tmpthisinstance">the report</param>
        MReportFullInfo DownloadReport(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for retention definition.
    /// </summary>
    public interface IRetentionDefinitionService : IService {
        /// <summary>
        /// Creates a retention definition.
        /// </summary>
        /// <param name="definition">retention definition to create</param>
        MCode Create(MRetentionDefinitionCreateData definition);
        /// <summary>
        /// Searches Retention definitions.
        /// </summary>
        /// <param name="searchCriteria">search criteria.</param>
        /// <returns>list of retention definitions matching search criteria</returns>
        IList<MRetentionDefinitionInfo> Search(MRetentionDefinitionSearchCriteria searchCriteria);
        /// <summary>
        /// Counts Retention definitions.
        /// </summary>
        /// <param name="searchCriteria">search criteria.</param>
        /// <returns>count of retention definitions matching search criteria</returns>
        MInteger Count(MRetentionDefinitionSearchCriteria searchCriteria);
        /// <summary>
        /// Loads retention definitions.
        /// </summary>
        /// <param name="instance">id of the retention definition</param>
        MRetentionDefinitionInfo Load(MCode instance);
        /// <summary>
        /// Updates a retention definition.
        /// </summary>
        /// <param name="tmpthisinstance">retention definition to update</param>
        /// <param name="definition">datas to update</param>
        void Update(MCode tmpthisinstance, MRetentionDefinitionUpdateData definition);
        /// <summary>
        /// Desactivates a retention definition.
        /// </summary>
        /// <param name="tmpthisinstance">code of retention definition to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a retention definition.
        /// </summary>
        /// <param name="tmpthisinstance">code of retention definition to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a retention definition.
        /// </summary>
        /// <param name="tmpthisinstance">code of retention definition to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Scheduled job interface.
    /// </summary>
    public interface IScheduledJobService : IService {
        /// <summary>
        /// Creates a new scheduled job.
        /// </summary>
        /// <param name="job">job to create</param>
        /// <returns>Identifier of the created job</returns>
        MCode Create(MScheduledJobCreateData job);
        /// <summary>
        /// Counts the jobs corresponding to given criteria.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        /// <returns>count of jobs corresponding to the criteria</returns>
        MInteger Count(MScheduledJobSearchCriteria criteria);
        /// <summary>
        /// Searches jobs.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MScheduledJobInfo> Search(MScheduledJobSearchCriteria criteria);
        /// <summary>
        /// Loads job instance.
        /// </summary>
        /// <param name="id">identifier of the job</param>
        /// <returns>asked job</returns>
        MScheduledJobInfo Load(MCode id);
        /// <summary>
        /// Counts the runs corresponding to given criteria.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        /// <returns>count of runs corresponding to the criteria</returns>
        MInteger CountRuns(MScheduledJobRunSearchCriteria criteria);
        /// <summary>
        /// Searches job runs.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MScheduledJobRunInfo> SearchRuns(MScheduledJobRunSearchCriteria criteria);
        /// <summary>
        /// Searches the job types.
        /// </summary>
        IList<MScheduledJobTypeInfo> SearchJobTypes();
        /// <summary>
        /// Loads the job type instance.
        /// </summary>
        /// <param name="id">identifier of the job type</param>
        /// <returns>asked job type</returns>
        MScheduledJobTypeInfo LoadJobType(MCode id);
        /// <summary>
        /// Runs the job.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job</param>
        void Run(MCode tmpthisinstance);
        /// <summary>
        /// Updates a job.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job to update</param>
        /// <param name="job">job data to update</param>
        void Update(MCode tmpthisinstance, MScheduledJobUpdateData job);
        /// <summary>
        /// Desactivates a job.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a job.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Cleans all job runs.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job to clean</param>
        void CleanAllRuns(MCode tmpthisinstance);
        /// <summary>
        /// Cleans a job run.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job</param>
        /// <param name="run">identifier of the run</param>
        void CleanRun(MCode tmpthisinstance, MCode run);
        /// <summary>
        /// Downloads log file of the given job run.
        /// </summary>
        /// <param name="tmpthisinstance">the job</param>
        /// <param name="run">the job run</param>
        IList<MBinaryContent> DownloadRunLog(MCode tmpthisinstance, MCode run);
        /// <summary>
        /// Deletes a job.
        /// </summary>
        /// <param name="tmpthisinstance">identifier of the job to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for server manager service.
    /// </summary>
    public interface IServerService : IService {
        /// <summary>
        /// Login to the server with the given credentials.
        /// </summary>
        /// <param name="login">user credentials (and optionnaly target database)</param>
        void LoginWithFullCredentials(MLogin login);
        /// <summary>
        /// Login to the server by a Windows trustee. Only works for successive requests coming from the same machine.
        /// </summary>
        /// <param name="login">user login and database (optionnal)</param>
        void LoginFromTrustee(MLogin login);
        /// <summary>
        /// Login to the server by a Webaccess ticket.
        /// </summary>
        /// <param name="ticket">ticket returned from Webaccess</param>
        void LoginWithTicket(MLogin ticket);
        /// <summary>
        /// Login to the server as the database administrator.
        /// </summary>
        /// <param name="login">optionnal database name, if optionnal is empty, sessions can only use the local databases administration services.</param>
        void LoginAsDatabasesAdministrator(MLogin login);
        /// <summary>
        /// Logout from a session
        /// </summary>
        void Logout();
        /// <summary>
        /// On forgotten password.
        /// </summary>
        /// <param name="reset">user identification elements</param>
        void ResetAndSendPassword(MPasswordReset reset);
        /// <summary>
        /// Gets the list of opened sessions on the request target server.
        /// </summary>
        IList<MSessionInfo> GetSessions();
        /// <summary>
        /// Creates a ticket for the current session.
        /// </summary>
        /// <param name="createDate">ticket parameters</param>
        /// <returns>Created ticket</returns>
        MString CreateTicket(MTicketCreateData createDate);
        /// <summary>
        /// Tests login with given parameters.
        /// </summary>
        /// <param name="method">authentication method code</param>
        /// <param name="configuration">authentication method configuration to use for test</param>
        /// <param name="login">login parameters</param>
        void TestLoginWithFullCredentials(MCode method, MAuthenticationMethodConfigurationBase configuration, MLogin login);
        /// <summary>
        /// Gets various server informations.
        /// </summary>
        /// <returns>the server informations</returns>
        MServerInformation GetServerInformation();
    }

    /// <summary>
    /// Service factory.
    /// </summary>
    public interface IServiceFactory {
        /// <summary>
        /// Is there an active connection.
        /// </summary>
        bool IsConnected { get; }
        /// <summary>
        /// Request connection.
        /// </summary>
        Connection Connection { get; }
        /// <summary>
        /// Session information.
        /// </summary>
        SessionInformation Session { get; }

        /// <summary>
        /// Gets a service instance.
        /// </summary>
        /// <typeparam name="S">Service's type</typeparam>
        S GetService<S>() where S : IService;
        /// <summary>
        /// Gets a service instance with <c>CreationStrategy.OnceInSession</c>.
        /// </summary>
        /// <typeparam name="S">Service's type</typeparam>
        S GetCacheService<S>() where S : IService;
        /// <summary>
        /// Clears a service with <c>CreationStrategy.OnceInSession</c>.
        /// </summary>
        /// <typeparam name="S">Service's type</typeparam>
        S ClearCacheService<S>() where S : IService;
        /// <summary>
        /// Clears all services with <c>CreationStrategy.OnceInSession</c>.
        /// </summary>
        void ClearAllCacheService();
        /// <summary>
        /// Disconnects the session
        /// </summary>
        void Disconnect();
    }

    /// <summary>
    /// Storage space interface.
    /// </summary>
    public interface ISpaceService : IService {
        /// <summary>
        /// Creates a chunk.
        /// </summary>
        /// <param name="chunkData">chunk data</param>
        void Create(MChunkCreateData chunkData);
        /// <summary>
        /// Search all chunks matching the criteria.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MChunkInfo> Search(MChunkSearchCriteria criteria);
        ///<summary>
        /// Gives chunk information
        ///</summary>
        /// <param name="id">chunk id to retrieve</param>
        /// <returns>chunk info</returns>
        MChunkInfo Load(MCode id);
        /// <summary>
        /// Updates a chunk.
        /// </summary>
        /// <param name="tmpthisinstance">the chunk to update</param>
        /// <param name="chunkData">new chunk data</param>
        void Update(MCode tmpthisinstance, MChunkData chunkData);
        /// <summary>
        /// Desactivates a chunk.
        /// </summary>
        /// <param name="tmpthisinstance">id of the chunk to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a chunk.
        /// </summary>
        /// <param name="tmpthisinstance">id of the chunk to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Generates a chunk check report (directly: for logical ), or saves report (logical physical (<see cref="GenerateCheckReport" />)).
        /// </summary>
        /// <param name="tmpthisinstance">id of the chunk to check</param>
        /// <returns>chunk report info</returns>
        MReportFullInfo GenerateCheckReportDirectly(MCode tmpthisinstance);
        /// <summary>
        /// Saves a chunk check report (for logical physical).
        /// </summary>
        /// <param name="tmpthisinstance">id of the chunk to check</param>
        /// <returns>id of the created report</returns>
        MCode GenerateCheckReport(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a chunk.
        /// </summary>
        /// <param name="tmpthisinstance">id of the chunk to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for statistics.
    /// </summary>
    public interface IStatsService : IService {
        /// <summary>
        /// Computes an authority list usage report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeAuthoryListUsageReport(MAuthorityListUsageReport reportDescription);

        /// <summary>
        /// Computes a thesaurus concept usage report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeThesaurusConceptUsageReport(MThesaurusConceptUsageReport reportDescription);

        /// <summary>
        /// Computes a DCObject progression report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeDCObjectCreationReport(MDCObjectProgressionUsageReport reportDescription);

        /// <summary>
        /// Computes a monthly DCObject usage report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeDCObjectMonthlyCreationReport(MDCObjectUsageReport reportDescription);

        /// <summary>
        /// Computes a yearly DCObject usage report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeDCObjectYearlyCreationReport(MDCObjectUsageReport reportDescription);

        /// <summary>
        /// Computes a DCObject usage report grouped by average daily creation count report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeDCObjectAverageDailyCreationReport(MDCObjectUsageReport reportDescription);

        /// <summary>
        /// Computes a DCObject usage report grouped by average monthly creation count report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeDCObjectAverageMonthlyCreationReport(MDCObjectUsageReport reportDescription);

        /// <summary>
        /// Computes a task report.
        /// </summary>
        /// <param name="reportDescription">report description</param>
        /// <returns>identifier of created associated report.</returns>
        MCode ComputeTaskReport(MTaskReport reportDescription);
    }

    /// <summary>
    /// Interface for storage engine center service.
    /// </summary>
    public interface IStorageEngineCenteraService : IService {
        /// <summary>
        /// Gets the configuration.
        /// </summary>
        MCenteraConfiguration LoadConfiguration();
        /// <summary>
        /// Stores the configuration.
        /// </summary>
        /// <param name="configuration">configuration to store</param>
        void StoreConfiguration(MCenteraConfiguration configuration);
    }

    /// <summary>
    /// Interface for storage engine TSM service.
    /// </summary>
    public interface IStorageEngineTSMService : IService {
        /// <summary>
        /// Gets the configuration.
        /// </summary>
        MTSMConfiguration LoadConfiguration();
        /// <summary>
        /// Gets management class for given retention cycle.
        /// </summary>
        /// <param name="retentionDefinition">retention cycle</param>
        MCode GetManagementClassCode(MCode retentionDefinition);
        /// <summary>
        /// Stores the configuration.
        /// </summary>
        /// <param name="configuration">configuration to store</param>
        void StoreConfiguration(MTSMConfiguration configuration);
        /// <summary>
        /// Gets a list of 
        /// <returns>a list of TMSManagementClass found on the TMS</returns>
        /// </summary>
        IList<MTSMManagementClass> Search();
        /// <summary>
        /// Links a retention cycle to a node class.
        /// </summary>
        /// <param name="tmpthisinstance">retention cycle</param>
        /// <param name="retentionDefinition">node class</param>
        void Link(MCode tmpthisinstance, MCode retentionDefinition);
        /// <summary>
        /// Unlinks a retention cycle from the current node class.
        /// </summary>
        /// <param name="tmpthisinstance">retention cycle</param>
        void Unlink(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for storage engine XAM service.
    /// </summary>
    public interface IStorageEngineXAMService : IService {
        /// <summary>
        /// Gets the configuration.
        /// </summary>
        MXAMConfiguration LoadConfiguration();
        /// <summary>
        /// Gets mangement policy for given retention cycle.
        /// </summary>
        /// <param name="retentionDefinition">retention cycle</param>
        MCode GetManagementPolicyCode(MCode retentionDefinition);
        /// <summary>
        /// Stores the configuration.
        /// </summary>
        /// <param name="configuration">configuration to store</param>
        void StoreConfiguration(MXAMConfiguration configuration);
        /// <summary>
        /// Gets a list of 
        /// <returns>a list of XAMManagementPolicy found on the XAM</returns>
        /// </summary>
        IList<MXAMManagementPolicy> Search();
        /// <summary>
        /// Links a retention cycle to a node policy.
        /// </summary>
        /// <param name="tmpthisinstance">retention cycle</param>
        /// <param name="retentionDefinition">node policy</param>
        void Link(MCode tmpthisinstance, MCode retentionDefinition);
        /// <summary>
        /// Unlinks a retention cycle from the current node policy.
        /// </summary>
        /// <param name="tmpthisinstance">retention cycle</param>
        void Unlink(MCode tmpthisinstance);
    }

    /// <summary>
    /// Service for querying storage engines and switching their state. The same
    /// MStorageEngineSearchCriteria drives SearchCode, SearchInfo and Count, so one criteria object
    /// can give a total with Count and then either the bare codes or the full information for the
    /// same set. This interface has no create, update or delete operation: through it a storage
    /// engine can only be read, put in read-only mode, desactivated or reactivated. The operations
    /// that act on one engine take its code as the first argument, named tmpthisinstance as in the
    /// other services.
    /// </summary>
    public interface IStorageEnginesService : IService {
        /// <summary>
        /// Searches Storage engine codes.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MCode> SearchCode(MStorageEngineSearchCriteria criteria);
        /// <summary>
        /// Searches Storage engine information.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MStorageEngineInfo> SearchInfo(MStorageEngineSearchCriteria criteria);
        /// <summary>
        /// Counts all Storage engines.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MStorageEngineSearchCriteria criteria);
        /// <summary>
        /// Load a storage engine.
        /// </summary>
        /// <param name="id">id of the storage engine</param>
        /// <returns>the asked storage engine</returns>
        MStorageEngineInfo Load(MCode id);
        /// <summary>
        /// Activates read-only mode for a storage engine.
        /// </summary>
        /// <param name="tmpthisinstance">storage engine to activate read-only mode</param>
        void ActivateReadOnly(MCode tmpthisinstance);
        /// <summary>
        /// Desactivates a storage engine.
        /// </summary>
        /// <param name="tmpthisinstance">storage engine to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a storage engine.
        /// </summary>
        /// <param name="tmpthisinstance">storage engine to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for task comment service.
    /// </summary>
    public interface ITaskCommentService : IService {
        /// <summary>
        /// Creates a task comment.
        /// </summary>
        /// <param name="comment">task comment data</param>
        /// <returns>Code of the created task comment</returns>
        MCode Create(MTaskCommentData comment);
        /// <summary>
        /// Retrives number of existing task comments.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        /// <returns>Number of existing task comments</returns>
        MInteger Count(MTaskCommentSearchCriteria criteria);
        /// <summary>
        /// Retrieves task comments.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        /// <returns>Task comments corresponding to criteria</returns>
        IList<MTaskCommentInfo> Search(MTaskCommentSearchCriteria criteria);
        /// <summary>
        /// Retrieves the information associated with a given task comment.
        /// </summary>
        /// <param name="code">id of the task comment</param>
        /// <returns>Asked task comment information</returns>
        MTaskCommentInfo Load(MCode code);
        /// <summary>
        /// Updates a task comment.
        /// </summary>
        /// <param name="tmpthisinstance">the task comment to update</param>
        /// <param name="data">data to update</param>
        void Update(MCode tmpthisinstance, MTaskCommentData data);
        /// <summary>
        /// Deletes a task comment.
        /// </summary>
        /// <param name="tmpthisinstance">the task comment to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Interface for task service.
    /// </summary>
    public interface ITaskService : IService {
        /// <summary>
        /// Creates a standard task.
        /// </summary>
        /// <param name="definition">task to create</param>
        MCode Create(MTaskCreateData definition);
        /// <summary>
        /// Counts Tasks depending on search criteria.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MTaskSearchCriteria criteria);
        /// <summary>
        /// Counts the tasks of a type that require an action.
        /// </summary>
        /// <param name="taskTypeCode">code of the type of tasks to consider</param>
        /// <returns> the number of tasks that require an action (based on opportunity date)</returns>
        MLong CountTasksOfTypeWithOpportunityDate(MCode taskTypeCode);
        /// <summary>
        /// Searches tasks.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MTaskInfo> Search(MTaskSearchCriteria criteria);
        /// <summary>
        /// Searches tasks full info.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MTaskFullInfo> SearchFullInfo(MTaskSearchCriteria criteria);
        /// <summary>
        /// Gets a task
        /// </summary>
        /// <param name="instance">the task</param>
        MTaskInfo Load(MCode instance);
        /// <summary>
        /// Updates all tasks to set their opportunity dates with unopportune status.
        /// </summary>
        void ActivateInopportuneTasks();
        /// <summary>
        /// Retrieve task types that have tasks under their jurisdiction.
        /// </summary>
        /// <param name="paging">search paging</param>
        IList<MCode> SearchTypesOfTaskToDoForCurrentUser(MSearchPaging paging);
        /// <summary>
        /// Retrieves task types that have tasks under the subordinates of current user.
        /// </summary>
        /// <param name="paging">search paging</param>
        IList<MCode> SearchTypesOfTaskToMonitorForCurrentUser(MSearchPaging paging);
        /// <summary>
        /// Gets id of transfer basket for reject.
        /// </summary>
        /// <param name="taskCode">the current task</param>
        MCode GetTransferBasketForReject(MCode taskCode);
        /// <summary>
        /// Gets id of transfer basket for finish.
        /// </summary>
        /// <param name="taskCode">the current task</param>
        MCode GetTransferBasketForFinish(MCode taskCode);
        /// <summary>
        /// Marks a task with notification information.
        /// </summary>
        /// <param name="tmpthisinstance">the task to be marked</param>
        ///<param name="user">user that notified this task</param>
        ///<param name="type">type (rejection or status change) of the notification</param>
        void MarkNotify(MCode tmpthisinstance, MCode user, MCode type);
        /// <summary>
        /// Accept a task.
        /// </summary>
        /// <param name="tmpthisinstance">the accepted task</param>
        ///<param name="data">fields modified on accept task form</param>
        void Accept(MCode tmpthisinstance, MTaskData data);
        /// <summary>
        /// Progress a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to progress</param>
        ///<param name="data">fields modified on progress task form</param>
        void Progress(MCode tmpthisinstance, MTaskData data);
        /// <summary>
        /// Reassign a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to reassign</param>
        ///<param name="data">fields modified on reassign task form</param>
        ///<param name="newUser">new responsible user</param>
        void Reassign(MCode tmpthisinstance, MTaskData data, MCode newUser);
        /// <summary>
        /// Unassign a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to unassign</param>
        ///<param name="data">fields modified on unassign task form</param>
        void Unassign(MCode tmpthisinstance, MTaskData data);
        /// <summary>
        /// Rejects a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to reject</param>
        ///<param name="data">fields modified on reject task form</param>
        void Reject(MCode tmpthisinstance, MTaskMoveData data);
        /// <summary>
        /// Splits a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to split</param>
        /// <param name="splitData">task split parameters</param>
        /// <returns>collection of tasks code after split</returns>
        IList<MCode> Split(MCode tmpthisinstance, MTaskSplitData splitData);
        /// <summary>
        /// Diffuses a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to diffuse</param>
        /// <param name="diffusionData">task diffusion parameters</param>
        /// <returns>collection of tasks code after diffusion</returns>
        IList<MCode> Diffuse(MCode tmpthisinstance, MTaskDiffusionData diffusionData);
        /// <summary>
        /// Finishes a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to finish</param>
        ///<param name="data">fields modified on finish task form</param>
        void Finish(MCode tmpthisinstance, MTaskMoveData data);
        /// <summary>
        /// Archives the task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to archive</param>
        ///<param name="data">fields modified on archive task form</param>
        void Archive(MCode tmpthisinstance, MTaskData data);
        /// <summary>
        /// Cancels a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to cancel</param>
        ///<param name="data">fields modified on cancel task form</param>
        void Cancel(MCode tmpthisinstance, MTaskData data);
        /// <summary>
        /// Deletes a task.
        /// </summary>
        /// <param name="tmpthisinstance">the task to delete</param>
        void Delete(MCode tmpthisinstance);
        /// <summary>
        /// Transfers a task to a specified basket.
        /// </summary>
        /// <param name="tmpthisinstance">the task to transfer</param>
        /// <param name="data">fields modified on transfer task form</param>
        void Transfer(MCode tmpthisinstance, MTaskMoveData data);
    }

    /// <summary>
    /// Interface for task type service.
    /// </summary>
    public interface ITaskTypeService : IService {
        /// <summary>
        /// Creates a task type.
        /// </summary>
        /// <param name="definition">task type to create</param>
        MCode Create(MTaskTypeCreateData definition);
        /// <summary>
        /// Counts TaskTypes depending on search criteria.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        MInteger Count(MTaskTypeSearchCriteria criteria);
        /// <summary>
        /// Searches task types infos.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MTaskTypeInfo> SearchInfo(MTaskTypeSearchCriteria criteria);
        /// <summary>
        /// Searches task types codes.
        /// </summary>
        /// <param name="criteria">search criteria</param>
        IList<MCode> SearchCode(MTaskTypeSearchCriteria criteria);
        /// <summary>
        /// Loads a task type.
        /// </summary>
        /// <param name="instance">task type to load</param>
        MTaskTypeInfo Load(MCode instance);
        /// <summary>
        /// Updates a task type.
        /// </summary>
        /// <param name="tmpthisinstance">task type to update</param>
        /// <param name="data">data to update</param>
        void Update(MCode tmpthisinstance, MTaskTypeData data);
        /// <summary>
        /// Desactivates a task type.
        /// </summary>
        /// <param name="tmpthisinstance">code of the task type to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a task type.
        /// </summary>
        /// <param name="tmpthisinstance">code of the task type to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a task type.
        /// </summary>
        /// <param name="tmpthisinstance">code of the task type to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Theme service interface.
    /// </summary>
    public interface IThemeService : IService {
        /// <summary>
        /// Return the theme configuration for the database
        /// </summary>
        MDatabaseThemeConfiguration LoadThemeConfiguration();
        /// <summary>
        /// Saves the theme configuration for the database
        /// </summary>
        /// <param name="themeConfiguration">new theme configuration</param>
        void SaveThemeConfiguration(MDatabaseThemeConfiguration themeConfiguration);
        /// <summary>
        /// Retrieves the logo for a database.
        /// </summary>
        /// <param name="databaseCode">database.</param>
        /// <returns>database logo.</returns>
        MImage GetDatabaseLogo(MCode databaseCode);
        /// <summary>
        /// Lists available themes.
        /// </summary>
        IList<MString> ListAvailableThemes();
        /// <summary>
        /// Retrieves a theme image.
        /// </summary>
        /// <param name="imageName">name of the image.</param>
        /// <returns>Requested image.</returns>
        MImage LoadImage(MString imageName);
        /// <summary>
        /// Retrieves all theme images.
        /// </summary>
        /// <param name="lastModified">if not empty, returns only images that changed after this date</param>
        /// <returns>All images.</returns>
        IList<MImage> LoadAllImages(MDate lastModified);
        /// <summary>
        /// Lists the theme images (name and last change) through the REST theme service.
        /// </summary>
        IList<MImage> SearchImages();
        /// <summary>
        /// Downloads the file of a theme image through the REST theme service.
        /// </summary>
        /// <param name="imageName">name of the image.</param>
        TorroVan.Types.BinaryData DownloadImage(MString imageName);
    }

    /// <summary>
    /// Thesaurus service interface.
    /// </summary>
    public interface IThesaurusService : IService {
        /// <summary>
        /// Creates a thesaurus.
        /// </summary>
        /// <param name="thesaurus">thesaurus to create</param>
        MCode Create(MThesaurusCreateData thesaurus);
        /// <summary>
        /// Retrieves number of thesauruses for given search criteria.
        /// </summary>
        /// <param name="criteria">search criteria.</param>
        /// <returns>Count of thesauruses.</returns>
        MInteger Count(MThesaurusSearchCriteria criteria);
        /// <summary>
        /// Retrieves thesauruses matching a search criteria.
        /// </summary>
        /// <param name="criteria">search criteria.</param>
        /// <returns>list of thesauruses.</returns>
        IList<MThesaurusInfo> Search(MThesaurusSearchCriteria criteria);
        /// <summary>
        /// Retrieves short info for thesauruses matching a search criteria.
        /// </summary>
        /// <param name="criteria">search criteria.</param>
        /// <returns>list of thesauruses infos.</returns>
        IList<MThesaurusShortInfo> SearchShortInfo(MThesaurusSearchCriteria criteria);
        /// <summary>
        /// Loads information for a given thesaurus.
        /// </summary>
        /// <param name="code">id of the thesaurus.</param>
        /// <returns>info related to the given thesaurus</returns>
        MThesaurusInfo Load(MCode code);
        /// <summary>
        /// Updates a thesaurus.
        /// </summary>
        /// <param name="tmpthisinstance">the thesaurus to update</param>
        /// <param name="data">new data</param>
        void Update(MCode tmpthisinstance, MThesaurusData data);
        /// <summary>
        /// Desactivates a thesaurus.
        /// </summary>
        /// <param name="tmpthisinstance">thesaurus to deactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivates a thesaurus.
        /// </summary>
        /// <param name="tmpthisinstance">thesaurus to activate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a thesaurus.
        /// </summary>
        /// <param name="tmpthisinstance">thesaurus to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// User group interface.
    /// </summary>
    public interface IUserGroupService : IService {
        /// <summary>
        /// Creates a new group.
        /// </summary>
        /// <param name="definition">User group to create</param>
        MCode Create(MUserGroupCreateData definition);
        /// <summary>
        /// Count users groups.
        /// </summary>
        /// <param name="criteria">user group search criteria</param>
        MInteger Count(MUserGroupSearchCriteria criteria);
        /// <summary>
        /// Search user groups.
        /// </summary>
        /// <param name="criteria">user group search criteria</param>
        IList<MCode> SearchCode(MUserGroupSearchCriteria criteria);
        /// <summary>
        /// Searches user groups short infos.
        /// </summary>
        /// <param name="criteria">user group search criteria</param>
        IList<MUserGroupShortInfo> SearchShortInfo(MUserGroupSearchCriteria criteria);
        /// <summary>
        /// Searches user groups infos.
        /// </summary>
        /// <param name="criteria">user group search criteria</param>
        IList<MUserGroupInfo> SearchInfo(MUserGroupSearchCriteria criteria);
        /// <summary>
        /// Loads a user group.
        /// </summary>
        /// <param name="user">user group to load</param>
        MUserGroupInfo Load(MCode user);
        /// <summary>
        /// Updates an User Group.
        /// </summary>
        /// <param name="tmpthisinstance">user group to update</param>
        /// <param name="data">user group values to update</param>
        void Update(MCode tmpthisinstance, MUserGroupUpdateData data);
        /// <summary>
        /// Deactivates a user group.
        /// </summary>
        /// <param name="tmpthisinstance">code of the user group to desactivate</param>
        void Desactivate(MCode tmpthisinstance);
        /// <summary>
        /// Reactivate a user group.
        /// </summary>
        /// <param name="tmpthisinstance">code of the user group to reactivate</param>
        void Reactivate(MCode tmpthisinstance);
        /// <summary>
        /// Deletes a user group.
        /// </summary>
        /// <param name="tmpthisinstance">user group to delete</param>
        void Delete(MCode tmpthisinstance);
    }

    /// <summary>
    /// Service for user preferences persistence.
    /// </summary>
    public interface IUserPersonalizationService : IService {
        /// <summary>
        /// Store a boolean user personalization for current user.
        /// </summary>
        /// <param name="key">preference key</param>
        /// <param name="value">Value of the user boolean personalization</param>
        void PutBoolean(MUserPersonalizationKey key, MBool value);
        /// <summary>
        /// Retrieve a boolean user personalization for current user.
        /// </summary>
        /// <param name="key">user personalization key</param>
        MBool GetBoolean(MUserPersonalizationKey key);

        /// <summary>
        /// Store a boolean user personalization for given user.
        /// </summary>
        /// <param name="user">user</param>
        /// <param name="key">preference key</param>
        /// <param name="value">Value of the user boolean personalization</param>
        void PutBooleanForUser(MCode user, MUserPersonalizationKey key, MBool value);
        /// <summary>
        /// Retrieve a boolean user personalization for given user.
        /// </summary>
        /// <param name="user">user code</param>
        /// <param name="key">user personalization key</param>
        MBool GetBooleanForUser(MCode user, MUserPersonalizationKey key);


        /// <summary>
        /// Store an integer user personalization for current user.
        /// </summary>
        /// <param name="key">preference key</param>
        /// <param name="value">Value of the user integer personalization</param>
        void PutInteger(MUserPersonalizationKey key, MInteger value);
        /// <summary>
        /// Retrieve an integer user personalization for current user.
        /// </summary>
        /// <param name="key">user personalization key</param>
        MInteger GetInteger(MUserPersonalizationKey key);


        /// <summary>
        /// Store an integer user personalization for given user.
        /// </summary>
        /// <param name="user">user</param>
        /// <param name="key">preference key</param>
        /// <param name="value">Value of the user integer personalization</param>
        void PutIntegerForUser(MCode user, MUserPersonalizationKey key, MInteger value);
        /// <summary>
        /// Retrieve an integer user personalization for given user.
        /// </summary>
        /// <param name="user">user code</param>
        /// <param name="key">user personalization key</param>
        MInteger GetIntegerForUser(MCode user, MUserPersonalizationKey key);


        /// <summary>
        /// Store a string user personalization for current user.
        /// </summary>
        /// <param name="key">preference key</param>
        /// <param name="value">Value of the user string personalization</param>
        void PutString(MUserPersonalizationKey key, MString value);
        /// <summary>
        /// Retrieve a string user personalization for current user.
        /// </summary>
        /// <param name="key">user personalization key</param>
        MString GetString(MUserPersonalizationKey key);


        /// <summary>
        /// Store a string user personalization for given user.
        /// </summary>
        /// <param name="user">user</param>
        /// <param name="key">preference key</param>
        /// <param name="value">Value of the user string personalization</param>
        void PutStringForUser(MCode user, MUserPersonalizationKey key, MString value);
        /// <summary>
        /// Retrieve a string user personalization for given user.
        /// </summary>
        /// <param name="user">user code</param>
        /// <param name="key">user personalization key</param>
        MString GetStringForUser(MCode user, MUserPersonalizationKey key);
    }

}
