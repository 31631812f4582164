/*
 * Groups two option sets behind lowercase property names. The configuration set is read-only flags
 * plus an integer default project layout.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IConfigService
    {
        IEnvironmentOptions env { get; }
        IConfigurationOptions cfg { get; }
    }

    public interface IConfigurationOptions 
    {
        bool ShowIntranetLinks { get; }
        bool ShowCTPInfo { get; }
        bool ShowAdvancedOptions { get; }
        bool ShowClickOnceSyncUpdate { get; }
        bool ShowPrivateOptions { get; }
        int DefaultProjectLayout { get; }
    }
}
