/*
 * Describes overlay regions for a document image and carries the command context of an image view.
 * DocumentImageVizInfo keeps its availability flags in step with the current document. On each
 * cursor update it builds a DocVizContextActionData from the view's regions under the cursor and
 * stores it in a reused event-args object. Subscribers are notified only once that data exists, so
 * RefreshContextActionData must run before FireRefreshCommandStates has any effect.
 * ResetContextEventArgs clears the data and silences notifications again.
 */
using System;
using System.Collections.Generic;
using System.Security.Principal;
using System.Drawing;
using System.Windows.Forms;

using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.EventBroker;
using Microsoft.Practices.CompositeUI.Utility;


using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using static Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.DocImageViewEventArgs;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

using Zendelor.DRecoResult.Interop;

using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    /// <summary>
    /// A set of regions together with the brush, pen colour and text flag to draw them with; the
    /// defaults are no brush, dark green pen and no text.
    /// </summary>
    public class CustomRegions
    {
        public DocumentRegionCollection Regions = null;
        public Brush Brush = null;
        public Color PenColor = Color.DarkGreen;
        public bool DrawText = false;

        /// <summary>
        /// True both when no collection is assigned and when the assigned collection holds zero
        /// regions.
        /// </summary>
        public bool IsEmpty
        {
            get
            {
                bool ret = true;

                if (Regions != null)
                {
                    ret = (Regions.Count == 0);
                }

                return (ret);
            }
        }
    }

    /// <summary>
    /// Image-view implementation of DocVizInfo that holds the view and the optional document info
    /// service, and fills the base-class context flags from them.
    /// </summary>
    internal class DocumentImageVizInfo : DocVizInfo
    {
        #region Member Variables

        private IDocumentInfoService _documentInfoService = null;
        private IDocumentImageView _view = null;
        private IDocVizContextCatalog _docVizContextCatalog = null;
        private DocVizContextActionEventArgs _eventArgs = null;
        private Action<DocVizContextActionData> _refreshContextActionData;

        #endregion

        #region Constructor / Initializer

        internal DocumentImageVizInfo(
                                        IDocumentInfoService documentInfoService,
                                        IDocVizContextCatalog docVizContextCatalog,
                                        string contextName,
                                        Action<DocVizContextActionData> refreshContextActionData,
                                        IDocumentImageView view,
                                        UIExtensionSite uiExtensionSite,
                                        WorkItem workItem
                                     )
        {
            _documentInfoService = documentInfoService;
            _docVizContextCatalog = docVizContextCatalog;
            _contextName = contextName;
            _refreshContextActionData = refreshContextActionData;
            _view = view;
            _uiExtensionSite = uiExtensionSite;
            _workItem = workItem;

            // Before any document is known, bounding-box and word context count as available
            // whenever a service was passed in; RefreshContext narrows this per document.
            _bbBoxContextAvailable = (_documentInfoService != null);
            _wordContextAvailable = (_documentInfoService != null);

            // One args object is created here and reused for every notification, and it carries a
            // back-reference to this info so handlers can reach it.
            _eventArgs = new DocVizContextActionEventArgs();

            _eventArgs.DocVizInfo = this;
        }

        #endregion

        #region Methods

        /// <summary>
        /// The object/EventArgs signature lets this serve as an ordinary event handler. It raises
        /// nothing until RefreshContextActionData has stored data, and the sender is always this
        /// info rather than the incoming sender.
        /// </summary>
        internal void FireRefreshCommandStates(object sender, EventArgs eventArgs_)
        {
            EventHandler<DocVizContextActionEventArgs> eh = _refreshCommandStates;

            if ((eh != null) && (_eventArgs.Data != null))
            {
                eh(this, _eventArgs);
            }
        }

        /// <summary>
        /// Clearing the data makes FireRefreshCommandStates a no-op until the next
        /// RefreshContextActionData call.
        /// </summary>
        internal void ResetContextEventArgs()
        {
            _eventArgs.Data = null;
        }

        /// <summary>
        /// Word and bounding-box context both require a document, a service and free text for that
        /// document; a null document sets both to false without calling the service.
        /// </summary>
        internal void RefreshContext(IViewableDocument document)
        {
            this._bbBoxContextAvailable = (document != null) && (_documentInfoService != null) && _documentInfoService.FreeTextAvailable(document);
            this._wordContextAvailable = (document != null) && (_documentInfoService != null) && _documentInfoService.FreeTextAvailable(document);
        }

        /// <summary>
        /// Builds the context for one cursor position, passes it to the optional callback, stores
        /// it for later notifications and returns it.
        /// </summary>
        internal DocVizContextActionData RefreshContextActionData(IViewableDocument document, int totalPages, int currentPage, Point cursorPosition)
        {
            DocVizContextActionData eventArgs = new DocVizContextActionData();

            // Point.Empty, that is (0,0), means no location, so the location fields are left unset
            // for it.
            if (!cursorPosition.IsEmpty)
            {
                eventArgs.LocationAvailable = true;
                eventArgs.Location = cursorPosition;
            }

            eventArgs.DocumentInfoAvailable = true;
            eventArgs.Document = document;
            eventArgs.TotalPages = totalPages;
            eventArgs.CurrentPage = currentPage;

            // The view is queried even for an empty cursor point, so the region fields can still
            // be filled then.
            List<DocumentRegion> documentRegions = _view.GetSelectedDocumentRegions(cursorPosition);

            // Regions without tooltip text count as words and those with tooltip text count as
            // xtokens, and only the first of each kind is kept. Example: for regions A (no
            // tooltip), B (tooltip), C (no tooltip), the word comes from A, the xtoken from B, and
            // C is ignored.
            foreach (DocumentRegion documentRegion in documentRegions)
            {
                if (String.IsNullOrEmpty(documentRegion.TooltipText))
                {
                    if (!eventArgs.WordAvailable)
                    {
                        eventArgs.WordBoundingBox = documentRegion.BoundingBox;
                        eventArgs.WordBoundingBoxAvailable = true;

                        eventArgs.WordText = documentRegion.Text;
                        eventArgs.WordAvailable = true;
                    }
                }
                else
                {
                    if (!eventArgs.XTokenAvailable)
                    {
                        eventArgs.XTokenBoundingBox = documentRegion.BoundingBox;
                        eventArgs.XTokenBoundingBoxAvailable = true;

                        eventArgs.XTokenText = documentRegion.Text;
                        eventArgs.XTokenAvailable = true;
                    }
                }
            }

            // The callback can adjust the data before it is stored and returned, because it
            // receives the same instance.
            if (_refreshContextActionData != null)
            {
                _refreshContextActionData(eventArgs);
            }

            // Storing the data here is what enables FireRefreshCommandStates.
            _eventArgs.Data = eventArgs;

            return (eventArgs);
        }

        #endregion
    }
}
