/*
 * Declares the delegation-definition contract: create, search, count, load, update and lifecycle
 * calls, plus two lookups for selecting participants. Create returns a code, and Search and Count
 * share criteria.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDelegationDefinitionService : IService
    {
		MCode Create(MDelegationDefinitionCreateData delegationDefinition);
		IList<MDelegationDefinitionInfo> Search(MDelegationDefinitionSearchCriteria searchCriteria);
		MInteger Count(MDelegationDefinitionSearchCriteria searchCriteria);
		MDelegationDefinitionInfo Load(MCode instance);
		IList<MCode> GetAvailableOperatorsForSupervisor(MCode supervisor);
		/// <summary>
		/// Takes an operator code in addition to the supervisor, such as one returned by
		/// GetAvailableOperatorsForSupervisor. This lets selection run supervisor, then operator,
		/// then substitute.
		/// </summary>
		IList<MCode> GetAvailableSubstitutesForSupervisor(MCode supervisor, MCode oper);
		void Update(MCode tmpthisinstance, MDelegationDefinitionData definition);
		void Desactivate(MCode tmpthisinstance);
		void Reactivate(MCode tmpthisinstance);
		void Delete(MCode tmpthisinstance);
	}
}
