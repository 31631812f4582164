/*
 * Implements ILinkCategoryService as a pass-through. Each method hands its arguments, in the same
 * order, to the matching static API.LinkCategory method and adds the stored connection last.
 * Nothing is validated, cached or transformed here, so return values and failures are exactly
 * those of API.LinkCategory.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class LinkCategoryProprietaryService : ILinkCategoryService
	{
		
		/// <summary>
		/// Connection shared by all calls on this instance; assigned once in the constructor.
		/// </summary>
		private Connection dcc;
		
		public LinkCategoryProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		public MCode Create(MLinkCategoryCreateData category)
		{
			return API.LinkCategory.Create(category, dcc);
		}
		
		public MInteger Count(MLinkCategorySearchCriteria criteria)
		{
			return API.LinkCategory.Count(criteria, dcc);
		}
		
		public IList<MLinkCategoryInfo> Search(MLinkCategorySearchCriteria criteria)
		{
			return API.LinkCategory.Search(criteria, dcc);
		}
		
		public MLinkCategoryInfo Load(MCode id)
		{
			return API.LinkCategory.Load(id, dcc);
		}
		
		/// <summary>
		/// The code comes first and the new data second, which is the argument order of
		/// API.LinkCategory.Update.
		/// </summary>
		public void Update(MCode tmpthisinstance, MLinkCategoryData category)
		{
			API.LinkCategory.Update(tmpthisinstance, category, dcc);
		}
		
		/// <summary>
		/// Rules are sent through their own MLinkCategoryRules type rather than the
		/// MLinkCategoryData used by Update.
		/// </summary>
		public void UpdateRules(MCode tmpthisinstance, MLinkCategoryRules rules)
		{
			API.LinkCategory.UpdateRules(tmpthisinstance, rules, dcc);
		}
		
		public void Desactivate(MCode tmpthisinstance)
		{
			API.LinkCategory.Desactivate(tmpthisinstance, dcc);
		}
		
		public void Reactivate(MCode tmpthisinstance)
		{
			API.LinkCategory.Reactivate(tmpthisinstance, dcc);
		}
		
		public void Delete(MCode tmpthisinstance)
		{
			API.LinkCategory.Delete(tmpthisinstance, dcc);
		}

	}
}
