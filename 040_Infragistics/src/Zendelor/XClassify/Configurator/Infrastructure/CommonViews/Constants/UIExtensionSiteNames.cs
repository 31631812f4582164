/*
 * Holds the UI extension site name for the document image context menu.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Constants
{
  public class UIExtensionSiteNames
  {
    public const string DocumentImageContextMenu = "ui://CommonViews/DocumentImageContextMenu";
  }
}
