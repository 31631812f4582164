/*
 * Presents a dual-page document view and wraps the optional document info service for it. The
 * wrapper covers free-text availability and loading, token lists, page-selection publishing and
 * error display. Service failures are mostly caught and shown to the user through
 * MessageBoxService, and the helper then returns false or null, so callers must check results
 * instead of catching. XTokenListAvailable is the exception and lets service errors pass through.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.EventBroker;
using Microsoft.Practices.CompositeUI.Utility;


using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

using Zendelor.DRecoResult.Interop;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    /// <summary>
    /// Presenter for IDualPageView whose dependencies are injected through the property setters
    /// marked with ServiceDependency.
    /// </summary>
    public class DualPageViewPresenter : Infrastructure.Interface.Presenter<IDualPageView>
    {
        protected override string TraceSwitchName
        {
            get { return "CommonViews"; }
        }

        protected override string TraceObjectName
        {
            get { return "DocumentImagePresenter::"; }
        }

        /// <summary>
        /// Marked not required, so _documentInfoService may stay null; the availability helpers
        /// treat that case as false.
        /// </summary>
        [ServiceDependency(Required = false)]
        public IDocumentInfoService DocumentInfoService { set { this._documentInfoService = value; } }

        /// <summary>
        /// No Required setting is given here, unlike DocumentInfoService.
        /// </summary>
        [ServiceDependency]
        public Universe Universe { set { _project = value; } }

        private IDocumentInfoService _documentInfoService = null;

        private Universe _project = null;

        protected override void OnViewSet()
        {
        }

        public override void OnViewReady()
        {
            _t.trace("OnViewReady");
            base.OnViewReady();
        }

        #region PageSelected Event

        /// <summary>
        /// Published with WorkItem scope, so only subscribers within the same work item receive
        /// page selections.
        /// </summary>
        [EventPublication("event://CommonViews/PageSelected", PublicationScope.WorkItem)]
        public event EventHandler<DataEventArgs<int>> PageSelectedEvent;

        /// <summary>
        /// Only the page index is sent to subscribers; the document argument is used for nothing
        /// beyond this signature.
        /// </summary>
        public void OnPageSelected(IViewableDocument document, int pageIndex)
        {
            _t.trace("OnPageSelected", "pageIndex=" + pageIndex);

            if (PageSelectedEvent != null)
            {
                PageSelectedEvent(this, new DataEventArgs<int>(pageIndex));
            }
        }

        /// <summary>
        /// Returns false when no service was injected, and also when the service throws, after
        /// showing the exception.
        /// </summary>
        internal bool FreeTextAvailable(IViewableDocument document)
        {
            bool ret;

            try
            {
                _t.trace("FreeTextAvailable");

                ret = (_documentInfoService != null) ? _documentInfoService.FreeTextAvailable(document) : false;
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "FreeTextAvailable");

                ret = false;
            }

            return (ret);
        }

        /// <summary>
        /// On success the out parameters hold the loaded result and the name read with
        /// GetRecoName(0, 0). The COM object is handed to the caller, and this method does not
        /// release it on that path.
        /// </summary>
        internal bool GetFreeText(IViewableDocument document, out Pages ftResult, out string freetextId)
        {
            bool ret;

            // The out parameters are set first so every return path leaves them defined.
            freetextId = String.Empty;
            ftResult = null;

            try
            {
                _t.trace("GetFreeText");

                string ftFilePath = _documentInfoService.GetDFTFilePath(document);

                ftResult = new PagesClass();

                ftResult.ReadBinaryFile(ftFilePath);

                // A file with zero pages counts as failure, so the freshly created COM object is
                // released here rather than returned.
                if (ftResult.GetPageCount() > 0)
                {
                    freetextId = ftResult.GetRecoName(0, 0);

                    ret = true;
                }
                else
                {
                    if (Marshal.IsComObject(ftResult)) Marshal.FinalReleaseComObject(ftResult);

                    ftResult = null;

                    ret = false;
                }
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetFreeText");

                ftResult = null;

                ret = false;
            }

            return (ret);
        }
 
        /// <summary>
        /// Exceptions from the service are not caught here and reach the caller; without a service
        /// the result is false.
        /// </summary>
        internal bool XTokenListAvailable(IViewableDocument document, int tokenTypeId)
        {
            bool ret = (_documentInfoService != null) ? _documentInfoService.TokenListAvailable(document, tokenTypeId) : false;

            return (ret);
        }
 
        /// <summary>
        /// Returns the service's list, or null after showing the exception if the service call
        /// fails.
        /// </summary>
        internal List<TokenHitInfo> GetTokenList(IViewableDocument document, int tokenTypeId)
        {
            List<TokenHitInfo> ret;

            try
            {
                _t.trace("GetTokenList");

                ret = _documentInfoService.GetTokenList(document, tokenTypeId);

                _t.trace("GetTokenList", ret.Count + " xtokens");
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetTokenList");

                ret = null;
            }

            return (ret);
        }

        #endregion

        /// <summary>
        /// Runs the exception through the "Default Policy" exception policy first. It then attaches
        /// the document name and image path to the exception's Data and shows it to the user with
        /// the document-display title.
        /// </summary>
        public void OnDocumentViewError(IViewableDocument document, Exception ex)
        {
            ExceptionPolicy.HandleException(ex, "Default Policy");

            ex.Data.Add("Document name", document.Name);
            ex.Data.Add("Document path", document.AbsoluteImagePath);

            MessageBoxService.ShowException(ex, "Document display error");
        }
    }
}
