/*
 * Names the three outcomes of loading an Import configuration.
 */
namespace BRAROZO.X4D.Import.Configuration
{
    public enum ConfigurationLoadFact { ExistingConfigurationLoaded, ConfigurationJustInitialized, ErrorInExistingConfiguration }  
}
