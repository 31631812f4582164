/*
 * Exposes LTA transfer and request operations through ILTAService by forwarding each call to the
 * static API.LTA method of the same name, with the connection given at construction added as the
 * last argument. The class keeps no other state and does no checking or conversion, so results and
 * any exceptions come straight from API.LTA.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class LTAProprietaryService : ILTAService
	{
		
		/// <summary>
		/// Set only by the constructor and passed unchanged to every API.LTA call.
		/// </summary>
		private Connection dcc;
		
		public LTAProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MInteger CountTransfers(MLTATransferSearchCriteria criteria)
		{
			return API.LTA.CountTransfers(criteria, dcc);
		}

		public IList<MLTATransferInfo> SearchTransfers(MLTATransferSearchCriteria criteria)
		{
			return API.LTA.SearchTransfers(criteria, dcc);
		}

		public MInteger CountRequests(MLTARequestSearchCriteria criteria)
		{
			return API.LTA.CountRequests(criteria, dcc);
		}
		
		public IList<MLTARequestInfo> SearchRequests(MLTARequestSearchCriteria criteria)
		{
			return API.LTA.SearchRequests(criteria, dcc);
		}
		
		public void RetryAllRequests()
		{
			API.LTA.RetryAllRequests(dcc);
		}
		
		public void CancelAllRequests()
		{
			API.LTA.CancelAllRequests(dcc);
		}
		
		/// <summary>
		/// RetryRequest and CancelRequest act on one request named by an MCode, while
		/// RetryAllRequests and CancelAllRequests take no code and pass only the connection.
		/// </summary>
		public void RetryRequest(MCode tmpthisinstance)
		{
			API.LTA.RetryRequest(tmpthisinstance, dcc);
		}
		
		public void CancelRequest(MCode tmpthisinstance)
		{
			API.LTA.CancelRequest(tmpthisinstance, dcc);
		}
	
	}
}
