/*
 * Implements IRenditionRequestService as a thin layer over API.RenditionRequest. Each method
 * passes its arguments plus the stored connection and returns whatever comes back. Retry and
 * Cancel take a single MCode, while RetryAll and CancelAll name no request at all.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{

	internal class RenditionRequestProprietaryService : IRenditionRequestService
	{
		
		private Connection dcc;
		
		public RenditionRequestProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MInteger Count(MRenditionRequestSearchCriteria criteria)
		{
			return API.RenditionRequest.Count(criteria, dcc);
		}
		
		public IList<MRenditionRequestInfo> Search(MRenditionRequestSearchCriteria criteria)
		{
			return API.RenditionRequest.Search(criteria, dcc);
		}
		
		/// <summary>
		/// Takes no criteria, so which requests are retried is decided entirely by
		/// API.RenditionRequest.RetryAll.
		/// </summary>
		public void RetryAll()
		{
			API.RenditionRequest.RetryAll(dcc);
		}
		
		public void CancelAll()
		{
			API.RenditionRequest.CancelAll(dcc);
		}
	
		/// <summary>
		/// The configuration is loaded and saved as an MRenditionRequestConfiguration, with no code
		/// identifying a request.
		/// </summary>
		public MRenditionRequestConfiguration LoadConfiguration()
		{
			return API.RenditionRequest.LoadConfiguration(dcc);
		}
		
		public void SaveConfiguration(MRenditionRequestConfiguration configuration)
		{
			API.RenditionRequest.SaveConfiguration(configuration, dcc);
		}
		
		public void Retry(MCode tmpthisinstance)
		{
			API.RenditionRequest.Retry(tmpthisinstance, dcc);
		}
		
		public void Cancel(MCode tmpthisinstance)
		{
			API.RenditionRequest.Cancel(tmpthisinstance, dcc);
		}
	
	}
}
