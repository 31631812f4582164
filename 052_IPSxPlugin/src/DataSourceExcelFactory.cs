using System.Windows.Controls;
using IPSxCore;

namespace IPSxPlugin
{
    /// <summary>
    /// Plugin implementation for a Datasource Dataset that reads from an Excel spreadsheet file based on settings and maps to a list of values
    /// </summary>
    public class DataSourceExcelFactory : PluginFactory
    {
        /// <summary>
        /// Holds the most recently constructed factory, so every new construction replaces it.
        /// </summary>
        internal static PluginFactory Instance { get; private set; }

        /// <summary>
        /// Constructor
        /// </summary>
        public DataSourceExcelFactory()
        {
            Instance = this;
            // Registers the plugin under category "DataSource" with name "DataSourceExcel",
            // version 1.0.
            Description = new PluginDescription("DataSource", "DataSourceExcel", "", 1, 0);
        }

        /// <summary>
        /// Create a Plugin instance for a service
        /// </summary>
        /// <param name="service">the service</param>
        /// <returns></returns>
        public override Plugin CreateInstance(IService service)
        {
            // The service is not used; every instance is created the same way.
            return new DataSourceExcel();
        }

        /// <summary>
        /// create settings for the Datasource
        /// </summary>
        /// <returns>the settings object</returns>
        public override Settings CreateSettings()
        {
            return new DataSourceExcelSettings();
        }

        /// <summary>
        /// Create user interface for the settings
        /// </summary>
        /// <param name="settings">the settings</param>
        /// <param name="parameter">optional parameter</param>
        /// <returns>the user interface control</returns>
        public override Control CreateUserInterface(Settings settings, object parameter = null)
        {
            // Settings of any other type become null, which yields a panel with no bound settings.
            return new DataSourceExcelControl(settings as DataSourceExcelSettings);
        }
    }
}
