/*
 * Caches notification info per code in front of a wrapped notification service. Load fills the
 * cache on a miss. Update and Delete forward their change and then evict that code, so the next
 * Load fetches it again. Create, Count, Search and the mark-unread configuration calls pass
 * straight through and never touch the cache.
 */
using TorroVan.Messages;
using System.Collections;
using System.Collections.Generic;

using System;
using System.IO;
namespace TorroVan.Services.Cache
{
	public class PresentationNotificationService : INotificationService , IService
	{
		#region Construction
		public PresentationNotificationService (INotificationService notificationService) 
		{
			this.notificationService = notificationService;
			this.cache = new TorroVan.DataCache.Cache<MCode, MNotificationInfo>();
		}
		#endregion
		#region Fields
		INotificationService notificationService ;
		TorroVan.DataCache.Cache<MCode, MNotificationInfo> cache;
		#endregion
		#region Methods
		#region Actions
		public MCode Create(MNotificationCreateData tmpparamdefinition)
		{
			return this.notificationService.Create(tmpparamdefinition);
		}
		#endregion
		#region State
		public MInteger Count(MNotificationSearchCriteria tmpparamcriteria)
		{
			return this.notificationService.Count(tmpparamcriteria);
		}
		public IList<MNotificationInfo> Search(MNotificationSearchCriteria tmpparamcriteria)
		{
			return this.notificationService.Search(tmpparamcriteria);
		}
		public MNotificationInfo Load(MCode tmpparaminstance)
		{
			// A non-null cached value is returned as is; otherwise the wrapped service is asked
			// and its answer is stored under the same code.
			MNotificationInfo result = this.cache.Get(tmpparaminstance);
			if (result != null)
			{
				return result;
			}
			result = this.notificationService.Load(tmpparaminstance);
			this.cache.Put(tmpparaminstance,result);
			return result;
		}
		#endregion
		#region Updates
		public void Update(MCode tmpthisinstance, MNotificationOptions tmpparamdata)
		{
			this.notificationService.Update(tmpthisinstance,tmpparamdata);
			// Removal comes after the forwarded update, so an update that throws leaves the old
			// entry cached.
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
		#region Changing State
		public void Delete(MCode tmpthisinstance)
		{
			this.notificationService.Delete(tmpthisinstance);
			this.cache.Remove(tmpthisinstance);
		}
		#endregion
		#region Configuration
		public MDatabaseMarkUnreadOptions LoadConfiguration()
		{
			return this.notificationService.LoadConfiguration();
		}
		public void SaveConfiguration(MDatabaseMarkUnreadOptions tmpparammarkUnreadConfiguration)
		{
			this.notificationService.SaveConfiguration(tmpparammarkUnreadConfiguration);
		}
		#endregion
		#endregion
	}
}
