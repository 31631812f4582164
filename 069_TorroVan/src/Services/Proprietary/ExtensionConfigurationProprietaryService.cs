using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Proprietary
{
	/// <summary>
	/// Proxy over API.ExtensionConfiguration, built by the factory through reflection with one
	/// Connection argument.
	/// </summary>
	internal class ExtensionConfigurationProprietaryService : IExtensionConfigurationService
	{
		#region Instance properties and methods
		
		private Connection dcc;
		
		#endregion
		
		#region Constructor
		
		public ExtensionConfigurationProprietaryService(Connection dcc)
		{
			this.dcc = dcc;
		}
		
		#endregion
		#region Service methods
		
		// ------------ Static methods ------------
		
		/// <summary>
		/// LoadConfiguration : Load an extensions configuration using its idenitification
		/// </summary>
		/// <param name="extensionCode">Business code of extension</param>
		/// <returns>Extension configuration</returns>
		public TorroVan.Messages.MExtensionConfiguration LoadConfiguration(TorroVan.Messages.MCode @extensionCode)
		{
			return API.ExtensionConfiguration.LoadConfiguration(@extensionCode, dcc);
		}

		/// <summary>
		/// SaveConfiguration : Save an extension configuration
		/// </summary>
		/// <param name="extensionConfiguration">Extension configuration</param>
		public void SaveConfiguration(TorroVan.Messages.MExtensionConfiguration @extensionConfiguration)
		{
			API.ExtensionConfiguration.SaveConfiguration(@extensionConfiguration, dcc);
		}
		
		#endregion
	}
}
