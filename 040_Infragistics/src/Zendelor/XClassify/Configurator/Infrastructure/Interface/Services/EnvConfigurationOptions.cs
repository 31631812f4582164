/*
 * Configuration options held in public fields that default to false or 0. They are exposed
 * read-only through explicit IConfigurationOptions members that return the fields. Code holding
 * the concrete class can change the fields, and code holding only the interface reads the current
 * values.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public class EnvConfigurationOptions
        : IConfigurationOptions
    {
        // ---------------------------------------------------------

        public bool ShowIntranetLinks = false;
        public bool ShowCTPInfo = false;
        public bool ShowAdvancedOptions = false;
        public bool ShowClickOnceSyncUpdate = false;
        public bool ShowPrivateOptions = false;
        /// <summary>
        /// A plain int. No range is checked here, so any value assigned is passed through the
        /// interface as it is.
        /// </summary>
        public int DefaultProjectLayout = 0;
        
        // ---------------------------------------------------------

        bool IConfigurationOptions.ShowIntranetLinks
        {
            get { return ShowIntranetLinks; }
        }

        bool IConfigurationOptions.ShowCTPInfo
        {
            get { return ShowCTPInfo; }
        }

        bool IConfigurationOptions.ShowAdvancedOptions
        {
            get { return ShowAdvancedOptions; }
        }

        bool IConfigurationOptions.ShowClickOnceSyncUpdate
        {
            get { return ShowClickOnceSyncUpdate; }
        }

        bool IConfigurationOptions.ShowPrivateOptions
        {
            get { return ShowPrivateOptions; }
        }

        int IConfigurationOptions.DefaultProjectLayout
        {
            get { return DefaultProjectLayout; }
        }
        
        // ---------------------------------------------------------
    }
}
