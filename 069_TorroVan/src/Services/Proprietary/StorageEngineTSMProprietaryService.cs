/*
 * Exposes the StorageEngineTSM configuration and management classes through
 * IStorageEngineTSMService, passing every call to API.StorageEngineTSM with the stored connection.
 * Link takes tmpthisinstance first and a retention definition code second, while Unlink takes only
 * tmpthisinstance.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class StorageEngineTSMProprietaryService : IStorageEngineTSMService
	{
		private Connection dcc;
		
		public StorageEngineTSMProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MTSMConfiguration LoadConfiguration()
		{
			return API.StorageEngineTSM.LoadConfiguration(dcc);
		}
		
		/// <summary>
		/// Looks up by retention definition code and returns an MCode.
		/// </summary>
		public MCode GetManagementClassCode(MCode retentionDefinition)
		{
			return API.StorageEngineTSM.GetManagementClassCode(retentionDefinition, dcc);
		}
		
		public void StoreConfiguration(MTSMConfiguration configuration)
		{
			API.StorageEngineTSM.StoreConfiguration(configuration, dcc);
		}
		
		/// <summary>
		/// Takes no criteria, so only the connection is passed on.
		/// </summary>
		public IList<MTSMManagementClass> Search()
		{
			return API.StorageEngineTSM.Search(dcc);
		}
		
		public void Link(MCode tmpthisinstance, MCode retentionDefinition)
		{
			API.StorageEngineTSM.Link(tmpthisinstance, retentionDefinition, dcc);
		}
		
		public void Unlink(MCode tmpthisinstance)
		{
			API.StorageEngineTSM.Unlink(tmpthisinstance, dcc);
		}
	
	}
}
