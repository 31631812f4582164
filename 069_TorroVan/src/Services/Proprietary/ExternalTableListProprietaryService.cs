/*
 * Gives access to external table lists through API.ExternalTableList, bound to one Connection.
 * Every method forwards its arguments plus dcc and returns the API result unchanged. Lists are
 * identified by an MCode returned from Create and passed back to the later calls. Entries and
 * values are read with a list code, an optional entry code and a shared
 * MExternalTableListFilterList. HttpServiceFactory creates the class by reflection with a single
 * Connection argument.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	internal class ExternalTableListProprietaryService : IExternalTableListService
	{
		#region Instance properties and methods
		
		/// <summary>
		/// The connection given at construction, appended as the final argument to each
		/// API.ExternalTableList call.
		/// </summary>
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public ExternalTableListProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ CRUD methods ------------
		
		public TorroVan.Messages.MCode Create(TorroVan.Messages.MExternalTableListCreateData @ExternalTableList)
		{
			// Returns the MCode that Load, LoadEntry, LoadEntries, LoadValues, Update and the
			// state-changing methods take as their code argument.
			return API.ExternalTableList.Create(@ExternalTableList, dcc);
		}

		public TorroVan.Messages.MInteger Count(TorroVan.Messages.MExternalTableListSearchCriteria @criteria)
		{
			return API.ExternalTableList.Count(@criteria, dcc);
		}

		public IList<TorroVan.Messages.MExternalTableListInfo> Search(TorroVan.Messages.MExternalTableListSearchCriteria @criteria)
		{
			return API.ExternalTableList.Search(@criteria, dcc);
		}

		public TorroVan.Messages.MExternalTableListInfo Load(TorroVan.Messages.MCode @code)
		{
			return API.ExternalTableList.Load(@code, dcc);
		}

		/// <summary>
		/// Unlike Load, this takes a full-info message rather than a code, and returns the
		/// MExternalTableListFullInfo produced by the API for it.
		/// </summary>
		public TorroVan.Messages.MExternalTableListFullInfo LoadFullInfo(TorroVan.Messages.MExternalTableListFullInfo @info)
		{
			return API.ExternalTableList.LoadFullInfo(@info, dcc);
		}

		public TorroVan.Messages.MExternalTableListEntryData LoadEntry(TorroVan.Messages.MCode @instance, TorroVan.Messages.MCode @entry, TorroVan.Messages.MExternalTableListFilterList @filters)
		{
			// Single-entry read: @instance selects the list, @entry the row, and @filters goes
			// through to the API together with both codes.
			return API.ExternalTableList.LoadEntry(@instance, @entry, @filters, dcc);
		}

		public IList<TorroVan.Messages.MExternalTableListEntryData> LoadEntries(TorroVan.Messages.MCode @instance, TorroVan.Messages.MExternalTableListFilterList @filters)
		{
			// Same as LoadEntry but without an entry code, so the result is a list of entry data
			// for the whole list under @filters.
			return API.ExternalTableList.LoadEntries(@instance, @filters, dcc);
		}

		public TorroVan.Messages.MExternalTableListValuesEntriesData LoadValues(TorroVan.Messages.MCode @instance, TorroVan.Messages.MCode @entry, TorroVan.Messages.MExternalTableListFilterList @filters)
		{
			// Takes the same three arguments as LoadEntry but returns the values-entries message
			// type instead of one entry's data.
			return API.ExternalTableList.LoadValues(@instance, @entry, @filters, dcc);
		}
		
		public void Update(TorroVan.Messages.MCode @tmpthisinstance, TorroVan.Messages.MExternalTableListData @data)
		{
			API.ExternalTableList.Update(@tmpthisinstance, @data, dcc);
		}

		/// <summary>
		/// Desactivate, Reactivate and Delete each take only the list code and return nothing, so
		/// the outcome of these calls is seen only through later Load or Search results or through
		/// an exception.
		/// </summary>
		public void Desactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.ExternalTableList.Desactivate(@tmpthisinstance, dcc);
		}

		public void Reactivate(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.ExternalTableList.Reactivate(@tmpthisinstance, dcc);
		}

		public void Delete(TorroVan.Messages.MCode @tmpthisinstance)
		{
			API.ExternalTableList.Delete(@tmpthisinstance, dcc);
		}
		
		#endregion
	}
}
