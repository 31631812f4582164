/*
 * Forwards database configuration reads and writes to the static API.Configuration methods, adding
 * the Connection held since construction. Settings come in pairs of a Load returning an options
 * object and a Save taking one. These cover mail out, Office integration, quick search, label
 * search, viewer, welcome page and startup page, and mail out alone also has a Clear. Extension
 * configuration differs: both of its methods take an MExtensionConfiguration and return nothing.
 */
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Services.API;

namespace TorroVan.Services.Proprietary
{
    internal class ConfigurationProprietaryService : IConfigurationService, IService
    {
        /// <summary>
        /// The only state; every load, save and clear below runs against this connection.
        /// </summary>
        private Connection dcc;
                
        public ConfigurationProprietaryService(Connection dcc)
        {
            this.dcc = dcc;
        }

        /// <summary>
        /// Each Load and Save pair exchanges the same options type, so a loaded object can be
        /// edited and handed back to the matching Save.
        /// </summary>
        public MDatabaseMailOutOptions LoadMailOutConfiguration()
        {
            return API.Configuration.LoadMailOutConfiguration(dcc);
        }

        public void SaveMailOutConfiguration(MDatabaseMailOutOptions mailOutConfiguration)
        {
            API.Configuration.SaveMailOutConfiguration(mailOutConfiguration, dcc);
        }

        /// <summary>
        /// Takes no options object, unlike the other mail out calls; only the connection reaches
        /// the API.
        /// </summary>
        public void ClearMailOutConfiguration()
        {
            API.Configuration.ClearMailOutConfiguration(dcc);
        }

        public MDatabaseOfficeIntegrationOptions LoadOfficeIntegrationConfiguration()
        {
            return API.Configuration.LoadOfficeIntegrationConfiguration(dcc);
        }

        public void SaveOfficeIntegrationConfiguration(MDatabaseOfficeIntegrationOptions officeIntegrationConfiguration)
        {
            API.Configuration.SaveOfficeIntegrationConfiguration(officeIntegrationConfiguration, dcc);
        }

        public MDatabaseQuickSearchOptions LoadQuickSearchConfiguration()
        {
            return API.Configuration.LoadQuickSearchConfiguration(dcc);
        }

        public void SaveQuickSearchConfiguration(MDatabaseQuickSearchOptions quickSearchConfiguration)
        {
            API.Configuration.SaveQuickSearchConfiguration(quickSearchConfiguration, dcc);
        }
        
        public MDatabaseLabelSearchOptions LoadLabelSearchConfiguration()
        {
            return API.Configuration.LoadLabelSearchConfiguration(dcc);
        }

        public void SaveLabelSearchConfiguration(MDatabaseLabelSearchOptions labelSearchConfiguration)
        {
            API.Configuration.SaveLabelSearchConfiguration(labelSearchConfiguration, dcc);
        }

        public MDatabaseViewerOptions LoadViewerConfiguration()
        {
            return API.Configuration.LoadViewerConfiguration(dcc);
        }

        public void SaveViewerConfiguration(MDatabaseViewerOptions viewerConfiguration)
        {
            API.Configuration.SaveViewerConfiguration(viewerConfiguration, dcc);
        }

        public MDatabaseWelcomePageOptions LoadWelcomePageConfiguration()
        {
            return API.Configuration.LoadWelcomePageConfiguration(dcc);
        }

        public void SaveWelcomePageConfiguration(MDatabaseWelcomePageOptions welcomePageConfiguration)
        {
            API.Configuration.SaveWelcomePageConfiguration(welcomePageConfiguration, dcc);
        }

        public MDatabaseStartupPageOptions LoadStartupPageConfiguration()
        {
            return API.Configuration.LoadStartupPageConfiguration(dcc);
        }

        public void SaveStartupPageConfiguration(MDatabaseStartupPageOptions startupPageConfiguration)
        {
            API.Configuration.SaveStartupPageConfiguration(startupPageConfiguration, dcc);
        }

        /// <summary>
        /// Both extension methods take the same argument type and return nothing.
        /// </summary>
        public void SaveExtensionConfiguration(MExtensionConfiguration extensionConfiguration)
        {
            API.Configuration.SaveExtensionConfiguration(extensionConfiguration, dcc);
        }

        /// <summary>
        /// Returns void, so the caller gets nothing back from this call except through the argument
        /// it passes in.
        /// </summary>
        public void LoadExtensionConfiguration(MExtensionConfiguration extensionConfiguration)
        {
            API.Configuration.LoadExtensionConfiguration(extensionConfiguration, dcc);
        }
    }
}
