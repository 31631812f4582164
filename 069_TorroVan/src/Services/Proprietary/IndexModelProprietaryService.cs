/*
 * Manages index models through API.IndexModel over one Connection. Each method forwards its
 * arguments plus dcc and returns the API result unchanged. Searching comes in three forms: Search
 * with no criteria, SearchWithCriteria returning infos, and SearchId returning only codes. All
 * three return lists, and Count takes the same criteria type as the last two.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	internal class IndexModelProprietaryService : IIndexModelService
	{
		#region Instance properties and methods
		
		/// <summary>
		/// Set by the constructor, which HttpServiceFactory invokes by reflection with a single
		/// Connection.
		/// </summary>
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public IndexModelProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MIndexModelCreateData @definition)
		{
			// The returned MCode is what Load, Update, Desactivate, Reactivate and Delete expect.
			return API.IndexModel.Create(@definition, dcc);
		}

		public TorroVan.Messages.MIndexModelInfo Load(TorroVan.Messages.MCode @instance)
		{
			return API.IndexModel.Load(@instance, dcc);
		}

		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MIndexModelSearchCriteria @criteria)
		{
			return API.IndexModel.Count(@criteria, dcc);
		}

		/// <returns>List of index models</returns>
		public IList<TorroVan.Messages.MIndexModelInfo> Search()
		{
			// Takes no criteria, only the connection, and returns an IList of index model infos.
			return API.IndexModel.Search(dcc);
		}

		public IList<TorroVan.Messages.MCode> SearchId(TorroVan.Messages.MIndexModelSearchCriteria @criteria)
		{
			// Returns codes instead of infos for the same criteria that Count and
			// SearchWithCriteria accept.
			return API.IndexModel.SearchId(@criteria, dcc);
		}

		/// <returns>List of index models</returns>
		public IList<TorroVan.Messages.MIndexModelInfo> SearchWithCriteria(TorroVan.Messages.MIndexModelSearchCriteria @criteria)
		{
			return API.IndexModel.SearchWithCriteria(@criteria, dcc);
		}

		public void Update(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MIndexModelData @model)
		{
			// The first argument picks the model by code and the second carries its new data;
			// nothing is returned.
			API.IndexModel.Update(@tmpthisinstance, @model, dcc);
		}

		public void Desactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.IndexModel.Desactivate(@tmpthisinstance, dcc);
		}

		public void Reactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.IndexModel.Reactivate(@tmpthisinstance, dcc);
		}

		public void Delete(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.IndexModel.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
