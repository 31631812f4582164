/*
 * Caches single database records by code in front of an IDatabaseService. Load reads the cache and
 * fills it on a miss. Count, both searches, Register and the script, template and directory
 * getters never touch it. Every method that changes a registered database removes its entry first,
 * so the next Load fetches it again.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationDatabaseService : IDatabaseService
	{
		private IDatabaseService databaseService;
		/// <summary>
		/// Keyed by database code and holding MDatabaseInfo only. Full-info search results are
		/// never stored here.
		/// </summary>
		private TorroVan.DataCache.Cache<MCode, MDatabaseInfo> cache;

		public PresentationDatabaseService(IDatabaseService databaseService)
		{
			this.databaseService = databaseService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MDatabaseInfo>();
		}
		public MInteger Count(MDatabaseSearchCriteria criteria)
		{			return databaseService.Count(criteria);
		}
		/// <summary>
		/// Search and SearchFullInfo neither read nor fill the cache, so their results can differ
		/// from an older cached Load.
		/// </summary>
		public IList<MDatabaseInfo> Search(MDatabaseSearchCriteria criteria)
		{			return databaseService.Search(criteria);
		}
		public IList<MDatabaseFullInfo> SearchFullInfo(MDatabaseSearchCriteria criteria)
		{			return databaseService.SearchFullInfo(criteria);
		}
		/// <summary>
		/// On a miss, loads from the wrapped service and stores the result under the same id.
		/// </summary>
		public MDatabaseInfo Load(MCode id)
		{			MDatabaseInfo result = cache.Get(id);
			if (result != null)
				return result;
			else
			{
				result = databaseService.Load(id);
				cache.Put(id, result);
				return result;
			}
		}
		/// <summary>
		/// Register does not evict; the new database code is not cached yet.
		/// </summary>
		public MCode Register(MDatabaseCreateData data)
		{			return databaseService.Register(data);
		}
		/// <summary>
		/// The scripts, templates and configuration directory are fetched on each call and are not
		/// cached.
		/// </summary>
		public IList<MString> GetScripts()
		{			return databaseService.GetScripts();
		}
		public IList<MString> GetTemplates()
		{			return databaseService.GetTemplates();
		}
		public MString GetConfigurationDirectory()
		{			return databaseService.GetConfigurationDirectory();
		}
		/// <summary>
		/// AddLanguage evicts any cached entry for this database, so Load returns the
		/// current language set.
		/// </summary>
		public void AddLanguage(MCode thisinstance, MDatabaseLanguageToAdd languageToAdd)
		{
			this.cache.Remove(thisinstance);
			databaseService.AddLanguage(thisinstance, languageToAdd);
		}
		/// <summary>
		/// Updating or deleting a language evicts the same way adding one does, for the same
		/// reason.
		/// </summary>
		public void UpdateLanguage(MCode thisinstance, MDatabaseLanguageToUpdate languageToUpdate)
		{
			this.cache.Remove(thisinstance);
			databaseService.UpdateLanguage(thisinstance, languageToUpdate);		}
		public void DeleteLanguage(MCode thisinstance, MDatabaseLanguage languageToDelete)
		{
			this.cache.Remove(thisinstance);
			databaseService.DeleteLanguage(thisinstance, languageToDelete);		}
		public void Update(MCode thisinstance, MDatabaseData database)
		{
			this.cache.Remove(thisinstance);
			databaseService.Update(thisinstance, database);		}
		/// <summary>
		/// Install evicts first and passes sapwd and the options through unchanged.
		/// </summary>
		public void Install(MCode thisinstance, MString sapwd, MDatabaseConfigurationInstallOptions installOptions)
		{
			this.cache.Remove(thisinstance);
			databaseService.Install(thisinstance, sapwd, installOptions);		}
		/// <summary>
		/// Upgrade and the state changes below follow the same order: evict, then call the wrapped
		/// service.
		/// </summary>
		public void Upgrade(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			databaseService.Upgrade(thisinstance);		}
		public void Reactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			databaseService.Reactivate(thisinstance);		}
		public void Desactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			databaseService.Desactivate(thisinstance);		}
		/// <summary>
		/// Unregister removes the cached entry, so Load no longer returns the unregistered database
		/// from cache.
		/// </summary>
		public void Unregister(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			databaseService.Unregister(thisinstance);		}
	}
}
