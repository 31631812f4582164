using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
using System.IO;
namespace TorroVan.Services.Cache
{
	/// <summary>
	/// Decorator over the real index model service. Single models are cached by code, and the full
	/// model list is cached under one empty-string key. A creation drops the full list, and updates
	/// and state changes drop the single-model entry and the full list, so the next Search reads
	/// it again.
	/// </summary>
	public class PresentationIndexModelService : IIndexModelService , IService
	{
		#region Construction
		public PresentationIndexModelService (IIndexModelService indexModelService) 
		{
			this.indexModelService = indexModelService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MIndexModelInfo>();
			this.cacheFull = new TorroVan.DataCache.Cache<string,IList<MIndexModelInfo>>();
		}
		#endregion
		#region Fields
		IIndexModelService indexModelService;
		TorroVan.DataCache.Cache<MCode, MIndexModelInfo> cache;
		TorroVan.DataCache.Cache<string,IList<MIndexModelInfo>> cacheFull ;
		#endregion
		#region Methods
		#region Fields lookup
		/// <summary>
		/// Scans every model from Search() and returns the first model that owns a field with a
		/// matching code string. An unknown code throws instead of returning null.
		/// </summary>
		public MIndexModelInfo GetIndexModelDefiningField(MCode fieldCode)
		{
			if (fieldCode == null || fieldCode.Code == null)
			{
				throw new ArgumentException("Invalid fieldCode received");
			}
			IList<MIndexModelInfo> models = Search();
			foreach (MIndexModelInfo model in models)
			{
				foreach (MIndexModelFieldGroupInfo group in model.Groups)
				{
					foreach (MIndexModelFieldInfo field in group.Fields)
					{
						// Field codes are compared by their string value, so two distinct MCode
						// instances with equal text match. A field whose Code or Code.Code is null
						// throws here.
						if (field.Code.Code.Equals(fieldCode.Code))
						{
							return model;
						}
					}
				}
			}
			throw new ArgumentException("Field '" + fieldCode.Code + "' is unknown !");
		}
		/// <summary>
		/// Same scan as GetIndexModelDefiningField, but it returns the matching field definition
		/// rather than the model that owns it.
		/// </summary>
		public MIndexModelFieldInfo GetFieldDefinition(MCode fieldCode)
		{
			if (fieldCode == null || fieldCode.Code == null)
			{
				throw new ArgumentException("Invalid fieldCode received");
			}
			IList<MIndexModelInfo> models = Search();
			foreach (MIndexModelInfo model in models)
			{
				foreach (MIndexModelFieldGroupInfo group in model.Groups)
				{
					foreach (MIndexModelFieldInfo field in group.Fields)
					{
						if (field.Code.Code.Equals(fieldCode.Code))
						{
							return field;
						}
					}
				}
			}
			throw new ArgumentException("Field '" + fieldCode.Code + "' is unknown !");
		}
		#endregion
		#region Actions
		public MCode Create(MIndexModelCreateData tmpparamdefinition)
		{
			MCode result = this.indexModelService.Create(tmpparamdefinition);
			this.cacheFull.Remove(string.Empty);
			return result;
		}
		#endregion
		#region State
		/// <summary>
		/// Search() runs first so that the first Load fills the per-code cache from the full list.
		/// Most loads are then served without a call to the server.
		/// </summary>
		public MIndexModelInfo Load(MCode tmpparaminstance)
		{
			Search();
			MIndexModelInfo result = this.cache.Get(tmpparaminstance);
			if (result != null)
			{
				return result;
			}
			// Reached only on a cache miss, such as for a code that is absent from the full list.
			result = this.indexModelService.Load(tmpparaminstance);
			this.cache.Put(tmpparaminstance,result);
			return result;
		}
		public MInteger Count(MIndexModelSearchCriteria tmpparamcriteria)
		{
			return this.indexModelService.Count(tmpparamcriteria);
		}
		public IList<MIndexModelInfo> Search()
		{
			// The full list is stored under the single key string.Empty. Search() therefore
			// returns that same list once it has been filled, until a change drops it.
			IList<MIndexModelInfo> result = this.cacheFull.Get(string.Empty);
			if (result != null)
			{
				return result;
			}
			result = this.indexModelService.Search();
			this.cacheFull.Put(string.Empty,result);
			// Seeds the per-code cache with every model from the list, so that Load can return
			// these instances directly.
			foreach(MIndexModelInfo model in result)
			{
				this.cache.Put(model.Code,model);
			}
			return result;
		}
		public IList<MCode> SearchId(MIndexModelSearchCriteria tmpparamcriteria)
		{
			return this.indexModelService.SearchId(tmpparamcriteria);
		}
		public IList<MIndexModelInfo> SearchWithCriteria(MIndexModelSearchCriteria tmpparamcriteria)
		{
			return this.indexModelService.SearchWithCriteria(tmpparamcriteria);
		}
		#endregion
		#region Updates
		/// <summary>
		/// The server call comes before eviction. If the server throws, the cached entry is kept
		/// and still matches the server state.
		/// </summary>
		public void Update(MCode tmpthisinstance, MIndexModelData tmpparammodel)
		{
			this.indexModelService.Update(tmpthisinstance,tmpparammodel);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		#endregion
		#region Changing State
		public void Desactivate(MCode tmpthisinstance)
		{
			this.indexModelService.Desactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		public void Reactivate(MCode tmpthisinstance)
		{
			this.indexModelService.Reactivate(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		public void Delete(MCode tmpthisinstance)
		{
			this.indexModelService.Delete(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
			this.cacheFull.Remove(string.Empty);
		}
		#endregion
		#endregion
	}
}
