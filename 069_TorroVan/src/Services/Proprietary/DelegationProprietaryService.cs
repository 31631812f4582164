/*
 * Gives access to delegation records over one shared Connection. Each public method passes its
 * arguments, followed by the connection held in dcc, to the static method of the same name on
 * API.Delegation, and returns whatever that call returns. Results and exceptions therefore come
 * straight from that layer. HttpServiceFactory builds this class by reflection with the connection
 * as its only constructor argument, so the constructor signature has to stay (Connection).
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	internal class DelegationProprietaryService : IDelegationService
	{
		#region Instance properties and methods
		
		/// <summary>
		/// Set once by the constructor and passed as the last argument of every API call; no null
		/// check is made, so a null connection is forwarded as it is.
		/// </summary>
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public DelegationProprietaryService(Connection dcc)
		{
			// Stores the factory's connection object itself, so this service shares its session
			// with every other service made by the same factory.
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MDelegationData @data)
		{
			return API.Delegation.Create(@data, dcc);
		}

		public IList<TorroVan.Messages.MDelegationInfo> Search(TorroVan.Messages.MDelegationSearchCriteria @criteria)
		{
			return API.Delegation.Search(@criteria, dcc);
		}

		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MDelegationSearchCriteria @criteria)
		{
			return API.Delegation.Count(@criteria, dcc);
		}

		public TorroVan.Messages.MDelegationInfo Load(TorroVan.Messages.MCode @instance)
		{
			return API.Delegation.Load(@instance, dcc);
		}
		
		public IList<TorroVan.Messages.MCode> GetAvailableOperatorsForUser(TorroVan.Messages.MCode @substituteCode)
		{
			return API.Delegation.GetAvailableOperatorsForUser(@substituteCode, dcc);
		}

		public IList<TorroVan.Messages.MCode> GetAvailableSubsitutesForUser(TorroVan.Messages.MCode @operatorCode)
		{
			return API.Delegation.GetAvailableSubsitutesForUser(@operatorCode, dcc);
		}

		public void Update(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MDelegationData @delegation)
		{
			API.Delegation.Update(@tmpthisinstance, @delegation, dcc);
		}

		public void Delete(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.Delegation.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
