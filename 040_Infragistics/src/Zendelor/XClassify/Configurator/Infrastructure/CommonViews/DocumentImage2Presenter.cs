/*
 * Presents a document image view and relays page changes, free-text and token data, custom region
 * highlighting and a visualization context menu between the view and injected services.
 * IImageInfoService and Universe are required, while IDocumentInfoService and
 * IDocVizContextCatalog are optional. The visualization path needs a call order: OnViewReady
 * creates DocVizContextOps when a catalog exists, OnRegisterVisualizationContext builds
 * _docVizInfo, the menu opening and closing calls refresh and reset it, and unregistering or
 * Dispose removes it from the catalog.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;

using Microsoft.VisualBasic;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.EventBroker;
using Microsoft.Practices.CompositeUI.WinForms;
using Microsoft.Practices.CompositeUI.Utility;
using Microsoft.Practices.CompositeUI.Commands;
using Microsoft.Practices.CompositeUI.Collections;

using Zendelor.XClassify.Configurator.Infrastructure;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    /// <summary>
    /// Handles tasks and methods related to the DocumentImageView
    /// </summary>
    public class DocumentImage2Presenter : Presenter<IDocumentImageView>
    {
        private IDocumentInfoService _documentInfoService;
        private IImageInfoService _imageInfoService;
        private IDocVizContextCatalog _docVizContextCatalog;
        private Universe _project;
        /// <summary>
        /// Regions currently drawn on the view; cleared when a new document is shown and replaced
        /// by each highlight event.
        /// </summary>
        private CustomRegions _customRegions;
        private DocVizContextOps _docVizContextOps;
        /// <summary>
        /// The registered visualization context; while it is null, the context-menu calls return
        /// early and Dispose skips removal.
        /// </summary>
        private DocumentImageVizInfo _docVizInfo;

        protected override string TraceSwitchName
        {
            get { return "CommonViews"; }
        }

        protected override string TraceObjectName
        {
            get { return "DocumentImage2Presenter::"; }
        }

        /// <summary>
        /// Optional: when it is absent, FreeTextAvailable and XTokenListAvailable return false
        /// instead of calling it.
        /// </summary>
        [ServiceDependency(Required = false)]
        public IDocumentInfoService DocumentInfoService
        {
            set { _documentInfoService = value; }
        }

        [ServiceDependency]
        public IImageInfoService ImageInfoService
        {
            set { _imageInfoService = value; }
        }

        [ServiceDependency(Required = false)]
        public IDocVizContextCatalog DocVizContextCatalog
        {
            set { _docVizContextCatalog = value; }
        }       
        
        [ServiceDependency]
        public Universe Universe
		{
            set { _project = value; }
		}

        protected override void OnViewSet()
        {
        }

        public override void OnViewReady()
        {
            _t.trace("OnViewReady", "WorkItem.ID=" + WorkItem.ID);

            base.OnViewReady();                   

            // DocVizContextOps is created only alongside a catalog, and
            // OnRegisterVisualizationContext uses the instance created here.
            if (_docVizContextCatalog != null)
            {
                _docVizContextOps = WorkItem.Items.AddNew<DocVizContextOps>();
            }
        }

        /// <summary>
        /// Published with WorkItem scope, so only subscribers in the same WorkItem receive the page
        /// index.
        /// </summary>
        [EventPublication("event://CommonViews/PageSelected", PublicationScope.WorkItem)]
        public event EventHandler<DataEventArgs<int>> PageSelectedEvent;

        
        public void OnShowDocument(IViewableDocument document)
        {
            _t.trace("OnShowDocument", document.AbsoluteImagePath);
            // Dropping the regions makes the next highlight event take the path with no previous
            // regions to hide.
            _customRegions = null;
        }

        public void OnPageSelected(IViewableDocument document, int pageIndex)
        {
            _t.trace("OnPageSelected", "pageIndex=" + pageIndex);

            #region log zoom data
            // The page size is fetched only for tracing; it does not affect the event raised
            // below.
            int pageWidth = _imageInfoService.GetPageWidth(document.AbsoluteImagePath, pageIndex);
            int pageHeight = _imageInfoService.GetPageHeight(document.AbsoluteImagePath, pageIndex);
            _t.trace("OnPageSelected", "image width=" + pageWidth + " height=" + pageHeight);
            #endregion

            // With no subscribers the event field is null and nothing is raised.
            if (PageSelectedEvent != null)
            {
                PageSelectedEvent(this, new DataEventArgs<int>(pageIndex));
            }
        }

        internal bool FreeTextAvailable(IViewableDocument document)
        {
            bool ret;
            try
            {
                _t.trace("FreeTextAvailable");

                if (_documentInfoService != null)
                {
                    ret = _documentInfoService.FreeTextAvailable(document);
                }
                else
                {
                    ret = false;
                }
            }
            catch (Exception ex)
            {
                // Any exception is shown to the user and reported as free text being unavailable.
                MessageBoxService.ShowException(ex, "FreeTextAvailable");
                ret = false;
            }
            return ret;
        }

        internal bool GetFreeText(IViewableDocument document, out DRecoResult.Interop.Pages ftResult, out string freetextId)
        {
            // The out values are set first, so every return path, including the catch, leaves them
            // defined: null and empty on failure.
            freetextId = string.Empty;
            ftResult = null;

            try
            {
                _t.trace("GetFreeText");

                // Any exception from the service or from reading the file lands in the catch below
                // and yields false.
                string ftPath = _documentInfoService.GetDFTFilePath(document);

                ftResult = new DRecoResult.Interop.Pages();
                ftResult.ReadBinaryFile(ftPath);
                // On success the caller receives the COM object and the id from GetRecoName(0, 0).
                // With no pages the object is released at once with FinalReleaseComObject and null
                // is returned.
                if (ftResult.GetPageCount() > 0)
                {
                    freetextId = ftResult.GetRecoName(0, 0);
                    return true;
                }
                else
                {
                    Marshal.FinalReleaseComObject(ftResult);
                    ftResult = null;
                    return false;
                }

            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetFreeText");
                ftResult = null;
                return false;
            }
        }

        internal string GetFreeTextPath(IViewableDocument document)
        {
            try
            {
                _t.trace("GetFreeTextPath");

                string ftPath = _documentInfoService.GetDFTFilePath(document);

                _t.trace("GetFreeTextPath", "done");

                return ftPath;
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetFreeTextPath");
            }
            // Reached only after an exception, so null means the path could not be obtained.
            return null;
        }

        internal bool XTokenListAvailable(IViewableDocument document, int tokenTypeId)
        {
            bool ret;

            if (_documentInfoService != null)
            {
                ret = _documentInfoService.TokenListAvailable(document, tokenTypeId);
            }
            else
            {
                ret = false;
            }
           
            return ret;
        }

        /// <summary>
        /// Returns the XTokenTypes ids for creating the token list context menu.
        /// </summary>
        /// <returns></returns>
        internal List<int> GetXTokenTypesForVizOnDocImage()
        {
           // Returns an empty list unless _c, _c.cfg and the injected Universe are all non-null.
           return (_c != null && _c.cfg != null && _project != null) ? Universe.GetXTokenTypesForVizOnDocImage() : new List<int>();
        }

        internal List<TokenHitInfo> GetTokenList(IViewableDocument document, int tokenTypeId)
        {
            List<TokenHitInfo> ret;

            try
            {
                _t.trace("GetTokenList");

                // On an exception the message is shown and null is returned, so callers get null
                // rather than a list.
                ret = _documentInfoService.GetTokenList(document, tokenTypeId);

                _t.trace("GetTokenList", ret.Count + " xtokens");
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetTokenList");
                ret = null;
            }
            return ret;
        }

        internal CustomRegions GetCustomRegions()
        {
            return _customRegions;
        }

        internal void SetCustomRegions(CustomRegions customRegions)
        {
            _customRegions = customRegions; 
        }

        [EventSubscription("event://CommonViews/HighlightCustomRegions")]
        public void HighlightCustomRegionsHandler(object sender, DataEventArgs<DocImageViewEventArgs> e)
        {
            try
            {
                _t.trace("HighlightCustomRegionsHandler", "regions={0}", e.Data.Regions == null ? "null" : e.Data.Regions.Count.ToString());
 
                CustomRegions newRegions = new CustomRegions();
                newRegions.Regions = e.Data.Regions;
                newRegions.Brush = e.Data.Brushes;
                newRegions.PenColor = e.Data.PenColor;
                newRegions.DrawText = e.Data.DrawText;

                // highlight regions
                bool prevRegionsEmpty = (_customRegions == null || _customRegions.IsEmpty);
                // When regions are already drawn, they are hidden before the new set replaces
                // them, and ViewHighlightCustomRegions gets false as its second argument;
                // otherwise it gets true. The field is updated before drawing, so GetCustomRegions
                // already returns the new set.
                if (!prevRegionsEmpty)      // previous custom regions present
                {
                    // hide prev regions first
                    View.ViewHideCustomRegions(_customRegions);
                    _customRegions = newRegions;
                    View.ViewHighlightCustomRegions(newRegions, false);
                }
                else
                {
                    _customRegions = newRegions;
                    View.ViewHighlightCustomRegions(newRegions, true);
                }
            }
            catch (Exception ex)
            {
                // Errors here are only traced, not shown to the user.
                _t.trace("HighlightCustomRegionsHandler", TraceEventType.Error, "exception " + ex.ToString());
            }
        }

        public void OnDocumentViewError(IViewableDocument document, Exception ex)
        {
            try
            {
                // The exception goes through the Default Policy before the document details are
                // attached below.
                ExceptionPolicy.HandleException(ex, "Default Policy");

                // add document name and path to exception object
                if (document != null)
                {
                    // Each key is added only when absent because IDictionary.Add throws on a
                    // duplicate key, so reporting the same exception again does not throw.
                    if (!ex.Data.Contains("Document name"))
                    {
                        ex.Data.Add("Document name", document.Name);
                    }
                    if (!ex.Data.Contains("Document path"))
                    {
                        ex.Data.Add("Document path", document.AbsoluteImagePath);
                    }
                }

                MessageBoxService.ShowException(ex, "Document display error");
            }
            catch (Exception ex2)
            {
                _t.trace("OnDocumentViewError", TraceEventType.Error, "exception " + ex2.ToString());
            }
        }

        internal void OnRegisterVisualizationContext(string contextName, Action<DocVizContextActionData> refreshContextActionData)
        {
            try
            {
				_t.trace("OnRegisterVisualizationContext", "contextName=" + contextName);

                // register ui site
				if ( _docVizContextCatalog != null )
				{
                    // The menu site and visualization context are set up only when advanced
                    // options are on; otherwise _docVizInfo stays null and OnContextMenuOpening
                    // returns false.
                    if (_c != null && _c.cfg != null && _c.cfg.ShowAdvancedOptions)
					{
                        _t.trace("OnRegisterVisualizationContext", "register UIExtensionSite DocumentImageContextMenu");
                        // The site is registered under this URI and then looked up again, so the
                        // UIExtensionSite object can be passed to DocumentImageVizInfo.
                        this.WorkItem.UIExtensionSites.RegisterSite("ui://CommonViews/DocumentImageContextMenu", View.ImageContextMenu);

                        UIExtensionSite docImageContextMenu = this.WorkItem.UIExtensionSites["ui://CommonViews/DocumentImageContextMenu"];

                        _docVizInfo = new DocumentImageVizInfo(_documentInfoService, _docVizContextCatalog,
                            contextName, refreshContextActionData, View, docImageContextMenu, this.WorkItem);

                        // Requires OnViewReady to have created _docVizContextOps; any exception in
                        // this setup is only traced by the catch below.
                        _docVizContextOps.OnDocVizContextCreated(_docVizInfo);

						_docVizContextCatalog.AddDocVizContext(_docVizInfo);

						// Each time the menu opens, the new context refreshes its command states.
						View.ImageContextMenu.Opening += new System.ComponentModel.CancelEventHandler(_docVizInfo.FireRefreshCommandStates);
					}
				}
            }
            catch (Exception ex)
            {
                _t.trace("OnRegisterVisualizationContext", TraceEventType.Error, ex.ToString());
            }
        }

        internal void OnUnregisterVisualizationContext()
        {
            try
            {
				_t.trace("OnUnregisterVisualizationContext");

				if ( _docVizContextCatalog != null && _docVizInfo != null )
				{
					_docVizContextCatalog.RemoveDocVizContext( _docVizInfo );
					// Clearing the field makes later context-menu calls and Dispose skip the
					// removed context.
					_docVizInfo = null;
				}
            }
            catch (Exception ex)
            {
                _t.trace("OnUnregisterVisualizationContext", TraceEventType.Error, ex.ToString());
            }
        }

        internal bool OnContextMenuOpening(IViewableDocument document, int totalPages, int currentPage, Point cursorPosition)
        {
            // False tells the caller there is no context data for this menu, either because no
            // document is shown or because no context is registered.
            if ( document == null )
            {
                return false;
            }
            else if ( _docVizContextCatalog == null || _docVizInfo == null )
			{
				return false;
			}

            // The context is refreshed for the document first, then action data is computed from
            // the page and cursor position and stored in the catalog for this context.
            _docVizInfo.RefreshContext(document);

            DocVizContextActionData data = _docVizInfo.RefreshContextActionData(document, totalPages, currentPage, cursorPosition);

            _docVizContextCatalog.SetContextData(_docVizInfo, data);

            return true;
        }

        internal void OnContextMenuClosed()
        {
            // Returns early under the same conditions as OnContextMenuOpening, so a reset happens
            // only for a registered context.
            if ( _docVizContextCatalog == null || _docVizInfo == null )
			{
				return;
			}

            _t.trace("OnContextMenuClosed");

            _docVizInfo.ResetContextEventArgs();
        }

        protected override void Dispose(bool disposing)
        {
            if ( disposing )
            {
                if ( _docVizContextCatalog != null && _docVizInfo != null )
                {
                    // The field is copied and cleared before notifying DocVizContextOps and the
                    // catalog, so any call made during the notification finds no registered
                    // context.
                    DocumentImageVizInfo info = _docVizInfo;
                    _docVizInfo = null;

                    _docVizContextOps.OnDocVizDeleted(info);

                    _docVizContextCatalog.RemoveDocVizContext(info);
                }
            }

            base.Dispose (disposing);
        }
    }
}
