/*
 * Caches single authority lists by code in front of an IAuthorityListService. Load serves from
 * that cache and fills it on a miss. Count and Search always go to the wrapped service.
 * Desactivate, Reactivate, Delete, Update and PartialUpdate remove that code's entry before
 * calling through.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationAuthorityListService : IAuthorityListService
	{
		private IAuthorityListService authorityListService;
		/// <summary>
		/// Keyed by authority list code. Entries are only removed by the state and update methods
		/// below.
		/// </summary>
		private TorroVan.DataCache.Cache<MCode, MAuthorityListInfo> cache;

		public PresentationAuthorityListService(IAuthorityListService authorityListService)
		{
			this.authorityListService = authorityListService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MAuthorityListInfo>();
		}
		/// <summary>
		/// Create and the entry methods leave the cache untouched, so Load can return data
		/// from before these changes.
		/// </summary>
		public MCode Create(MAuthorityListCreateData authorityList)
		{			return authorityListService.Create(authorityList);
		}
		public MInteger Count(MAuthorityListSearchCriteria criteria)
		{			return authorityListService.Count(criteria);
		}
		public IList<MAuthorityListInfo> Search(MAuthorityListSearchCriteria criteria)
		{			return authorityListService.Search(criteria);
		}
		public MAuthorityListInfo Load(MCode code)
		{			MAuthorityListInfo result = cache.Get(code);
			if (result != null)
				return result;
			else
			{
				result = authorityListService.Load(code);
				cache.Put(code, result);
				return result;
			}
		}
		public void Desactivate(MCode thisinstance)
		{
			// Removing the entry before the call means the next Load refetches, even if the remote
			// call fails.
			this.cache.Remove(thisinstance);
			authorityListService.Desactivate(thisinstance);		}
		public void Reactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			authorityListService.Reactivate(thisinstance);		}
		public void Delete(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			authorityListService.Delete(thisinstance);		}
		public void Update(MCode thisinstance, MAuthorityListData data)
		{		this.cache.Remove(thisinstance);
			authorityListService.Update(thisinstance, data);
		}
		/// <summary>
		/// A partial update evicts just as a full update does, since either changes what Load would
		/// return.
		/// </summary>
		public void PartialUpdate(MCode thisinstance, MAuthorityListPartialUpdateData partialData)
		{		this.cache.Remove(thisinstance);
			authorityListService.PartialUpdate(thisinstance, partialData);
		}
		public MCode AddEntry(MCode thisinstance, MAuthorityListEntryData entry)
		{			return authorityListService.AddEntry(thisinstance, entry);
		}
		public void UpdateEntry(MCode thisinstance, MAuthorityListEntryData entry)
		{		authorityListService.UpdateEntry(thisinstance, entry);
		}
		public void DeleteEntry(MCode thisinstance, MCode entry)
		{		authorityListService.DeleteEntry(thisinstance, entry);
		}
	}
}
