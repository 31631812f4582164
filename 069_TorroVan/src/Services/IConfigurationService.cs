/*
 * Declares database-level configuration as Load/Save pairs, one per options type: mail-out, Office
 * integration, quick search, label search, viewer, welcome page and startup page. Each Load takes
 * no argument and returns its options object. Each Save takes that same type back, so callers
 * typically load, edit and save the whole object. The extension pair at the end breaks this
 * pattern.
 */
using Newtonsoft.Json;
using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IConfigurationService : IService
    {
		MDatabaseMailOutOptions LoadMailOutConfiguration();
		void SaveMailOutConfiguration(MDatabaseMailOutOptions mailOutConfiguration);
		/// <summary>
		/// Mail-out is the only area here with a Clear operation alongside Load and Save.
		/// </summary>
		void ClearMailOutConfiguration();

		MDatabaseOfficeIntegrationOptions LoadOfficeIntegrationConfiguration();
		void SaveOfficeIntegrationConfiguration(MDatabaseOfficeIntegrationOptions officeIntegrationConfiguration);

		MDatabaseQuickSearchOptions LoadQuickSearchConfiguration();
		void SaveQuickSearchConfiguration(MDatabaseQuickSearchOptions quickSearchConfiguration);

		MDatabaseLabelSearchOptions LoadLabelSearchConfiguration();
		void SaveLabelSearchConfiguration(MDatabaseLabelSearchOptions labelSearchConfiguration);

		MDatabaseViewerOptions LoadViewerConfiguration();
		void SaveViewerConfiguration(MDatabaseViewerOptions viewerConfiguration);

		MDatabaseWelcomePageOptions LoadWelcomePageConfiguration();
		void SaveWelcomePageConfiguration(MDatabaseWelcomePageOptions welcomePageConfiguration);

		MDatabaseStartupPageOptions LoadStartupPageConfiguration();
		void SaveStartupPageConfiguration(MDatabaseStartupPageOptions startupPageConfiguration);

		void SaveExtensionConfiguration(MExtensionConfiguration extensionConfiguration);
		/// <summary>
		/// Returns void and takes the configuration object, so whatever it loads can only reach the
		/// caller through that argument. IExtensionConfigurationService.LoadConfiguration instead
		/// takes a code and returns the object.
		/// </summary>
		void LoadExtensionConfiguration(MExtensionConfiguration extensionConfiguration);

    }
}
