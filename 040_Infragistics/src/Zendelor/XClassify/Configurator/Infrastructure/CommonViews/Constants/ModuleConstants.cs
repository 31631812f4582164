/*
 * Module name, description and trace switch name for the common views, as compile-time string
 * constants.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Constants
{
  public class ModuleConstants
  {
    public const string ModuleName = "Infrastructure.CommonViews";
    public const string ModuleDescription = "Solution Designer infrastructure module (common views)";
    public const string TraceSwitchName = "CommonViews";
  }
}
