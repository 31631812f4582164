/*
 * Turns a project plus either an image path or a document id into match result items for the view,
 * and clears the view when the input or the looked-up result is missing. The ignore-timestamp flag
 * is stored by one call and read only by the image-path lookup, so it must be set before that
 * SetDocument call to take effect. Both SetDocument overloads end in showData, which maps the
 * result into view items.
 */
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.Utility;
using Microsoft.Practices.CompositeUI.EventBroker;

using Leadtools;
using Leadtools.Codecs;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.XClassifyProject.Mappers;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Mappers;
using Zendelor.XClassify.CLIX.Config.MatchResult;
using ImageInfo = Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities.ImageInfo;


namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    public class MatchResultPresenter : Presenter<IMatchResultView>
    {
        /// <summary>
        /// Starts false; the image-path overload is the only reader.
        /// </summary>
        bool _ignoreResultTimeStamp = false;

        protected override void OnViewSet() { }

        public override void OnViewReady() { }


        internal void OnSetIgnoreResultTimeStamp(bool value)
        {
            _ignoreResultTimeStamp = value;
        }

        internal void OnSetDocument(Universe project, string imagePath)
        {
            // An empty or null path, or no project, clears the view without a lookup.
            if (project == null || string.IsNullOrEmpty(imagePath))
            {
                View.ResetViewToEmpty();
                return;
            }

            // The stored flag is passed into the lookup as-is.
            MatchResult matchResult = XClassifyProject.Mappers.MatchResultMapper.MatchResultFromImage(project, imagePath, _ignoreResultTimeStamp);

            showData(project, matchResult);
        }

        internal void OnSetDocument(Universe project, int docId)
        {
            // Only the project is checked here; any docId, including zero or negative, is passed
            // on to the lookup.
            if (project == null)
            {
                View.ResetViewToEmpty();
                return;
            }


            MatchResult matchResult = XClassifyProject.Mappers.MatchResultMapper.MatchResultFromUniverseDocument(project, docId);

            showData(project, matchResult);
        }

        void showData(Universe project, MatchResult matchResult)
        {
            // Either lookup may give null, and the view is then cleared rather than left showing
            // the previous report.
            if (matchResult == null)
            {
                View.ResetViewToEmpty();
                return;
            }

            // Inside this namespace Mappers resolves to CommonViews.Mappers, so this
            // MatchResultMapper is not the same class as the one used for the lookups.
            View.ShowData(Mappers.MatchResultMapper.GetMatchResultItems(project, matchResult));
        }

    }
}
