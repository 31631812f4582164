/*
 * Forwards every rendition-request call to the wrapped service unchanged and keeps no cache or
 * other state beyond that reference. Count and Search query requests, and RetryAll and CancelAll
 * act on requests in bulk. Retry and Cancel act on one request by code. The configuration is
 * loaded and saved through the same wrapped service.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
namespace TorroVan.Services.Cache
{
	public class PresentationRenditionRequestService : IRenditionRequestService , IService
	{
		#region Construction
		public PresentationRenditionRequestService (IRenditionRequestService renditionRequestService) 
		{
			this.renditionRequestService = renditionRequestService;
		}
		#endregion
		#region Fields
		IRenditionRequestService renditionRequestService ;
		#endregion
		#region Methods
		#region State
		public MInteger Count(MRenditionRequestSearchCriteria tmpparamcriteria)
		{
			return this.renditionRequestService.Count(tmpparamcriteria);
		}
		public IList<MRenditionRequestInfo> Search(MRenditionRequestSearchCriteria tmpparamcriteria)
		{
			return this.renditionRequestService.Search(tmpparamcriteria);
		}
		#endregion
		#region Actions
		/// <summary>
		/// Takes no argument, so which requests get retried is left entirely to the wrapped
		/// service.
		/// </summary>
		public void RetryAll()
		{
			this.renditionRequestService.RetryAll();
		}
		public void CancelAll()
		{
			this.renditionRequestService.CancelAll();
		}
		public void Retry(MCode tmpthisinstance)
		{
			this.renditionRequestService.Retry(tmpthisinstance);
		}
		public void Cancel(MCode tmpthisinstance)
		{
			this.renditionRequestService.Cancel(tmpthisinstance);
		}
		#endregion
		#region Configuration
		public MRenditionRequestConfiguration LoadConfiguration()
		{
			return this.renditionRequestService.LoadConfiguration();
		}
		public void SaveConfiguration(MRenditionRequestConfiguration tmpparamconfig)
		{
			this.renditionRequestService.SaveConfiguration(tmpparamconfig);
		}
		#endregion
		#endregion
	}
}
