/*
 * Puts a caching layer in front of remote service interfaces, one wrapper class per interface,
 * each holding the inner service it receives in its constructor. Wrappers that keep a cache serve
 * Load from it first, fetch from the inner service on a miss and store what they fetched. Most
 * calls that change one record forward first and then evict that record's code, so a later Load
 * fetches it again. Searches, counts, configuration calls and the wrappers without a cache forward
 * every call unchanged. Each wrapper creates its own caches, so entries are never shared between
 * instances.
 */
using System;
using System.Collections.Generic;
using TorroVan.Messages;

namespace TorroVan.Services.Cache {
	
	/// <summary>
	/// Caches storage engine records by code for Load. State changes (deactivate, reactivate,
	/// read-only) evict the record after they reach the inner service.
	/// </summary>
	public class PresentationStorageEnginesService : IStorageEnginesService, IService {
		
		
		/// <summary>
		/// Inner service that receives every call. It is set once in the constructor and never
		/// replaced.
		/// </summary>
		private IStorageEnginesService storageEnginesService;
		
		/// <summary>
		/// Per-instance cache of engine records keyed by code. It is filled only by Load and
		/// emptied entry by entry by the state-changing calls.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MStorageEngineInfo> cache;
		
		
		public PresentationStorageEnginesService(IStorageEnginesService storageEnginesService) {
			this.storageEnginesService = storageEnginesService;
			cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MStorageEngineInfo>();
		}
		
		
		/// <summary>
		/// Searches and counts skip the cache and go to the inner service on every call. A search
		/// can therefore show a newer state than a record that Load still holds in cache.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MStorageEngineSearchCriteria criteria) {
			return this.storageEnginesService.SearchCode(criteria);
		}
		
		
		public System.Collections.Generic.IList<TorroVan.Messages.MStorageEngineInfo> SearchInfo(TorroVan.Messages.MStorageEngineSearchCriteria criteria) {
			return this.storageEnginesService.SearchInfo(criteria);
		}
		
		
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MStorageEngineSearchCriteria criteria) {
			return this.storageEnginesService.Count(criteria);
		}
		
		
		/// <summary>
		/// Read-through lookup: a cache hit returns at once without a remote call. A miss calls the
		/// inner Load and stores the result under the same code. Example: two Loads of code A reach
		/// the inner service once, unless A is evicted in between.
		/// </summary>
		public TorroVan.Messages.MStorageEngineInfo Load(TorroVan.Messages.MCode id) {
			TorroVan.Messages.MStorageEngineInfo retour;
			retour = this.cache.@Get(id);
			// A null from the cache counts as a miss. If the inner service returns null, that null
			// is stored, but the next Load still misses and calls the inner service again.
			if ((retour != null)) {
				return retour;
			}
			retour = this.storageEnginesService.Load(id);
			// Stored only after the inner call returns. If Load throws, nothing is cached and the
			// exception reaches the caller.
			this.cache.@Put(id, retour);
			return retour;
		}
		
		
		/// <summary>
		/// Forwards first and evicts second. If the inner call throws, Remove is not reached and
		/// the cached record stays as it was.
		/// </summary>
		public void Desactivate(TorroVan.Messages.MCode thisinstance) {
			this.storageEnginesService.Desactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		
		/// <summary>
		/// Same forward-then-evict order as Desactivate, so the next Load reads the reactivated
		/// state from the inner service.
		/// </summary>
		public void Reactivate(TorroVan.Messages.MCode thisinstance) {
			this.storageEnginesService.Reactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		
		/// <summary>
		/// This changes the engine's state, so the cached record is evicted after the remote call.
		/// </summary>
		public void ActivateReadOnly(TorroVan.Messages.MCode thisinstance) {
			this.storageEnginesService.ActivateReadOnly(thisinstance);
			this.cache.Remove(thisinstance);
		}
	}
	
	/// <summary>
	/// Forwards every call to an IStorageEngineTSMService and keeps no cache, so configuration,
	/// class lookups and link changes reach the inner service on each call.
	/// </summary>
	public class PresentationStorageEngineDR550Service : IStorageEngineTSMService, IService {
		
		private IStorageEngineTSMService storageEngineTSMService;
		
		/// <summary>
		/// The constructor parameter name differs from the field name, but both refer to the same
		/// IStorageEngineTSMService instance.
		/// </summary>
		public PresentationStorageEngineDR550Service(IStorageEngineTSMService storageEngineDR550Service) {
			this.storageEngineTSMService = storageEngineDR550Service;
		}

		/// <summary>
		/// Not cached, so a StoreConfiguration followed by LoadConfiguration returns whatever the
		/// inner service now holds.
		/// </summary>
		public TorroVan.Messages.MTSMConfiguration LoadConfiguration() {
			return this.storageEngineTSMService.LoadConfiguration();
		}

		/// <summary>
		/// Maps a retention definition code to a management class code through the inner service on
		/// each call.
		/// </summary>
		public TorroVan.Messages.MCode GetManagementClassCode(TorroVan.Messages.MCode retentionDefinition) {
			return this.storageEngineTSMService.GetManagementClassCode(retentionDefinition);
		}

		public void StoreConfiguration(TorroVan.Messages.MTSMConfiguration configuration) {
			this.storageEngineTSMService.StoreConfiguration(configuration);
		}

		public System.Collections.Generic.IList<TorroVan.Messages.MTSMManagementClass> Search() {
			return this.storageEngineTSMService.Search();
		}

		/// <summary>
		/// Link and Unlink change state only in the inner service. This wrapper holds nothing to
		/// evict.
		/// </summary>
		public void Link(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MCode retentionDefinition) {
			this.storageEngineTSMService.Link(thisinstance, retentionDefinition);
		}

		public void Unlink(TorroVan.Messages.MCode thisinstance) {
			this.storageEngineTSMService.Unlink(thisinstance);
		}
	}
	
	/// <summary>
	/// Forwards every call to an IStorageEngineXAMService with no cache. It has the same shape as
	/// the TSM wrapper above, but uses management policies instead of management classes.
	/// </summary>
	public class PresentationStorageEngineXAMService : IStorageEngineXAMService, IService {
		
		private IStorageEngineXAMService storageEngineXAMService;
		
		public PresentationStorageEngineXAMService(IStorageEngineXAMService storageEngineXAMService) {
			this.storageEngineXAMService = storageEngineXAMService;
		}

		public TorroVan.Messages.MXAMConfiguration LoadConfiguration() {
			return this.storageEngineXAMService.LoadConfiguration();
		}

		/// <summary>
		/// Looks up a management policy code for a retention definition on each call, with nothing
		/// stored locally.
		/// </summary>
		public TorroVan.Messages.MCode GetManagementPolicyCode(TorroVan.Messages.MCode retentionDefinition) {
			return this.storageEngineXAMService.GetManagementPolicyCode(retentionDefinition);
		}

		public void StoreConfiguration(TorroVan.Messages.MXAMConfiguration configuration) {
			this.storageEngineXAMService.StoreConfiguration(configuration);
		}

		public System.Collections.Generic.IList<TorroVan.Messages.MXAMManagementPolicy> Search() {
			return this.storageEngineXAMService.Search();
		}

		public void Link(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MCode retentionDefinition) {
			this.storageEngineXAMService.Link(thisinstance, retentionDefinition);
		}

		public void Unlink(TorroVan.Messages.MCode thisinstance) {
			this.storageEngineXAMService.Unlink(thisinstance);
		}
	}
	
	/// <summary>
	/// Caches task comment records for Load. Its members implement ITaskCommentService explicitly,
	/// so callers reach them only through that interface type, not through this class type.
	/// </summary>
	public class PresentationTaskCommentService : ITaskCommentService, IService {
		
		private ITaskCommentService taskCommentService;
		
		/// <summary>
		/// Per-instance cache of comment records keyed by code, filled only by Load.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskCommentInfo> cache;
		public PresentationTaskCommentService(ITaskCommentService taskCommentService) {
            this.taskCommentService = taskCommentService;
            this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskCommentInfo>();
        }

        /// <summary>
        /// Create returns the new code from the inner service and adds nothing to the cache. The
        /// record is cached only when Load first asks for it.
        /// </summary>
        TorroVan.Messages.MCode ITaskCommentService.Create(TorroVan.Messages.MTaskCommentData comment) {
			return this.taskCommentService.Create(comment);
		}
		
		TorroVan.Messages.MInteger ITaskCommentService.Count(TorroVan.Messages.MTaskCommentSearchCriteria criteria) {
			return this.taskCommentService.Count(criteria);
		}
		
		System.Collections.Generic.IList<TorroVan.Messages.MTaskCommentInfo> ITaskCommentService.Search(TorroVan.Messages.MTaskCommentSearchCriteria criteria) {
			return this.taskCommentService.Search(criteria);
		}

        /// <summary>
        /// Read-through lookup: a non-null cache hit is returned directly. Otherwise the inner Load
        /// result is stored under the code and returned.
        /// </summary>
        TorroVan.Messages.MTaskCommentInfo ITaskCommentService.Load(TorroVan.Messages.MCode code)
        {
            TorroVan.Messages.MTaskCommentInfo retour;
            retour = this.cache.Get(code);
            if ((retour != null))
            {
                return retour;
            }
            retour = this.taskCommentService.Load(code);
            this.cache.Put(code, retour);
            return retour;
        }
		
		void ITaskCommentService.Update(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskCommentData data) {
			this.taskCommentService.Update(thisinstance, data);
		}
		
		void ITaskCommentService.Delete(TorroVan.Messages.MCode thisinstance) {
			this.taskCommentService.Delete(thisinstance);
		}
	}
	
	/// <summary>
	/// Caches task records by code for Load. Every workflow step that takes a single task code
	/// forwards and then evicts that code, except the calls named in the existing remark further
	/// down.
	/// </summary>
	public class PresentationTaskService : ITaskService, IService {
		
		private ITaskService taskService;
		
		/// <summary>
		/// Per-instance cache of task records keyed by code. Only Load adds entries to it.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskInfo> cache;
		
		public PresentationTaskService(ITaskService taskService) {
			this.taskService = taskService;
			this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskInfo>();
		}
		
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MTaskCreateData definition) {
            return this.taskService.Create(definition);
		}
		
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MTaskSearchCriteria criteria) {
            return this.taskService.Count(criteria);
		}
		
		/// <summary>
		/// Search and SearchFullInfo return lists straight from the inner service and never fill
		/// the per-code cache.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MTaskInfo> Search(TorroVan.Messages.MTaskSearchCriteria criteria) {
			return this.taskService.Search(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MTaskFullInfo> SearchFullInfo(TorroVan.Messages.MTaskSearchCriteria criteria) {
			return this.taskService.SearchFullInfo(criteria);
		}
		
		/// <summary>
		/// On a cache hit no remote call is made. On a miss the fetched task is stored under its
		/// code. Example: Load(T), then Accept(T), then Load(T) makes two inner Load calls, because
		/// Accept evicts T.
		/// </summary>
		public TorroVan.Messages.MTaskInfo Load(TorroVan.Messages.MCode instance) {
            TorroVan.Messages.MTaskInfo retour;
            retour = this.cache.Get(instance);
            if ((retour != null))
            {
                return retour;
            }
            retour = this.taskService.Load(instance);
            this.cache.Put(instance, retour);
            return retour;
		}

		/// <summary>
		/// Takes no task code and forwards only, so no cache entry is touched.
		/// </summary>
		public void ActivateInopportuneTasks() {
            this.taskService.ActivateInopportuneTasks();
		}

		/// <summary>
		/// Evicts only the task code given. The user and type codes are just passed through to the
		/// inner service.
		/// </summary>
		public void MarkNotify(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MCode user, TorroVan.Messages.MCode type) {
            this.taskService.MarkNotify(thisinstance, user, type);
            this.cache.Remove(thisinstance);
        }

        /// <summary>
        /// Accept, Progress, Reassign, Reject, Finish, Archive, Cancel and Delete all forward first
        /// and evict second. If the inner call throws, the cached task stays in place.
        /// </summary>
        public void Accept(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskData data) {
			this.taskService.Accept(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		public void Progress(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskData data) {
			this.taskService.Progress(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		/// <summary>
		/// Evicts only the task code. The new user code is passed through unchanged.
		/// </summary>
		public void Reassign(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskData data, TorroVan.Messages.MCode newUser) {
			this.taskService.Reassign(thisinstance, data, newUser);
            this.cache.Remove(thisinstance);
		}
		
		public void Reject(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskMoveData data) {
			this.taskService.Reject(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		public void Finish(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskMoveData data) {
			this.taskService.Finish(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		public void Archive(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskData data) {
			this.taskService.Archive(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		public void Cancel(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskData data) {
			this.taskService.Cancel(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		/// <summary>
		/// After Delete the code is gone from the cache, so a later Load goes to the inner service
		/// and gets whatever it returns for a deleted task.
		/// </summary>
		public void Delete(TorroVan.Messages.MCode thisinstance) {
			this.taskService.Delete(thisinstance);
            this.cache.Remove(thisinstance);
		}
		
		/// <summary>
		/// Both paged type lists go to the inner service on each call. The paging object is passed
		/// through as given.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchTypesOfTaskToDoForCurrentUser(TorroVan.Messages.MSearchPaging paging) {
			return this.taskService.SearchTypesOfTaskToDoForCurrentUser(paging);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchTypesOfTaskToMonitorForCurrentUser(TorroVan.Messages.MSearchPaging paging) {
			return this.taskService.SearchTypesOfTaskToMonitorForCurrentUser(paging);
		}
		
		/// <summary>
		/// The count comes from the inner service on each call and does not use or touch the cache.
		/// </summary>
		public TorroVan.Messages.MLong CountTasksOfTypeWithOpportunityDate(TorroVan.Messages.MCode taskTypeCode) {
			return this.taskService.CountTasksOfTypeWithOpportunityDate(taskTypeCode);
		}
		
		/// <summary>
		/// Unassign, Split and Diffuse do not evict the cache, so Load can return the
		/// task as it stood before these calls.
		/// </summary>
		public void Unassign(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskData data) {
			this.taskService.Unassign(thisinstance, data);
		}
		
		/// <summary>
		/// Returns the inner service's list of codes as received.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> Split(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskSplitData splitData) {
			return this.taskService.Split(thisinstance, splitData);
		}
		
		/// <summary>
		/// Same forward-then-evict order as the other workflow moves.
		/// </summary>
		public void Transfer(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskMoveData data) {
			this.taskService.Transfer(thisinstance, data);
            this.cache.Remove(thisinstance);
		}
		
		/// <summary>
		/// Basket lookups for reject and finish are read-only and forwarded without caching.
		/// </summary>
		public TorroVan.Messages.MCode GetTransferBasketForReject(TorroVan.Messages.MCode taskCode) {
			return this.taskService.GetTransferBasketForReject(taskCode);
		}
		
		public TorroVan.Messages.MCode GetTransferBasketForFinish(TorroVan.Messages.MCode taskCode) {
			return this.taskService.GetTransferBasketForFinish(taskCode);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> Diffuse(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskDiffusionData diffusionData) {
			return this.taskService.Diffuse(thisinstance, diffusionData);
		}
	}
	
	/// <summary>
	/// Caches task type records by code for Load. Update, deactivation, reactivation and deletion
	/// each evict the type after forwarding.
	/// </summary>
	public class PresentationTaskTypeService : ITaskTypeService, IService {
		
		private ITaskTypeService taskTypeService;
		
		/// <summary>
		/// Per-instance cache of task type records keyed by code.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskTypeInfo> cache;
		
		public PresentationTaskTypeService(ITaskTypeService taskTypeService) {
			this.taskTypeService = taskTypeService;
			this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskTypeInfo>();
		}
		
		/// <summary>
		/// Create and the searches forward without adding anything to the cache.
		/// </summary>
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MTaskTypeCreateData definition) {
			return this.taskTypeService.Create(definition);
		}
		
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MTaskTypeSearchCriteria criteria) {
			return this.taskTypeService.Count(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MTaskTypeInfo> SearchInfo(TorroVan.Messages.MTaskTypeSearchCriteria criteria) {
			return this.taskTypeService.SearchInfo(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MTaskTypeSearchCriteria criteria) {
			return this.taskTypeService.SearchCode(criteria);
		}
		
		/// <summary>
		/// Read-through lookup: return the cached type if present. Otherwise fetch it, store it and
		/// return it.
		/// </summary>
		public TorroVan.Messages.MTaskTypeInfo Load(TorroVan.Messages.MCode instance) {
			TorroVan.Messages.MTaskTypeInfo retour;
			retour = this.cache.Get(instance);
			if ((retour != null)) {
				return retour;
			}
			retour = this.taskTypeService.Load(instance);
			this.cache.Put(instance, retour);
			return retour;
		}

		/// <summary>
		/// Evicting after Update makes the next Load return the updated type from the inner
		/// service.
		/// </summary>
		public void Update(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MTaskTypeData data) {
			this.taskTypeService.Update(thisinstance, data);
			this.cache.Remove(thisinstance);
		}
		
		public void Desactivate(TorroVan.Messages.MCode thisinstance) {
			this.taskTypeService.Desactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		public void Reactivate(TorroVan.Messages.MCode thisinstance) {
			this.taskTypeService.Reactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		/// <summary>
		/// Delete evicts, so a deleted type is not served from cache afterwards.
		/// </summary>
		public void Delete(TorroVan.Messages.MCode thisinstance) {
			this.taskTypeService.Delete(thisinstance);
			this.cache.Remove(thisinstance);
		}
	}
	
	/// <summary>
	/// Forwards theme configuration, logos and image calls to an IThemeService on each call.
	/// </summary>
	public class PresentationThemeService : IThemeService, IService {
		
		
		private IThemeService themeService;
		
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskInfo> cache;
		
		
		public PresentationThemeService(IThemeService themeService) {
			this.themeService = themeService;
			this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MTaskInfo>();
		}
		
		
		/// <summary>
		/// Theme configuration is read from the inner service on each call. A
		/// SaveThemeConfiguration followed by LoadThemeConfiguration reflects the save as far as
		/// the inner service does.
		/// </summary>
		public TorroVan.Messages.MDatabaseThemeConfiguration LoadThemeConfiguration() {
			return this.themeService.LoadThemeConfiguration();
		}
		
		
		public void SaveThemeConfiguration(TorroVan.Messages.MDatabaseThemeConfiguration themeConfiguration) {
			this.themeService.SaveThemeConfiguration(themeConfiguration);
		}
		
		
		/// <summary>
		/// Fetches the logo for the given database code from the inner service on each call.
		/// </summary>
		public TorroVan.Messages.MImage GetDatabaseLogo(TorroVan.Messages.MCode databaseCode) {
			return this.themeService.GetDatabaseLogo(databaseCode);
		}
		
		
		public System.Collections.Generic.IList<TorroVan.Messages.MString> ListAvailableThemes() {
			return this.themeService.ListAvailableThemes();
		}
		
		
		public TorroVan.Messages.MImage LoadImage(TorroVan.Messages.MString imageName) {
			return this.themeService.LoadImage(imageName);
		}
		
		/// <summary>
		/// The lastModified date is handed to the inner service unchanged. Any filtering by date
		/// happens there.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MImage> LoadAllImages(TorroVan.Messages.MDate lastModified) {
			return this.themeService.LoadAllImages(lastModified);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MImage> SearchImages() {
			return this.themeService.SearchImages();
		}
		
		/// <summary>
		/// Returns the binary content from the inner service as received.
		/// </summary>
		public TorroVan.Types.BinaryData DownloadImage(TorroVan.Messages.MString imageName) {
			return this.themeService.DownloadImage(imageName);
		}
	}
	
	/// <summary>
	/// Caches thesaurus records by code for Load. Each of the four state-changing calls evicts the
	/// record after forwarding.
	/// </summary>
	public class PresentationThesaurusService : IThesaurusService, IService {
		
		private IThesaurusService thesaurusService;
		
		/// <summary>
		/// Per-instance cache of thesaurus records keyed by code.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MThesaurusInfo> cache;
		
		public PresentationThesaurusService(IThesaurusService thesaurusService) {
			this.thesaurusService = thesaurusService;
			this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MThesaurusInfo>();
		}
		
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MThesaurusCreateData thesaurus) {
			return this.thesaurusService.Create(thesaurus);
		}
		
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MThesaurusSearchCriteria criteria) {
			return this.thesaurusService.Count(criteria);
		}
		
		/// <summary>
		/// Search and SearchShortInfo are forwarded on every call and never fill the per-code
		/// cache.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MThesaurusInfo> Search(TorroVan.Messages.MThesaurusSearchCriteria criteria) {
			return this.thesaurusService.Search(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MThesaurusShortInfo> SearchShortInfo(TorroVan.Messages.MThesaurusSearchCriteria criteria) {
			return this.thesaurusService.SearchShortInfo(criteria);
		}
		
		/// <summary>
		/// Read-through lookup keyed by the thesaurus code. A non-null hit skips the inner service.
		/// </summary>
		public TorroVan.Messages.MThesaurusInfo Load(TorroVan.Messages.MCode code) {
			TorroVan.Messages.MThesaurusInfo retour;
			retour = this.cache.Get(code);
			if ((retour != null)) {
				return retour;
			}
			retour = this.thesaurusService.Load(code);
			this.cache.Put(code, retour);
			return retour;
		}
		
		/// <summary>
		/// Update, Desactivate, Reactivate and Delete all forward before evicting. An exception
		/// from the inner service leaves the cache entry in place.
		/// </summary>
		public void Update(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MThesaurusData data) {
			this.thesaurusService.Update(thisinstance, data);
			this.cache.Remove(thisinstance);
		}
		
		public void Desactivate(TorroVan.Messages.MCode thisinstance) {
			this.thesaurusService.Desactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		public void Reactivate(TorroVan.Messages.MCode thisinstance) {
			this.thesaurusService.Reactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		public void Delete(TorroVan.Messages.MCode thisinstance) {
			this.thesaurusService.Delete(thisinstance);
			this.cache.Remove(thisinstance);
		}
	}
	
	/// <summary>
	/// Caches user group records by code for Load. Group updates, deactivation, reactivation and
	/// deletion evict the group after forwarding.
	/// </summary>
	public class PresentationUserGroupService : IUserGroupService, IService {
		
		private IUserGroupService userGroupService;
		
		/// <summary>
		/// Per-instance cache of group records keyed by code, filled only by Load.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MUserGroupInfo> cache;
		
		private TorroVan.DataCache.Cache<string, System.Collections.Generic.IList<TorroVan.Messages.MUserGroupShortInfo>> cacheFull;
		
		public PresentationUserGroupService(IUserGroupService userGroupService) {
			this.userGroupService = userGroupService;
			this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MUserGroupInfo>();
			this.cacheFull = new TorroVan.DataCache.Cache<string, System.Collections.Generic.IList<TorroVan.Messages.MUserGroupShortInfo>>();
		}
		
		/// <summary>
		/// Create, Count and all three searches forward directly and leave both caches untouched.
		/// </summary>
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MUserGroupCreateData definition) {
            return this.userGroupService.Create(definition);
		}
		
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MUserGroupSearchCriteria criteria) {
            return this.userGroupService.Count(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MUserGroupSearchCriteria criteria) {
            return this.userGroupService.SearchCode(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MUserGroupShortInfo> SearchShortInfo(TorroVan.Messages.MUserGroupSearchCriteria criteria) {
            return this.userGroupService.SearchShortInfo(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MUserGroupInfo> SearchInfo(TorroVan.Messages.MUserGroupSearchCriteria criteria) {
            return this.userGroupService.SearchInfo(criteria);
		}
		
		/// <summary>
		/// The code passed in keys the cache. On a miss it is sent to the inner Load, and the
		/// result is stored under it.
		/// </summary>
		public TorroVan.Messages.MUserGroupInfo Load(TorroVan.Messages.MCode user) {
            TorroVan.Messages.MUserGroupInfo retour;
            retour = this.cache.Get(user);
            if ((retour != null))
            {
                return retour;
            }
            retour = this.userGroupService.Load(user);
            this.cache.Put(user, retour);
            return retour;
		}
		
		/// <summary>
		/// Evicting after Update makes the next Load read the updated group.
		/// </summary>
		public void Update(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MUserGroupUpdateData data) {
			this.userGroupService.Update(thisinstance, data);
            this.cache.Remove(thisinstance);
        }
        
        public void Desactivate(TorroVan.Messages.MCode thisinstance) {
			this.userGroupService.Desactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		public void Reactivate(TorroVan.Messages.MCode thisinstance) {
			this.userGroupService.Reactivate(thisinstance);
			this.cache.Remove(thisinstance);
		}
		
		public void Delete(TorroVan.Messages.MCode thisinstance) {
			this.userGroupService.Delete(thisinstance);
			this.cache.Remove(thisinstance);
		}
	}
	
	/// <summary>
	/// Forwards every personalization read and write to an IUserPersonalizationService with no
	/// cache. A Put followed by a Get always makes two remote calls.
	/// </summary>
	public class PresentationUserPersonalizationService : IUserPersonalizationService, IService {
		
		private IUserPersonalizationService userPersonalizationService;
		
		
		public PresentationUserPersonalizationService(IUserPersonalizationService userPersonalizationService) {
			this.userPersonalizationService = userPersonalizationService;
		}
		
		
		/// <summary>
		/// The key-only Put and Get methods leave user selection to the inner service. The ForUser
		/// variants below pass an explicit user code along with the key.
		/// </summary>
		public void PutBoolean(TorroVan.Messages.MUserPersonalizationKey key, TorroVan.Messages.MBool value) {
			this.userPersonalizationService.PutBoolean(key, value);
		}
		
		
		public TorroVan.Messages.MBool GetBoolean(TorroVan.Messages.MUserPersonalizationKey key) {
			return this.userPersonalizationService.GetBoolean(key);
		}
		
		
		public void PutInteger(TorroVan.Messages.MUserPersonalizationKey key, TorroVan.Messages.MInteger value) {
			this.userPersonalizationService.PutInteger(key, value);
		}
		
		
		public TorroVan.Messages.MInteger GetInteger(TorroVan.Messages.MUserPersonalizationKey key) {
			return this.userPersonalizationService.GetInteger(key);
		}
		
		
		public void PutString(TorroVan.Messages.MUserPersonalizationKey key, TorroVan.Messages.MString value) {
			this.userPersonalizationService.PutString(key, value);
		}
		
		
		public TorroVan.Messages.MString GetString(TorroVan.Messages.MUserPersonalizationKey key) {
			return this.userPersonalizationService.GetString(key);
		}
		
		
		/// <summary>
		/// Same as PutBoolean, but the user code is passed explicitly along with the key.
		/// </summary>
		public void PutBooleanForUser(TorroVan.Messages.MCode user, TorroVan.Messages.MUserPersonalizationKey key, TorroVan.Messages.MBool value) {
			this.userPersonalizationService.PutBooleanForUser(user, key, value);
		}
		
		
		public TorroVan.Messages.MBool GetBooleanForUser(TorroVan.Messages.MCode user, TorroVan.Messages.MUserPersonalizationKey key) {
			return this.userPersonalizationService.GetBooleanForUser(user, key);
		}
		
		
		public void PutIntegerForUser(TorroVan.Messages.MCode user, TorroVan.Messages.MUserPersonalizationKey key, TorroVan.Messages.MInteger value) {
			this.userPersonalizationService.PutIntegerForUser(user, key, value);
		}
		
		
		public TorroVan.Messages.MInteger GetIntegerForUser(TorroVan.Messages.MCode user, TorroVan.Messages.MUserPersonalizationKey key) {
			return this.userPersonalizationService.GetIntegerForUser(user, key);
		}
		
		
		public void PutStringForUser(TorroVan.Messages.MCode user, TorroVan.Messages.MUserPersonalizationKey key, TorroVan.Messages.MString value) {
			this.userPersonalizationService.PutStringForUser(user, key, value);
		}
		
		
		public TorroVan.Messages.MString GetStringForUser(TorroVan.Messages.MCode user, TorroVan.Messages.MUserPersonalizationKey key) {
			return this.userPersonalizationService.GetStringForUser(user, key);
		}
	}
	
	/// <summary>
	/// Caches users three ways: single records by code, the current user under one fixed key, and
	/// the full unfiltered short-info list under one key. Searches that set any filter bypass the
	/// full-list cache.
	/// </summary>
	public class PresentationUserService : IUserService, IService {
		
		/// <summary>
		/// Fixed key for the one entry in cacheCurrentUser.
		/// </summary>
		private const string CURRENT_USER = "CU";
		
		private IUserService userService;
		
		/// <summary>
		/// Per-code cache of user records, filled by Load and evicted by the per-user change calls.
		/// </summary>
		private TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MUserInfo> cache;
		
		/// <summary>
		/// Holds at most one entry, stored under CURRENT_USER by LoadCurrentUser.
		/// </summary>
		private TorroVan.DataCache.Cache<string, TorroVan.Messages.MUserInfo> cacheCurrentUser;
		
		/// <summary>
		/// Holds at most one entry, the unfiltered short-info list stored under string.Empty by
		/// FillCacheIfRequired.
		/// </summary>
		private TorroVan.DataCache.Cache<string, System.Collections.Generic.IList<TorroVan.Messages.MUserShortInfo>> cacheFull;
		
		
		public PresentationUserService(IUserService userService) {
			this.userService = userService;
			this.cache = new TorroVan.DataCache.Cache<TorroVan.Messages.MCode, TorroVan.Messages.MUserInfo>();
			this.cacheCurrentUser = new TorroVan.DataCache.Cache<string, TorroVan.Messages.MUserInfo>();
			this.cacheFull = new TorroVan.DataCache.Cache<string, System.Collections.Generic.IList<TorroVan.Messages.MUserShortInfo>>();
		}
		
		/// <summary>
		/// Returns the cached full list if present. Otherwise it runs one inner search with freshly
		/// built empty criteria, stores the result and returns it. A null result is stored, but it
		/// counts as a miss on the next call.
		/// </summary>
		private System.Collections.Generic.IList<TorroVan.Messages.MUserShortInfo> FillCacheIfRequired() {
			System.Collections.Generic.IList<TorroVan.Messages.MUserShortInfo> retour;
			retour = this.cacheFull.@Get(string.Empty);
			if ((retour == null)) {
				TorroVan.Messages.MUserSearchCriteria criteria;
				// New criteria with no filters set, so the inner search is asked for the
				// unfiltered list.
				criteria = new TorroVan.Messages.MUserSearchCriteria();
				retour = this.userService.SearchShortInfo(criteria);
				this.cacheFull.@Put(string.Empty, retour);
			}
			return retour;
		}
		public TorroVan.Messages.MUserCreateData PrepareCreate(TorroVan.Messages.MUserCreateData userCreateData) {
			return this.userService.PrepareCreate(userCreateData);
		}

		public TorroVan.Messages.MCode Create(TorroVan.Messages.MUserCreateData user) {
			return this.userService.Create(user);
		}
		
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MUserSearchCriteria criteria) {
			return this.userService.Count(criteria);
		}
		
		public System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MUserSearchCriteria criteria) {
			return this.userService.SearchCode(criteria);
		}
		
		/// <summary>
		/// Null criteria, or criteria with every listed filter unset, return the cached full list.
		/// Any set filter sends the call to the inner service. Example: criteria with only Email
		/// set go remote, while criteria with nothing set reuse the list from the first unfiltered
		/// call.
		/// </summary>
		public System.Collections.Generic.IList<TorroVan.Messages.MUserShortInfo> SearchShortInfo(TorroVan.Messages.MUserSearchCriteria criteria) {
            if ((criteria == null))
            {
                return this.FillCacheIfRequired();
            }
            // Nullable filters count as set when non-null, and the collections Ids and States
            // count as set when non-empty. Ids and States are read through Count, so this check
            // expects both to be non-null. Fields not listed here do not affect the choice.
            if ((criteria.CodeContaining != null) || (criteria.LabelContaining != null)
                        || (criteria.DescriptionContaining != null)
                        || (criteria.Language != null)
                        || (criteria.Email != null)
                        || (criteria.Id != null)
                        || (criteria.Ids.Count != 0)
                        || (criteria.State != null)
                        || (criteria.States.Count != 0)
                        || (criteria.InGroup != null)
                        || (criteria.BasketAllowed != null)
                        || (criteria.BasketAllowedDirectly != null)
                        || (criteria.BasketAllowedIndirectly != null)
                        || (criteria.BasketSupervised != null)
                        || (criteria.BasketSupervisedDirectly != null)
                        || (criteria.BasketSupervisedIndirectly != null)
                        || (criteria.BasketCreatable != null)
                        || (criteria.BasketCreatableDirectly != null)
                        || (criteria.BasketCreatableIndirectly != null)
                        || (criteria.FilterOnIndexCard != null))
            {
                return this.userService.SearchShortInfo(criteria);
            }
            // No listed filter is set, so the criteria are not sent anywhere. The shared full list
            // is returned instead.
            return this.FillCacheIfRequired();
        }
        
        /// <summary>
        /// SearchInfo has no cache path and is forwarded regardless of the criteria.
        /// </summary>
        public System.Collections.Generic.IList<TorroVan.Messages.MUserInfo> SearchInfo(TorroVan.Messages.MUserSearchCriteria criteria) {
            return this.userService.SearchInfo(criteria);
		}
		
		/// <summary>
		/// Test is forwarded on every call and its result is not cached.
		/// </summary>
		public TorroVan.Messages.MBool Test(TorroVan.Messages.MCode user) {
			return this.userService.Test(user);
		}
		
		/// <summary>
		/// Read-through lookup by user code: a non-null hit returns at once. A miss fetches the
		/// user, stores it under the code and returns it.
		/// </summary>
		public TorroVan.Messages.MUserInfo Load(TorroVan.Messages.MCode user) {
			TorroVan.Messages.MUserInfo retour;
			retour = this.cache.Get(user);
			if ((retour != null)) {
				return retour;
			}
			retour = this.userService.Load(user);
			this.cache.Put(user, retour);
			return retour;
		}
		
		/// <summary>
		/// Same read-through pattern, keyed by the fixed CURRENT_USER key instead of a user code.
		/// The first call fetches the current user, and later calls return the stored record.
		/// </summary>
		public TorroVan.Messages.MUserInfo LoadCurrentUser() {
			TorroVan.Messages.MUserInfo retour;
			retour = this.cacheCurrentUser.@Get(CURRENT_USER);
			if ((retour != null)) {
				return retour;
			}
			retour = this.userService.LoadCurrentUser();
			this.cacheCurrentUser.@Put(CURRENT_USER, retour);
			return retour;
		}
		
		/// <summary>
		/// Forwards and then evicts the code from the per-code cache, so the next Load refetches
		/// the user.
		/// </summary>
		public void Update(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MUserUpdateData data) {
			this.userService.Update(thisinstance, data);
            this.cache.Remove(thisinstance);
        }

        /// <summary>
        /// Evicts after the password change reaches the inner service. If that call throws, the
        /// cached record stays.
        /// </summary>
        public void ChangePassword(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MPasswordChange passwordChange) {
			this.userService.ChangePassword(thisinstance, passwordChange);
            this.cache.Remove(thisinstance);
        }

        public void Desactivate(TorroVan.Messages.MCode thisinstance) {
			this.userService.Desactivate(thisinstance);
            this.cache.Remove(thisinstance);
        }

        public void Reactivate(TorroVan.Messages.MCode thisinstance) {
			this.userService.Reactivate(thisinstance);
            this.cache.Remove(thisinstance);
        }

        /// <summary>
        /// Delete evicts the code, so Load goes back to the inner service for that user.
        /// </summary>
        public void Delete(TorroVan.Messages.MCode thisinstance) {
			this.userService.Delete(thisinstance);
            this.cache.Remove(thisinstance);
        }

        /// <summary>
        /// User configuration is read and saved through the inner service on each call, with
        /// nothing cached here.
        /// </summary>
        public TorroVan.Messages.MUsersConfiguration LoadConfiguration() {
			return this.userService.LoadConfiguration();
		}
		
		public void SaveConfiguration(TorroVan.Messages.MUsersConfiguration usersConfiguration) {
			this.userService.SaveConfiguration(usersConfiguration);
		}
		
		/// <summary>
		/// Returns the model produced by the inner service from the model and context given, and
		/// caches nothing.
		/// </summary>
		public TorroVan.Messages.MIndexModelInfo UpdateIndexModelBasedOnContext(TorroVan.Messages.MIndexModelInfo model, TorroVan.Messages.MUserCreateData context) {
			return this.userService.UpdateIndexModelBasedOnContext(model, context);
		}
		
		public void UpdateIndexCard(TorroVan.Messages.MCode thisinstance, TorroVan.Messages.MIndexCard card) {
			this.userService.UpdateIndexCard(thisinstance, card);
		}
	}
}
