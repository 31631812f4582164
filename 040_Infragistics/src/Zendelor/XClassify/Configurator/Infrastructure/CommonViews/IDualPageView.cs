/*
 * Declares a view that can be cleared or given two pages, each named by a document path and a page
 * index, one left and one right.
 */
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    // ReSharper disable InconsistentNaming
    public interface IDualPageView
    {
        void ResetViewToEmpty();
        void SetFingerprintPages(string docPathLeft, int pageIndexLeft, string docPathRight, int pageIndexRight);
    }
    // ReSharper restore InconsistentNaming
}
