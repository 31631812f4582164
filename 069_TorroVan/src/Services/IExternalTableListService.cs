/*
 * Declares the external table list contract. It has create, search, count, load, update and
 * lifecycle calls, plus entry and value reads that take the list code as instance, with filters.
 */
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;


using Newtonsoft.Json;

using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IExternalTableListService : IService
    {
		MCode Create(MExternalTableListCreateData ExternalTableList);
		MInteger Count(MExternalTableListSearchCriteria criteria);
		IList<MExternalTableListInfo> Search(MExternalTableListSearchCriteria criteria);

		MExternalTableListInfo Load(MCode code);
		/// <summary>
		/// Takes and returns MExternalTableListFullInfo, unlike Load, which takes only a code.
		/// </summary>
		MExternalTableListFullInfo LoadFullInfo(MExternalTableListFullInfo info);
		/// <summary>
		/// All three entry reads take the list code and an MExternalTableListFilterList.
		/// LoadEntries drops the entry code and returns a list.
		/// </summary>
		MExternalTableListEntryData LoadEntry(MCode instance, MCode entry,MExternalTableListFilterList filters);
		IList<MExternalTableListEntryData> LoadEntries(MCode instance, MExternalTableListFilterList filters);
		MExternalTableListValuesEntriesData LoadValues(MCode instance, MCode entry, MExternalTableListFilterList filters);
		void Update(MCode tmpthisinstance, MExternalTableListData data);
		void Desactivate(MCode tmpthisinstance);
		void Reactivate(MCode tmpthisinstance);
		void Delete(MCode tmpthisinstance);
	}
}
