/*
 * Reads and writes the MCenteraConfiguration by forwarding to API.StorageEngineCentera with the
 * connection set in the constructor. LoadConfiguration takes no arguments, and StoreConfiguration
 * returns nothing.
 */
using TorroVan.Messages;
using TorroVan.LowLevel;
using API = TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
	internal class StorageEngineCenteraProprietaryService : IStorageEngineCenteraService
	{
		private Connection dcc;
		
		public StorageEngineCenteraProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
	
		public MCenteraConfiguration LoadConfiguration()
		{
			return API.StorageEngineCentera.LoadConfiguration(dcc);
		}
		
		public void StoreConfiguration(MCenteraConfiguration configuration)
		{
			API.StorageEngineCentera.StoreConfiguration(configuration, dcc);
		}
	
	}
}
