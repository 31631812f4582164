/*
 * Caches retention definitions in two places: per code, and as one full list stored under the
 * empty-string key. The full list is fetched with a blank criteria object and also fills the
 * per-code cache. Search returns that list whenever its criteria set no filter. Create evicts only
 * the full list, while Update, Desactivate, Reactivate and Delete evict both the code's entry and
 * the full list. Count and filtered searches go straight to the wrapped service.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
using System.IO;
namespace TorroVan.Services.Cache
{
	public class PresentationRetentionDefinitionService : IRetentionDefinitionService , IService
	{
		#region Construction
		public PresentationRetentionDefinitionService (IRetentionDefinitionService retentionDefinitionService) 
		{
			this.retentionDefinitionService = retentionDefinitionService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MRetentionDefinitionInfo>();
			this.cacheFull = new TorroVan.DataCache.Cache<string,IList<MRetentionDefinitionInfo>>();
		}
		#endregion
		#region Fields
		IRetentionDefinitionService retentionDefinitionService;
		TorroVan.DataCache.Cache<MCode, MRetentionDefinitionInfo> cache;
		TorroVan.DataCache.Cache<string,IList<MRetentionDefinitionInfo>> cacheFull ;
		#endregion
		#region Methods
		/// <summary>
		/// Loads the full list lazily and also puts each definition under its own code, so later
		/// Load calls for those codes are served from the cache. For example, a list of three
		/// definitions leaves one full-list entry and three per-code entries.
		/// </summary>
		private IList<MRetentionDefinitionInfo> FillCacheIfRequired()
		{
			IList<MRetentionDefinitionInfo> result = this.cacheFull.Get(string.Empty);
			if (result == null)
			{
				result = this.retentionDefinitionService.Search(new MRetentionDefinitionSearchCriteria());
				this.cacheFull.Put(string.Empty,result);
				foreach(MRetentionDefinitionInfo  definition in result)
				{
					this.cache.Put(definition.Code,definition);
				}
			}
			return result;
		}
		#region IRetentionDefinitionService - by Cache Purpose services
		#region Actions 
		public MCode Create(MRetentionDefinitionCreateData tmpparamdefinition)
		{
			MCode result = this.retentionDefinitionService.Create(tmpparamdefinition);
			// Dropping the full list makes the next unfiltered Search include the new definition,
			// and the per-code entries of other definitions stay.
			this.cacheFull.Remove(string.Empty);
			return result;
		}
		#endregion
		#region State
		public IList<MRetentionDefinitionInfo> Search(MRetentionDefinitionSearchCriteria criteria)
		{
			// A null criteria is treated as no filter and is served from the cached full list.
			if (criteria == null)
			{
				return FillCacheIfRequired();
			}
			else
			{
				// The cached list is used only when every filter is unset: null text and id
				// fields, empty Ids and States lists, and no duration bounds. Ids and States are
				// read through Count with no null check, so they must be non-null here.
				if (
					(criteria.Action == null && 
					criteria.CodeContaining == null &&
					criteria.LabelContaining == null &&
					criteria.DescriptionContaining == null && 
					criteria.Id == null && 
					criteria.Ids.Count == 0 && 
					criteria.State == null && 
					criteria.States.Count == 0 &&
					(!criteria.RetMinMinDuration.HasValue) &&
					(!criteria.RetMinMaxDuration.HasValue) &&
					(!criteria.RetVerMinDuration.HasValue) &&
					(!criteria.RetVerMaxDuration.HasValue)))
				{
					return FillCacheIfRequired();
				}
				else
				{
					// Setting any single filter, such as only a State, sends the query to the
					// wrapped service, and its result is not cached.
					return this.retentionDefinitionService.Search(criteria);
				}
			}
		}
		public MInteger Count(MRetentionDefinitionSearchCriteria tmpparamsearchCriteria)
		{
			return this.retentionDefinitionService.Count(tmpparamsearchCriteria);
		}
		public MRetentionDefinitionInfo Load(MCode tmpparaminstance)
		{
			MRetentionDefinitionInfo result = this.cache.Get(tmpparaminstance);
			if (result != null)
			{
				return result;
			}
			result = this.retentionDefinitionService.Load(tmpparaminstance);
			this.cache.Put(tmpparaminstance,result);
			return result;
		}
		#endregion
		#region Updates 
		/// <summary>
		/// Both the per-code entry and the full list are evicted.
		/// </summary>
		public void Update(MCode tmpthisinstance, MRetentionDefinitionUpdateData tmpparamdefinition)
		{
			this.retentionDefinitionService.Update(tmpthisinstance,tmpparamdefinition);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		#endregion
		#region Changing State 
		public void Desactivate(MCode tmpthisinstance)
		{
			this.retentionDefinitionService.Desactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		public void Reactivate(MCode tmpthisinstance)
		{
			this.retentionDefinitionService.Reactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		public void Delete(MCode tmpthisinstance)
		{
			this.retentionDefinitionService.Delete(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		#endregion
		#endregion 
		#endregion
	}
}
