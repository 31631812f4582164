/*
 * Caches link-category info per code in front of a wrapped link-category service. On a miss, Load
 * asks the wrapped service and stores its answer. Update, UpdateRules, Desactivate, Reactivate and
 * Delete forward the call and then evict that code. Create, Count and Search go straight to the
 * wrapped service and leave the cache untouched, so search results are never served from it.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
using System.IO;
namespace TorroVan.Services.Cache
{
	public class PresentationLinkCategoryService : ILinkCategoryService , IService
	{
		#region Constructors
		public PresentationLinkCategoryService (ILinkCategoryService linkCategoryService) 
		{
			this.linkCategoryService = linkCategoryService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MLinkCategoryInfo>();
		}
		#endregion
		#region Fields
		private ILinkCategoryService linkCategoryService ;
		TorroVan.DataCache.Cache<MCode, MLinkCategoryInfo> cache;
		#endregion
		#region Actions
		public MCode Create(MLinkCategoryCreateData tmpparamcategory)
		{
			return this.linkCategoryService.Create(tmpparamcategory);
		}
		#endregion
		#region State
		public MInteger Count(MLinkCategorySearchCriteria tmpparamcriteria)
		{
			return this.linkCategoryService.Count(tmpparamcriteria);
		}
		public IList<MLinkCategoryInfo> Search(MLinkCategorySearchCriteria tmpparamcriteria)
		{
			return this.linkCategoryService.Search(tmpparamcriteria);
		}
		public MLinkCategoryInfo Load(MCode tmpparamid)
		{
			// Only a non-null cached value is returned; anything else is fetched and then cached
			// under the same code.
			MLinkCategoryInfo result = this.cache.Get(tmpparamid);
			if (result != null)
			{
				return result;
			}
			result = this.linkCategoryService.Load(tmpparamid);
			this.cache.Put(tmpparamid,result);
			return result;
		}
		#endregion
		#region Updates
		public void Update(MCode tmpthisinstance, MLinkCategoryData tmpparamcategory)
		{
			this.linkCategoryService.Update(tmpthisinstance,tmpparamcategory);
			// Eviction runs after the forwarded call, so if that call throws, the cached entry
			// stays as it was.
			this.cache.Remove(tmpthisinstance);
		}
		public void UpdateRules(MCode tmpthisinstance, MLinkCategoryRules tmpparamrules)
		{
			// Rule changes also evict the entry, so a later Load does not return info read before
			// the change.
			this.linkCategoryService.UpdateRules(tmpthisinstance,tmpparamrules);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
		#region Changing State
		public void Desactivate(MCode tmpthisinstance)
		{
			this.linkCategoryService.Desactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		public void Reactivate(MCode tmpthisinstance)
		{
			this.linkCategoryService.Reactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		public void Delete(MCode tmpthisinstance)
		{
			this.linkCategoryService.Delete(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
	}
}
