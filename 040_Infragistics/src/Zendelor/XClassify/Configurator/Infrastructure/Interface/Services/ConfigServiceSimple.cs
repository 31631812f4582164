namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
  /// <summary>
  /// provides the simple configuration service to access the settings and the environment.
  /// </summary>
  public class ConfigServiceSimple: IConfigService
  {
    private IEnvironmentOptions _env;
    private IConfigurationOptions _cfg;

    public ConfigServiceSimple(IEnvironmentOptions env, IConfigurationOptions cfg)
    {
      _env = env;
      _cfg = cfg;
    }

		/// <summary>
		/// Explicit interface members: env and cfg are reachable only through an IConfigService
		/// reference.
		/// </summary>
		IEnvironmentOptions IConfigService.env
		{
			get => _env;
		}

		IConfigurationOptions IConfigService.cfg
		{
			get => _cfg;
		}
	}
}
