/*
 * Passes every logging call straight to the wrapped logging service, with no cache and no state
 * beyond that one reference. Count, Search and Load read log entries. SaveConfiguration and
 * LoadConfiguration move the logging configuration to and from the wrapped service.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
namespace TorroVan.Services.Cache
{
	public class PresentationLoggingService : ILoggingService , IService
	{
		#region Construction
		public PresentationLoggingService (ILoggingService loggingService) 
		{
			this.loggingService = loggingService;
		}
		#endregion
		#region Fields
		ILoggingService loggingService ;
		#endregion
		#region Methods
		#region  CRUD : create retrieve update delete
		public MInteger Count(MLoggingSearchCriteria tmpparamcriteria)
		{
			return this.loggingService.Count(tmpparamcriteria);
		}
		public IList<MLoggingShortData> Search(MLoggingSearchCriteria tmpparamcriteria)
		{
			return this.loggingService.Search(tmpparamcriteria);
		}
		/// <summary>
		/// Unlike the caching wrappers beside it, this Load reaches the wrapped service on each
		/// call.
		/// </summary>
		public MLoggingData Load(MCode tmpparamid)
		{
			return this.loggingService.Load(tmpparamid);
		}
		#endregion
		#region Configuration
		public void SaveConfiguration(MLoggingConfiguration tmpparamconfiguration)
		{
			this.loggingService.SaveConfiguration(tmpparamconfiguration);
		}
		public MLoggingConfiguration LoadConfiguration()
		{
			return this.loggingService.LoadConfiguration();
		}
		#endregion
		#endregion
	}
}
