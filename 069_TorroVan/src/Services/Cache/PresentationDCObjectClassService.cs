/*
 * Caches single DC object classes by code in front of an IDCObjectClassService. Load reads and
 * fills that cache. Update, Desactivate, Reactivate and Delete evict the code first, while Create,
 * Search and Count go straight through.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationDCObjectClassService : IDCObjectClassService
	{
		private IDCObjectClassService dcObjectClassService;
		private TorroVan.DataCache.Cache<MCode, MDCObjectClassInfo> cache;

		public PresentationDCObjectClassService(IDCObjectClassService dcObjectClassService)
		{
			this.dcObjectClassService = dcObjectClassService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MDCObjectClassInfo>();
		}
		/// <summary>
		/// Create does not touch the cache; the new code has no cached entry until the first Load.
		/// </summary>
		public MCode Create(MDCObjectClassCreateData data)
		{			return dcObjectClassService.Create(data);
		}
		public IList<MDCObjectClassInfo> Search(MDCObjectClassSearchCriteria criteria)
		{			return dcObjectClassService.Search(criteria);
		}
		public MInteger Count(MDCObjectClassSearchCriteria criteria)
		{			return dcObjectClassService.Count(criteria);
		}
		/// <summary>
		/// On a miss, loads from the wrapped service and caches the result under the code asked
		/// for.
		/// </summary>
		public MDCObjectClassInfo Load(MCode instance)
		{			MDCObjectClassInfo result = cache.Get(instance);
			if (result != null)
				return result;
			else
			{
				result = dcObjectClassService.Load(instance);
				cache.Put(instance, result);
				return result;
			}
		}
		public void Update(MCode thisinstance, MDCObjectClassUpdateData data)
		{
			// Eviction happens before the remote update. If the update throws, the next Load
			// refetches anyway.
			this.cache.Remove(thisinstance);
			dcObjectClassService.Update(thisinstance, data);		}
		public void Desactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			dcObjectClassService.Desactivate(thisinstance);		}
		public void Reactivate(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			dcObjectClassService.Reactivate(thisinstance);		}
		public void Delete(MCode thisinstance)
		{
			this.cache.Remove(thisinstance);
			dcObjectClassService.Delete(thisinstance);		}
	}
}
