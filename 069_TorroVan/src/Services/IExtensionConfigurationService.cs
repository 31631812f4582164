/*
 * Declares extension configuration as a pair: load an MExtensionConfiguration by extension code,
 * and save one back.
 */
using Newtonsoft.Json;
using TorroVan.Messages;

namespace TorroVan.Services
{
    public interface IExtensionConfigurationService : IService
    {
        MExtensionConfiguration LoadConfiguration(MCode extensionCode);
        void SaveConfiguration(MExtensionConfiguration extensionConfiguration);
    }
}
