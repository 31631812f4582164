/*
 * Declares a view that shows the items of an IThumbnailCollection, scrolls horizontally or
 * vertically as set by SetScrollStyle, and selects one page by index.
 */
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    public interface IMultiPageView
    {
        void SetScrollStyle(MultiPageViewScrollStyle scrollStyle);

        bool ShowThumbnailCollection(IThumbnailCollection thumbnailCollection);
        void SelectPage(int pageIndex);
        void Refresh();
        void ResetViewToEmpty();

        void TestEnableExceptions();
    }

    public enum MultiPageViewScrollStyle
    {
        Horizontal,
        Vertical
    }
}
