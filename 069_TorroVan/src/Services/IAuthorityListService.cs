/*
 * Declares a contract for authority lists and their entries. Create returns an MCode, and Count
 * and Search share one criteria type, so a count and a search can use identical criteria. From
 * Update onward, each operation names its target list by the tmpthisinstance code.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IAuthorityListService : IService
    {
		MCode Create(MAuthorityListCreateData authorityList);
		MInteger Count(MAuthorityListSearchCriteria criteria);
		IList<MAuthorityListInfo> Search(MAuthorityListSearchCriteria criteria);

		MAuthorityListInfo Load(MCode code);
		void Update(MCode tmpthisinstance, MAuthorityListData data);
		void PartialUpdate(MCode tmpthisinstance, MAuthorityListPartialUpdateData partialData);
		/// <summary>
		/// Returns an MCode, the same type DeleteEntry takes to name an entry. UpdateEntry takes no
		/// separate entry code, so it carries its identity inside MAuthorityListEntryData.
		/// </summary>
		MCode AddEntry(MCode tmpthisinstance, MAuthorityListEntryData entry);
		void UpdateEntry(MCode tmpthisinstance, MAuthorityListEntryData entry);
		void DeleteEntry(MCode tmpthisinstance, MCode entry);
		void Desactivate(MCode tmpthisinstance);
		void Reactivate(MCode tmpthisinstance);
		void Delete(MCode tmpthisinstance);
	}
}
