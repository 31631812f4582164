using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	/// <summary>
	/// Proxy over API.LifeCycle; life cycles are sent as MFSM messages.
	/// </summary>
	internal class LifeCycleProprietaryService : ILifeCycleService
	{
		#region Instance properties and methods
		
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public LifeCycleProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		/// <param name="lifeCycle">Life cycle</param>
		public void Create(TorroVan.Messages.MFSM @lifeCycle)
		{
			API.LifeCycle.Create(@lifeCycle, dcc);
		}

		/// <param name="criteria">Criteria used to count life cycles</param>
		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MLifeCycleSearchCriteria @criteria)
		{
			return API.LifeCycle.Count(@criteria, dcc);
		}

		/// <param name="criteria">Criteria used to search life cycles</param>
		public IList<TorroVan.Messages.MLifeCycleInfo> Search(TorroVan.Messages.MLifeCycleSearchCriteria @criteria)
		{
			return API.LifeCycle.Search(@criteria, dcc);
		}

		/// <summary>
		/// Load : Return a life cycle info by its identifier
		/// </summary>
		/// <param name="code">Life cycle identifier</param>
		public TorroVan.Messages.MLifeCycleInfo Load(TorroVan.Messages.MCode @code)
		{
			return API.LifeCycle.Load(@code, dcc);
		}

		/// <param name="tmpthisinstance">Business code of the life cycle to update</param>
		/// <param name="data">New life cycle data</param>
		public void Update(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MFSM @data)
		{
			API.LifeCycle.Update(@tmpthisinstance, @data, dcc);
		}

		public void Desactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.LifeCycle.Desactivate(@tmpthisinstance, dcc);
		}

		public void Reactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.LifeCycle.Reactivate(@tmpthisinstance, dcc);
		}

		public void Delete(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.LifeCycle.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
