/*
 * Exposes the StorageEngineXAM configuration and management policies through
 * IStorageEngineXAMService, passing every call to API.StorageEngineXAM with the stored connection.
 * Link takes tmpthisinstance first and a retention definition code second, while Unlink takes only
 * tmpthisinstance.
 */
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	
	internal class StorageEngineXAMProprietaryService : IStorageEngineXAMService
	{
		private Connection dcc;
		
		public StorageEngineXAMProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MXAMConfiguration LoadConfiguration()
		{
			return API.StorageEngineXAM.LoadConfiguration(dcc);
		}
		
		/// <summary>
		/// Takes a retention definition code and returns an MCode from
		/// API.StorageEngineXAM.GetManagementPolicyCode.
		/// </summary>
		public MCode GetManagementPolicyCode(MCode retentionDefinition)
		{
			return API.StorageEngineXAM.GetManagementPolicyCode(retentionDefinition, dcc);
		}
		
		public void StoreConfiguration(MXAMConfiguration configuration)
		{
			API.StorageEngineXAM.StoreConfiguration(configuration, dcc);
		}
		
		/// <summary>
		/// Takes no criteria, so only the connection is passed on.
		/// </summary>
		public IList<MXAMManagementPolicy> Search()
		{
			return API.StorageEngineXAM.Search(dcc);
		}
		
		public void Link(MCode tmpthisinstance, MCode retentionDefinition)
		{
			API.StorageEngineXAM.Link(tmpthisinstance, retentionDefinition, dcc);
		}
		
		public void Unlink(MCode tmpthisinstance)
		{
			API.StorageEngineXAM.Unlink(tmpthisinstance, dcc);
		}
	
	}
}
