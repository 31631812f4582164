/*
 * Forwards each database configuration load, save and clear call unchanged to the wrapped
 * IConfigurationService. It covers mail-out, office integration, quick search, viewer, welcome
 * page, startup page, label search and extension settings, and caches none of them.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.Cache
{
	/// <summary>
	/// No access modifier, so the class is internal and can only be created from inside its own
	/// assembly.
	/// </summary>
	class PresentationConfigurationService : IConfigurationService
	{
		private IConfigurationService configurationService;

		public PresentationConfigurationService(IConfigurationService configurationService)
		{
			this.configurationService = configurationService;
		}
		/// <summary>
		/// Every Load here is a fresh call to the wrapped service; nothing is kept between calls.
		/// </summary>
		public MDatabaseMailOutOptions LoadMailOutConfiguration()
		{			return configurationService.LoadMailOutConfiguration();
		}
		public void SaveMailOutConfiguration(MDatabaseMailOutOptions mailOutConfiguration)
		{		configurationService.SaveMailOutConfiguration(mailOutConfiguration);
		}
		public MDatabaseOfficeIntegrationOptions LoadOfficeIntegrationConfiguration()
		{			return configurationService.LoadOfficeIntegrationConfiguration();
		}
		public void SaveOfficeIntegrationConfiguration(MDatabaseOfficeIntegrationOptions officeIntegrationConfiguration)
		{		configurationService.SaveOfficeIntegrationConfiguration(officeIntegrationConfiguration);
		}
		public MDatabaseQuickSearchOptions LoadQuickSearchConfiguration()
		{			return configurationService.LoadQuickSearchConfiguration();
		}
		public void SaveQuickSearchConfiguration(MDatabaseQuickSearchOptions quickSearchConfiguration)
		{		configurationService.SaveQuickSearchConfiguration(quickSearchConfiguration);
		}
		public MDatabaseViewerOptions LoadViewerConfiguration()
		{			return configurationService.LoadViewerConfiguration();
		}
		public void SaveViewerConfiguration(MDatabaseViewerOptions viewerConfiguration)
		{		configurationService.SaveViewerConfiguration(viewerConfiguration);
		}
		public MDatabaseWelcomePageOptions LoadWelcomePageConfiguration()
		{			return configurationService.LoadWelcomePageConfiguration();
		}
		public void SaveWelcomePageConfiguration(MDatabaseWelcomePageOptions welcomePageConfiguration)
		{		configurationService.SaveWelcomePageConfiguration(welcomePageConfiguration);
		}
		/// <summary>
		/// Clearing the mail-out settings is forwarded as is. The class holds no copy that could
		/// need resetting.
		/// </summary>
		public void ClearMailOutConfiguration()
		{		configurationService.ClearMailOutConfiguration();
		}
		public MDatabaseStartupPageOptions LoadStartupPageConfiguration()
		{			return configurationService.LoadStartupPageConfiguration();
		}
		public void SaveStartupPageConfiguration(MDatabaseStartupPageOptions startupPageConfiguration)
		{		configurationService.SaveStartupPageConfiguration(startupPageConfiguration);
		}
		public MDatabaseLabelSearchOptions LoadLabelSearchConfiguration()
		{			return configurationService.LoadLabelSearchConfiguration();
		}
		public void SaveLabelSearchConfiguration(MDatabaseLabelSearchOptions labelSearchConfiguration)
		{		configurationService.SaveLabelSearchConfiguration(labelSearchConfiguration);
		}
		/// <summary>
		/// Extension settings are saved by passing the whole MExtensionConfiguration through.
		/// </summary>
		public void SaveExtensionConfiguration(MExtensionConfiguration extensionConfiguration)
		{		configurationService.SaveExtensionConfiguration(extensionConfiguration);
		}
		/// <summary>
		/// Returns nothing, so anything it produces can only reach the caller through the
		/// extensionConfiguration object passed in.
		/// </summary>
		public void LoadExtensionConfiguration(MExtensionConfiguration extensionConfiguration)
		{		configurationService.LoadExtensionConfiguration(extensionConfiguration);
		}
	}
}
