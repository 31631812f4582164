/*
 * Implements INotificationService by forwarding each call to API.Notification along with the
 * connection captured in the constructor, and keeps no state beyond that connection.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class NotificationProprietaryService : INotificationService
	{
		
		/// <summary>
		/// Stored as given, with no null check, and passed to every API.Notification call.
		/// </summary>
		private Connection dcc;
		
		public NotificationProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MCode Create(MNotificationCreateData definition)
		{
			return API.Notification.Create(definition, dcc);
		}
		
		public MInteger Count(MNotificationSearchCriteria criteria)
		{
			return API.Notification.Count(criteria, dcc);
		}
		
		public IList<MNotificationInfo> Search(MNotificationSearchCriteria criteria)
		{
			return API.Notification.Search(criteria, dcc);
		}
		
		public MNotificationInfo Load(MCode instance)
		{
			return API.Notification.Load(instance, dcc);
		}
		
		/// <summary>
		/// The configuration read and written here is an MDatabaseMarkUnreadOptions rather than a
		/// notification record, so neither configuration method takes a code.
		/// </summary>
		public MDatabaseMarkUnreadOptions LoadConfiguration() {
			return API.Notification.LoadConfiguration(dcc);
		}

		public void SaveConfiguration(MDatabaseMarkUnreadOptions markUnreadConfiguration) {
			API.Notification.SaveConfiguration(markUnreadConfiguration, dcc);
		}

		/// <summary>
		/// Update takes MNotificationOptions, a different type from the MNotificationCreateData
		/// used by Create.
		/// </summary>
		public void Update(MCode tmpthisinstance, MNotificationOptions data)
		{
			API.Notification.Update(tmpthisinstance, data, dcc);
		}
		
		public void Delete(MCode tmpthisinstance)
		{
			API.Notification.Delete(tmpthisinstance, dcc);
		}
	
	}
}
