/*
 * Declares the delegation contract. Create and Update take the same MDelegationData, Search and
 * Count share criteria, and Delete removes by tmpthisinstance.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IDelegationService : IService
    {
		MCode Create(MDelegationData data);
		IList<MDelegationInfo> Search(MDelegationSearchCriteria criteria);
		MInteger Count(MDelegationSearchCriteria criteria);
		MDelegationInfo Load(MCode instance);
		/// <summary>
		/// The two lookups mirror each other: operators from a substitute code, and substitutes
		/// from an operator code.
		/// </summary>
		IList<MCode> GetAvailableOperatorsForUser(MCode substituteCode);
		IList<MCode> GetAvailableSubsitutesForUser(MCode operatorCode);
		void Update(MCode tmpthisinstance, MDelegationData delegation);
		void Delete(MCode tmpthisinstance);
	}
}
