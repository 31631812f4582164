/*
 * Wraps an IAccessControlListService and keeps three caches in front of it. The first holds single
 * ACLs by code, the second holds instance info by code, and the third holds the full unfiltered
 * list in one slot keyed by string.Empty. Reads fill these caches from the wrapped service. Create
 * drops only the full list, while each other write drops all three entries for that code before
 * calling through.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationAccessControlListService : IAccessControlListService
	{
		private IAccessControlListService accessControlListService;
		private TorroVan.DataCache.Cache<MCode, MAccessControlListInfo> cache;
		private TorroVan.DataCache.Cache<MCode, MAccessControlListInstanceInfo> cacheInstance;
		/// <summary>
		/// Holds at most one entry, the complete ACL list, stored under string.Empty.
		/// </summary>
		private TorroVan.DataCache.Cache<String, IList<MAccessControlListInfo>> cacheFull;

		public PresentationAccessControlListService(IAccessControlListService accessControlListService)
		{
			this.accessControlListService = accessControlListService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MAccessControlListInfo>();
			this.cacheInstance = new TorroVan.DataCache.Cache<MCode, MAccessControlListInstanceInfo>();
			this.cacheFull = new TorroVan.DataCache.Cache<String, IList<MAccessControlListInfo>>();
		}
		/// <summary>
		/// On a miss, searches with empty criteria. It then seeds the per-code cache from every
		/// returned item and stores the list, so a later Load of any listed code is answered
		/// without a remote call.
		/// </summary>
		private IList<MAccessControlListInfo> FillCacheIfRequired()
		{
			if(cacheFull.Contains(string.Empty))
				return cacheFull.Get(string.Empty);
			MAccessControlListSearchCriteria criteria = new MAccessControlListSearchCriteria();
			IList<MAccessControlListInfo> list = accessControlListService.Search(criteria);
			foreach(MAccessControlListInfo item in list)
				cache.Put(item.Code, item);
			cacheFull.Put(string.Empty, list);
			return list;
		}
		public MCode Create(MAccessControlListCreateData accesControlList)
		{
			// Only the full list is dropped, because the new ACL has no per-code entries yet.
			this.cacheFull.Remove(string.Empty);
			return accessControlListService.Create(accesControlList);
		}
		public MInteger Count(MAccessControlListSearchCriteria criteria)
		{			return accessControlListService.Count(criteria);
		}
		public IList<MAccessControlListInfo> Search(MAccessControlListSearchCriteria criteria)
		{
			// Only a search with every filter null and both id and state lists empty is answered
			// from the cache. For example, setting LabelContaining alone sends the call to the
			// wrapped service every time.
			if(criteria.CodeContaining == null && criteria.LabelContaining == null && criteria.DescriptionContaining == null && criteria.Id == null && criteria.Ids.Count == 0 && criteria.State == null && criteria.States.Count == 0)
				return FillCacheIfRequired();
			else
				return accessControlListService.Search(criteria);
		}
		public MAccessControlListInfo Load(MCode code)
		{
			// Fills the full list first, which puts every listed ACL into the per-code cache. If a
			// code is still missing afterwards, it is loaded and cached on its own.
			FillCacheIfRequired();
			MAccessControlListInfo result = cache.Get(code);
			if (result != null)
				return result;
			else
			{
				result = accessControlListService.Load(code);
				cache.Put(code, result);
				return result;
			}
		}
		/// <summary>
		/// Instance info is cached apart from the full list and is evicted by the writes
		/// below.
		/// </summary>
		public MAccessControlListInstanceInfo LoadInstance(MCode code)
		{
			// Both the hit and miss paths return a new MAccessControlListInstanceInfo built from
			// the cached one, not the cached object itself.
			MAccessControlListInstanceInfo result = cacheInstance.Get(code);
			if (result != null)
			return new MAccessControlListInstanceInfo(result);
			else
			{
				result = accessControlListService.LoadInstance(code);
				cacheInstance.Put(code, result);
				return new MAccessControlListInstanceInfo(result);
			}
		}
		public void Update(MCode thisinstance, MAccessControlListData data)
		{
			// The entries are removed before the remote call. If that call throws, the next read
			// fetches fresh data rather than the old cached copy.
			this.cache.Remove(thisinstance);
			this.cacheFull.Remove(string.Empty);
			this.cacheInstance.Remove(thisinstance);
			accessControlListService.Update(thisinstance, data);		}
		public void Desactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			this.cacheFull.Remove(string.Empty);
			this.cacheInstance.Remove(thisinstance);
			accessControlListService.Desactivate(thisinstance);		}
		public void Reactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			this.cacheFull.Remove(string.Empty);
			this.cacheInstance.Remove(thisinstance);
			accessControlListService.Reactivate(thisinstance);		}
		public void Delete(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			this.cacheFull.Remove(string.Empty);
			this.cacheInstance.Remove(thisinstance);
			accessControlListService.Delete(thisinstance);		}
	}
}
