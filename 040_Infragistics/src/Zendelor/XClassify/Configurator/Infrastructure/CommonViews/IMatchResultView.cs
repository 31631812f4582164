/*
 * Declares a view for a list of MatchResultItem entries that can be cleared, filled through
 * ShowData, and pointed at a document in a Universe.
 */
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using System.Collections.Generic;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    // ReSharper disable InconsistentNaming
    public interface IMatchResultView
    {
        void ResetViewToEmpty();
        void ShowData(System.Collections.Generic.List<MatchResultItem> list);
        void SetIgnoreResultTimeStamp(bool value);
        void SetDocument(Universe project, string imagePath);
        /// <summary>
        /// Names the document by an integer id instead of the image path used by the overload
        /// above.
        /// </summary>
        void SetDocument(Universe project, int docId);
    }
    // ReSharper restore InconsistentNaming
}
