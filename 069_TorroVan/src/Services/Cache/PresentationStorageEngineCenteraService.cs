/*
 * Forwards the loading and storing of the configuration to the wrapped storage-engine service and
 * caches nothing.
 */
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	public class PresentationStorageEngineCenteraService : IStorageEngineCenteraService , IService
	{
		#region Construction
		public PresentationStorageEngineCenteraService (IStorageEngineCenteraService storageEngineCenteraService) 
		{
			this.storageEngineCenteraService = storageEngineCenteraService;
		}
		#endregion
		#region Fields
		IStorageEngineCenteraService storageEngineCenteraService ;
		#endregion
		#region Methods
		#region Configuration
		/// <summary>
		/// Both members are explicit interface implementations, so callers must hold an
		/// IStorageEngineCenteraService reference to reach them.
		/// </summary>
		MCenteraConfiguration IStorageEngineCenteraService.LoadConfiguration()
		{
			return this.storageEngineCenteraService.LoadConfiguration();
		}
		/// <summary>
		/// The configuration is passed on unchanged.
		/// </summary>
		void IStorageEngineCenteraService.StoreConfiguration(MCenteraConfiguration configuration)
		{
			this.storageEngineCenteraService.StoreConfiguration(configuration);
		}
		#endregion
		#endregion
	}
}
