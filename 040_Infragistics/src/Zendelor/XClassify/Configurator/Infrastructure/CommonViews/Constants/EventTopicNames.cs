/*
 * Event topic strings shared by code that raises and handles thumbnail selection, page selection
 * and custom-region highlighting.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Constants
{
  public class EventTopicNames
  {
    public const string ThumbnailSelected = "event://CommonViews/ThumbnailSelected";
    public const string PageSelected = "event://CommonViews/PageSelected";
    public const string HighlightCustomRegions = "event://CommonViews/HighlightCustomRegions";
  }
}
