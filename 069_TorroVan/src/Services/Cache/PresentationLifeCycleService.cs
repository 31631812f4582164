/*
 * Wraps a life-cycle service and caches life-cycle info by code, filling the cache only in Load.
 * Every other call is passed straight through to the wrapped service. Update, Desactivate,
 * Reactivate and Delete forward their change first and then drop the cached entry for that code,
 * so the next Load fetches it again from the wrapped service. Create, Count and Search neither
 * read nor change the cache.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
using System.IO;
namespace TorroVan.Services.Cache
{
	public class PresentationLifeCycleService : ILifeCycleService , IService
	{
		#region Constructors
		public PresentationLifeCycleService (ILifeCycleService lifeCycleService) 
		{
			this.lifeCycleService = lifeCycleService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MLifeCycleInfo>();
		}
		#endregion
		#region Fields
		private ILifeCycleService lifeCycleService ;
		/// <summary>
		/// Per-code cache that Load fills and that the state-changing calls empty one entry at a
		/// time.
		/// </summary>
		TorroVan.DataCache.Cache<MCode, MLifeCycleInfo> cache;
		#endregion
		#region CRUD : create retrieve update delete
		public void Create(MFSM tmpparamlifeCycle)
		{
			this.lifeCycleService.Create(tmpparamlifeCycle);
		}
		public MInteger Count(MLifeCycleSearchCriteria tmpparamcriteria)
		{
			return this.lifeCycleService.Count(tmpparamcriteria);
		}
		public IList<MLifeCycleInfo> Search(MLifeCycleSearchCriteria tmpparamcriteria)
		{
			return this.lifeCycleService.Search(tmpparamcriteria);
		}
		public MLifeCycleInfo Load(MCode tmpparamcode)
		{
			// A null from the cache counts as a miss and falls through to the wrapped service.
			MLifeCycleInfo result = this.cache.Get(tmpparamcode);
			if (result != null)
			{
				return result;
			}
			result = this.lifeCycleService.Load(tmpparamcode);
			this.cache.Put(tmpparamcode,result);
			return result;
		}
		public void Update(MCode tmpthisinstance, MFSM tmpparamdata)
		{
			this.lifeCycleService.Update(tmpthisinstance,tmpparamdata);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
		#region Changing State
		public void Desactivate(MCode tmpthisinstance)
		{
			this.lifeCycleService.Desactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		public void Reactivate(MCode tmpthisinstance)
		{
			this.lifeCycleService.Reactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		public void Delete(MCode tmpthisinstance)
		{
			this.lifeCycleService.Delete(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
	}
}
