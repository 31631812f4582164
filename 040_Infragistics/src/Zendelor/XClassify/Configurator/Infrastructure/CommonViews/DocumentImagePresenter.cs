/*
 * Runs a document image view and adds "copy word" and "copy XToken" commands to the image's
 * context menu. The presenter takes injected services and forwards page, free-text and token
 * queries to them. It also keeps the custom regions most recently highlighted through the event
 * broker. When the view is ready and a visualization catalog exists, it adds a DocVizContextOps
 * item to the WorkItem. Registering a visualization context then builds a DocumentImageVizInfo,
 * lets that ops item attach its menu items and refresh handler, and adds the info to the catalog.
 * On each menu opening the presenter pushes fresh action data into the catalog, which the copy
 * commands read back. OnViewReady must therefore run before OnRegisterVisualizationContext.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Infragistics.Win;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.Utility;
using Microsoft.Practices.CompositeUI.EventBroker;
using Microsoft.Practices.CompositeUI.WinForms;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.Commands;

using Zendelor.XClassify.Configurator.Infrastructure.Interface;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    /// <summary>
    /// Presenter for IDocumentImageView: answers the view's queries through the injected services
    /// and owns the visualization context it registers for the view's context menu.
    /// </summary>
    public class DocumentImagePresenter : Presenter<IDocumentImageView>
    {
        /// <summary>
        /// Optional service: FreeTextAvailable and XTokenListAvailable return false without it,
        /// while GetFreeText and GetTokenList use it inside try blocks, so an exception there,
        /// including one from an absent service, is reported to the user.
        /// </summary>
        private IDocumentInfoService _documentInfoService = null;
        private IImageInfoService    _imageInfoService = null;
        /// <summary>
        /// Optional catalog; when it is null, no DocVizContextOps item is created and every
        /// visualization context step is skipped.
        /// </summary>
        private IDocVizContextCatalog _docVizContextCatalog = null;
        /// <summary>
        /// Project universe, the source of the token types shown on the document image.
        /// </summary>
        private Universe _project = null;

        /// <summary>
        /// Regions last applied by HighlightCustomRegionsHandler. OnShowDocument resets this field
        /// to null, and GetCustomRegions returns it as it stands.
        /// </summary>
        private CustomRegions _customRegions = null;

        /// <summary>
        /// Created in OnViewReady only when the catalog is present. Both places that use it,
        /// OnRegisterVisualizationContext and Dispose, sit behind the same catalog check.
        /// </summary>
        private DocVizContextOps _docVizContextOps = null;

        /// <summary>
        /// Context registered for the view's menu. A null value makes OnContextMenuOpening,
        /// OnContextMenuClosed, OnUnregisterVisualizationContext and Dispose skip their
        /// visualization work.
        /// </summary>
        private DocumentImageVizInfo _docVizInfo = null;

        /// <summary>
        /// Same trace switch name as DocVizContextOps below, so both classes are traced under one
        /// switch.
        /// </summary>
        protected override string TraceSwitchName
        {
            get { return "CommonViews"; }
        }

        protected override string TraceObjectName
        {
            get { return "DocumentImagePresenter::"; }
        }
 
        /// =====================================================================
        /// Dependency injection of Services 
        /// =====================================================================

        [ServiceDependency(Required = false)]
        public Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services.IDocumentInfoService DocumentInfoService
        {
            set { _documentInfoService = value; }
        }
        /// <summary>
        /// Required dependency: OnPageSelected calls this service with no null check.
        /// </summary>
        [ServiceDependency()]
        public Zendelor.XClassify.Configurator.Infrastructure.Interface.Services.IImageInfoService ImageInfoService
        {
            set { _imageInfoService = value; }
        }
        [ServiceDependency(Required = false)]
        public Zendelor.XClassify.Configurator.Infrastructure.Interface.Services.IDocVizContextCatalog DocVizContextCatalog
        {
            set { _docVizContextCatalog = value; }
        }
        /// <summary>
        /// Required dependency, although GetXTokenTypesForVizOnDocImage still checks the stored
        /// value for null.
        /// </summary>
        [ServiceDependency()]
        public Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities.Universe Universe
        {
            set { _project = value; }
        }

        /// ====================================================================
        /// OnViewSet
        /// ====================================================================
        protected override void OnViewSet()
        {
            // Nothing is prepared when the view is set; all setup waits for OnViewReady.
            return;
        }

        public override void OnViewReady()
        {
			_t.trace("OnViewReady", "WorkItem.ID=" + WorkItem.ID);
			
			base.OnViewReady();

			// Without a catalog nothing is added here, which is consistent with every later use of
			// _docVizContextOps being guarded by the catalog check.
			if (_docVizContextCatalog != null)
			{
				// start DocVizContextOps service 
				// here because otherwise the Infrastructure.dll module end up not to be loaded at all
				// same for all other node in this chain:
				//   IRVerifyWindowInputGenericCab ->
				//   IRVerifyTestDataCab ->
				//   IRVerifyTestCab ->		 
				//   IRVerifyCab
				//

				_docVizContextOps = WorkItem.Items.AddNew<DocVizContextOps>();
			}
        }

        #region Service publications

        /// <summary>
        /// Raised with the selected page index; PublicationScope.WorkItem limits delivery to
        /// subscribers in this WorkItem.
        /// </summary>
        [EventPublication("event://CommonViews/PageSelected", PublicationScope.WorkItem)]
        public event EventHandler<DataEventArgs<int>> PageSelectedEvent;

        public void OnShowDocument(IViewableDocument document)
        {
            _t.trace("OnShowDocument", document.AbsoluteImagePath);
            // A new document starts with no stored regions, so the next highlight event takes the
            // else branch of HighlightCustomRegionsHandler.
            _customRegions = null;
        }

        public void OnPageSelected(IViewableDocument document, int pageIndex)
        {
            _t.trace("OnPageSelected", "pageIndex=" + pageIndex);
            // Page size is read from the image info service and written to the trace; the
            // published event carries only the page index.
            int iwidth = _imageInfoService.GetPageWidth(document.AbsoluteImagePath, pageIndex);
            int iheight = _imageInfoService.GetPageHeight(document.AbsoluteImagePath, pageIndex);
            _t.trace("OnPageSelected", "image width=" + iwidth + " height=" + iheight);
            // The delegate is null when nothing has subscribed, so the event is raised only when
            // subscribers exist.
            if(PageSelectedEvent != null)
                PageSelectedEvent(this, new DataEventArgs<int>(pageIndex));
        }

        /// <summary>
        /// Returns false when the document service is missing or throws; an exception is also shown
        /// to the user.
        /// </summary>
        internal bool FreeTextAvailable(IViewableDocument document)
        {
            try
            {
                _t.trace("FreeTextAvailable");
                if (_documentInfoService != null)
                    return _documentInfoService.FreeTextAvailable(document);
                else
                    return false;
             }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "FreeTextAvailable");
                return false;
            }
        }

        internal bool GetFreeText(IViewableDocument document, out DRecoResult.Interop.Pages ftResult, out string freetextId)
        {
            // Both out values are set first, so the early-exit paths and the catch path leave them
            // defined.
            freetextId = string.Empty;
            ftResult = null;

            try
            {
                _t.trace("GetFreeText");
                string dftPath = _documentInfoService.GetDFTFilePath(document);
                // COM interop object filled from the DFT file whose path comes from the document
                // service.
                ftResult = new DRecoResult.Interop.Pages();
                ftResult.ReadBinaryFile(dftPath);
                // A file with no pages counts as no free text: the COM object is released at once
                // with FinalReleaseComObject and false is returned.
                if (ftResult.GetPageCount() <= 0)
                {
                    if (System.Runtime.InteropServices.Marshal.IsComObject(ftResult)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(ftResult);
                    ftResult = null;
                    return false;
                }
                // On success the live Pages object goes to the caller unreleased, and freetextId
                // takes the value of GetRecoName(0, 0).
                freetextId = ftResult.GetRecoName(0, 0);
                return true;
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetFreeText");
                // On an exception the out object is set to null, and freetextId keeps the empty
                // string set at the start.
                ftResult = null;
                return false;
            }
        }

        /// <summary>
        /// No try block here, so an exception from the service reaches the caller.
        /// </summary>
        internal bool  XTokenListAvailable(IViewableDocument document, int tokenTypeId)
        {
            if (_documentInfoService != null)
                return _documentInfoService.TokenListAvailable(document, tokenTypeId);
            else
                return false;
        }

        /// <summary>
        /// Returns a new empty list when _c, its cfg or _project is null; otherwise the project's
        /// own list is returned.
        /// </summary>
        internal List<int> GetXTokenTypesForVizOnDocImage()
        {
			if (_c == null || _c.cfg == null  || _project == null)
				return new List<int>();

			return _project.GetXTokenTypesForVizOnDocImage();
        }

        /// <summary>
        /// Returns null, not an empty list, when the lookup throws. If the service returns null,
        /// tokenList.Count throws, so that case also ends in the catch and returns null.
        /// </summary>
        internal List<TokenHitInfo> GetTokenList(IViewableDocument document, int tokenTypeId)
        {
            try
            {
                _t.trace("GetTokenList");
                List<TokenHitInfo> tokenList = _documentInfoService.GetTokenList(document, tokenTypeId);
                _t.trace("GetTokenList", tokenList.Count + " xtokens");
                return tokenList;
            }
            catch (Exception ex)
            {
                MessageBoxService.ShowException(ex, "GetTokenList");
                return null;
            }
        }

        /// <summary>
        /// Can be null, both before any highlight event and after OnShowDocument.
        /// </summary>
        internal CustomRegions GetCustomRegions()
        {
            return _customRegions;
        }

        [EventSubscription("event://CommonViews/HighlightCustomRegions")]
        public void HighlightCustomRegionsHandler(object sender, DataEventArgs<DocImageViewEventArgs> e)
        {
            try
            {
                // Traces the region count, or the word "null" when the event has no region list.
                _t.trace("HighlightCustomRegionsHandler", "regions={0}", new object[] { (e.Data.Regions != null) ? e.Data.Regions.Count.ToString() : "null" });
                // if empty hide regions otherwise show them
                CustomRegions customRegions = new CustomRegions
                {
                    Regions = e.Data.Regions,
                    Brush = e.Data.Brushes,
                    PenColor = e.Data.PenColor,
                    DrawText = e.Data.DrawText
                };


                // If the stored regions exist and are empty, they are hidden and the new ones are
                // drawn with false. Otherwise, including when nothing is stored yet, the new ones
                // are stored and drawn with true.
                if (_customRegions != null && _customRegions.IsEmpty)
                {
                    // hide prev regions
                    View.ViewHideCustomRegions(_customRegions);
                    _customRegions = customRegions;
                    View.ViewHighlightCustomRegions(_customRegions, false);
                }
                else
                {
                    _customRegions = customRegions;
                    View.ViewHighlightCustomRegions(_customRegions, true);
                }
            }
            catch (Exception ex)
            {
                _t.trace("HighlightCustomRegionsHandler", System.Diagnostics.TraceEventType.Error, "exception " + ex.ToString());
            }
        }

        #endregion


        #region UI events

        /***************************************************
         * Image with XWord(s)/XToken(s) display
         ***************************************************/

        public void OnDocumentViewError(IViewableDocument document, Exception ex)
        {
            try
            {
                // The exception policy runs first, before document details are added to the
                // exception.
                ExceptionPolicy.HandleException(ex, "Default Policy");

                if (document != null)
                {
                    // Each key is checked before Add because ex.Data may already carry it, and
                    // adding an existing key to an exception's Data dictionary throws.
                    if (!ex.Data.Contains("Document name"))
                        ex.Data.Add("Document name", document.Name);

                    if (!ex.Data.Contains("Document path"))
                        ex.Data.Add("Document path", document.AbsoluteImagePath);
                }
                MessageBoxService.ShowException(ex, "Document display error");
             }
            catch (Exception ex_)
            {
                // An error inside the error path is only traced, so no second message box appears.
                _t.trace("OnDocumentViewError", System.Diagnostics.TraceEventType.Error, "exception " + ex_.ToString());
            }
        }

        /***************************************************
         * Visualization target registration
         * NOTE that doc image viz targets are the context menu item macros
         ***************************************************/

        internal void OnRegisterVisualizationContext(string contextName, System.Action<DocVizContextActionData> refreshContextActionData)
        {
            try
            {
                _t.trace("OnRegisterVisualizationContext", "contextName=" + contextName);
                if (_docVizContextCatalog != null)
                {
					// Nothing is registered unless advanced options are on. In that case
					// _docVizInfo stays null, OnContextMenuOpening returns false and
					// OnContextMenuClosed does nothing.
					if (_c != null && _c.cfg != null && _c.cfg.ShowAdvancedOptions)
					{
						// context menu id this case is handled by the module so expose menu 
						// via UIExtensionSite
						_t.trace("OnRegisterVisualizationContext", "register UIExtensionSite DocumentImageContextMenu");

						// The view's context menu becomes the UI extension site under this URI,
						// and the site is then read back so it can be passed into the viz info.
						WorkItem.UIExtensionSites.RegisterSite("ui://CommonViews/DocumentImageContextMenu", View.ImageContextMenu);
						UIExtensionSite xtensionSite = WorkItem.UIExtensionSites["ui://CommonViews/DocumentImageContextMenu"];

						// The viz info gets the services, context name, callback, view, menu site
						// and WorkItem it needs to build context and action data.
						_docVizInfo = new DocumentImageVizInfo(
							_documentInfoService,
							_docVizContextCatalog,
							contextName,
							refreshContextActionData,
							View,
							xtensionSite,
							WorkItem
							);

						// The ops item is told directly, so it can attach its menu items and
						// refresh handler before the catalog knows the context. This relies on
						// OnViewReady having created _docVizContextOps; otherwise the exception is
						// only traced.
						_docVizContextOps.OnDocVizContextCreated(_docVizInfo);

						// register with visualization catalog 
						_docVizContextCatalog.AddDocVizContext(_docVizInfo);

						// set a handler for the context menu opening event 
						// in which the context event args are update
						View.ImageContextMenu.Opening += _docVizInfo.FireRefreshCommandStates;
					}
				}
            }
            catch (Exception ex)
            {
                _t.trace("OnRegisterVisualizationContext", System.Diagnostics.TraceEventType.Error, ex.ToString());
            }
        }

        /// <summary>
        /// Removes the context from the catalog and clears _docVizInfo. After that, the menu
        /// handlers return early and Dispose skips its removal.
        /// </summary>
        internal void OnUnregisterVisualizationContext()
        {
            try
            {
                _t.trace("OnUnregisterVisualizationContext");
                if (_docVizContextCatalog != null && _docVizInfo != null)
                {
                    _docVizContextCatalog.RemoveDocVizContext(_docVizInfo);
                    // not needed but log doc viz info life-time explicitly 
                    _docVizInfo = null;
                }
            }
            catch (Exception ex)
            {
                _t.trace("OnUnregisterVisualizationContext", System.Diagnostics.TraceEventType.Error, ex.ToString());
            }
        }

        /// <summary>
        /// Returns false when there is no document or no registered context. Otherwise it refreshes
        /// the info for this document, builds action data from the page count, current page and
        /// cursor point, and hands that data to the catalog with SetContextData.
        /// </summary>
        internal bool OnContextMenuOpening(IViewableDocument document, int totalPages, int currentPage, Point cursorPosition)
        {
            if (document == null)
                return false;

            if (_docVizContextCatalog == null || _docVizInfo == null)
                return false;

            // update page context 
            _docVizInfo.RefreshContext(document);
            
            // update context action data
            DocVizContextActionData actionData = _docVizInfo.RefreshContextActionData(document, totalPages, currentPage, cursorPosition);
            // and set as current context action data
            _docVizContextCatalog.SetContextData(_docVizInfo, actionData);

            return true;
        }


        internal void OnContextMenuClosed()
        {
            // A no-op unless a context was registered, matching the guard in OnContextMenuOpening.
            if (_docVizContextCatalog == null || _docVizInfo == null)
                return;

            _t.trace("OnContextMenuClosed");

            // reset context menu event args 
            _docVizInfo.ResetContextEventArgs();
        }

        #endregion


        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The field is cleared before either call, so the presenter no longer refers to
                // the context whatever those calls do. The ops item detaches before the catalog
                // removal.
                if (_docVizContextCatalog != null && _docVizInfo != null)
                {
                    DocumentImageVizInfo localVizInfo = _docVizInfo;
                    _docVizInfo = null;

                    _docVizContextOps.OnDocVizDeleted(localVizInfo);
                    _docVizContextCatalog.RemoveDocVizContext(localVizInfo);
                }
            }

            // Base disposal always runs, whether or not a context was removed.
            base.Dispose(disposing);
        }
    }


    /***************************************************
     * 
     * DocVizContextOps registers for VizContext lifetime events (i.e.
     * created or deleted) in order to publish its commands as visualization 
     * actions or targets of the context menu created for image dislpay.
     * The context events are catalogged by the services IDocVizContextCatalog
     * instance:
     * 
     * - VizContextCreated
     * - VizContextDeleted
     * 
     * Actions are made avaiable in the image document context menu by attaching
     * this module's commands to corresponding menu items. These menu items
     * are created here registered with the VizContextCatalog. For an exmaple
     * of context menu creation and contect action menu item attahment see the
     * Configurator.Presentation VerifyWindow implementation using the UIExtensionSite
     * 
     * Of course actions can be attached to toolbar or toolstrip items as well.
     * 
     ***************************************************/
    public class DocVizContextOps : CabService
    {
        protected override string TraceSwitchName
        {
            get { return "CommonViews"; }
        }

        protected override string TraceObjectName
        {
            get { return "DocVizContextOps::"; }
        }

        /// <summary>
        /// Injected but not read anywhere in this class.
        /// </summary>
        private IImageInfoService _imageInfoService = null;
        private IDocVizContextCatalog _docVizContextCatalog = null;
        /// <summary>
        /// Menu items keyed by command name, later used to change the item text. Dictionary.Add
        /// throws on a repeated name, so a second attach by this instance throws inside
        /// attachMenuItem, and OnDocVizContextCreated traces the exception.
        /// </summary>
        private Dictionary<string, ToolStripMenuItem> _contextMenuItems = new Dictionary<string, ToolStripMenuItem>();

        [ServiceDependency(Required = false)]
        public Zendelor.XClassify.Configurator.Infrastructure.Interface.Services.IImageInfoService ImageInfoService
        {
            set { _imageInfoService = value; }
        }
        [ServiceDependency(Required = false)]
        public Zendelor.XClassify.Configurator.Infrastructure.Interface.Services.IDocVizContextCatalog DocVizContextCatalog
        {
            set { _docVizContextCatalog = value; }
        }

        #region Cab.OnRun

        /// <summary>
        /// Starting the service only writes a trace line; attaching happens when a context is
        /// created.
        /// </summary>
        protected override void OnRun()
        {
            _t.trace("OnRun");
        }
        #endregion

        #region DocRemarksOps


        /// <summary>
        /// Set once the word commands are attached. OnDocVizDeleted detaches the refresh handler
        /// only when it is true, and nothing here resets it.
        /// </summary>
        private bool _attached = false;
        /// <summary>
        /// Subscribes to the catalog's created and deleted events, whose handlers forward to the
        /// same methods the presenter calls directly. Returns at once when there is no catalog.
        /// </summary>
        void AttachToDocVizContextCatalog()
        {
            try
            {
                if (_docVizContextCatalog == null)
                {
                    _t.trace("AttachToDocVizContextCatalog", "_docVizContextCatalog == null");
                    return;
                }

                _t.trace("AttachToDocVizContextCatalog");
                _docVizContextCatalog.VizContextCreated += new EventHandler<DocVizContextLifetimeEventArgs>(_docVizContextCatalog_VizContextCreated);
                _docVizContextCatalog.VizContextDeleted += new EventHandler<DocVizContextLifetimeEventArgs>(_docVizContextCatalog_VizContextDeleted);
            }
            catch (Exception ex)
            {
                // The policy result is stored, but the error is shown to the user in every case.
                bool rethrow = ExceptionPolicy.HandleException(ex, "Default Policy");
                MessageBoxService.ShowException(ex, TraceObjectName + "AttachToDocVizContextCatalog");
            }
        }

        // atatch a commnd instance to a context menu item in the context menu exposed to view to
        // implement context viz actions 
        Command attachMenuItem(UIExtensionSite uiSite, string menuItemText, string commandName)
        {
            // A new menu item is created per call and added to the given site.
            ToolStripMenuItem menuItem = new ToolStripMenuItem(menuItemText);
            // for UIExtensionSite position is not needed
            uiSite.Add<ToolStripMenuItem>(menuItem);
            // The item is stored under the command name so DocVizInfo_Words_RefreshCommandStates
            // can change its text later.
            _contextMenuItems.Add(commandName, menuItem);

            // Clicking the menu item invokes the named command, and that command is returned so
            // the caller can add its execute handler.
            WorkItem.Commands[commandName].AddInvoker(menuItem, "Click");
            return WorkItem.Commands[commandName];
        }

        void _docVizContextCatalog_VizContextCreated(object sender, DocVizContextLifetimeEventArgs e)
        {
            _t.trace("_docVizContextCatalog_VizContextCreated");
            // Forwards the catalog notification to the same method the presenter calls directly.
            OnDocVizContextCreated(e.DocVizInfo);
        }

        // handle doc viz context lifetime created notification
        internal void OnDocVizContextCreated(IDocVizInfo docVizInfo)
        {
            try
            {
                _t.trace("OnDocVizContextCreated", "ContextName=" + docVizInfo.ContextName);
                // Nothing is attached to a terminated WorkItem; the call only logs a warning.
                if (WorkItem.Status == WorkItemStatus.Terminated)
                {
                    _t.trace("OnDocVizContextCreated", System.Diagnostics.TraceEventType.Warning, "unexpected WorkItemStatus.Terminated");
                    return;
                }

                if (_docVizContextCatalog == null)
                {
                    _t.trace("OnDocVizContextCreated", "_docVizContextCatalog == null");
                    return;
                }

                // Only a context that offers word data gets the two copy commands. For any other
                // context nothing is attached and _attached keeps its value.
                if (docVizInfo.WordContextAvailable)
                {
                    // attach test commands to corresponding menu items
                    Command cmdCopyWord = attachMenuItem(docVizInfo.UIExtensionSite, "Copy word to the clipboard", csTestCmdCopyWordName);
                    // Each command's ExecuteAction runs the copy handler below.
                    cmdCopyWord.ExecuteAction += DocViz_Cmd_CopyWord;

                    Command cmdCopyXToken = attachMenuItem(docVizInfo.UIExtensionSite, "Copy XToken to the clipboard", csTestCmdCopyXTokenName);
                    cmdCopyXToken.ExecuteAction += DocViz_Cmd_CopyXToken;

                    // Ties command enabling and item texts to this info's refresh events.
                    docVizInfo.RefreshCommandStates += new EventHandler<DocVizContextActionEventArgs>(DocVizInfo_Words_RefreshCommandStates);

                    // set attach flag
                    _attached = true;
                }
            }
            catch (Exception ex)
            {
                _t.trace("OnDocVizContextCreated", System.Diagnostics.TraceEventType.Error, ex.ToString());
            }
        }

        void _docVizContextCatalog_VizContextDeleted(object sender, DocVizContextLifetimeEventArgs e)
        {
            _t.trace("_docVizContextCatalog_VizContextDeleted");
            // Forwards the catalog notification to the same method Dispose of the presenter calls
            // directly.
            OnDocVizDeleted(e.DocVizInfo);
        }

        // handle doc viz context lifetime deleted notification
        internal void OnDocVizDeleted(IDocVizInfo docVizInfo)
        {
            try
            {
                _t.trace("OnDocVizDeleted");
                if (_docVizContextCatalog == null)
                {
                    _t.trace("OnDocVizDeleted", "_docVizContextCatalog == null");
                    return;
                }

                // Only the refresh handler is removed. A new delegate with the same target and
                // method removes the earlier subscription; the menu items and command handlers
                // stay.
                if (_attached)
                {
                    // detach
                    docVizInfo.RefreshCommandStates -= new EventHandler<DocVizContextActionEventArgs>(DocVizInfo_Words_RefreshCommandStates);
                }
            }
            catch (Exception ex)
            {
                _t.trace("OnDocVizDeleted", System.Diagnostics.TraceEventType.Error, ex.ToString());
            }
        }

        // copy word macro content to clipboard 
        void DocViz_Cmd_CopyWord(object sender, EventArgs e_)
        {
            try
            {
                _t.trace("DocViz_Cmd_CopyWord");
                // Reads the catalog's current action data. If that is null, the resulting
                // exception is only traced.
                DocVizContextActionData actionData = _docVizContextCatalog.CurrentActionData;
                if (actionData.WordAvailable)
                {
                    _t.trace("DocViz_Cmd_CopyWord", "word: " + actionData.WordText + " " + actionData.WordBoundingBox.ToString());
                    // Clipboard.SetText throws on a null or empty string, so an empty word ends up
                    // in the catch and is traced.
                    Clipboard.SetText(actionData.WordText, TextDataFormat.UnicodeText);
                }
            }
            catch (Exception ex)
            {
                _t.trace("DocViz_Cmd_CopyWord", System.Diagnostics.TraceEventType.Error, ex.ToString());
            }
        }
        // copy xtoken macro content to clipboard 
        void DocViz_Cmd_CopyXToken(object sender, EventArgs e_)
        {
            try
            {
                _t.trace("DocViz_Cmd_CopyXToken");
                // Same flow as DocViz_Cmd_CopyWord, using the XToken fields of the current action
                // data.
                DocVizContextActionData actionData = _docVizContextCatalog.CurrentActionData;
                if (actionData.XTokenAvailable)
                {
                    _t.trace("DocViz_Cmd_CopyXToken", "xtoken: " + actionData.XTokenText + " " + actionData.XTokenBoundingBox.ToString());
                    // As with the word, an empty XToken text makes SetText throw, and the
                    // exception is traced.
                    Clipboard.SetText(actionData.XTokenText, TextDataFormat.UnicodeText);
                }
            }
            catch (Exception ex)
            {
                _t.trace("DocViz_Cmd_CopyXToken", System.Diagnostics.TraceEventType.Error, ex.ToString());
            }
        }

        // triggered by context menu being opened while showing the VerifyWindow document image
        // it will update the doc viz commands based on the doc viz action data attached to 
        // the currnet context event
        void DocVizInfo_Words_RefreshCommandStates(object sender, DocVizContextActionEventArgs e)
        {
            // The handler is subscribed only after both menu items have been stored, so the
            // dictionary lookups below find their keys.
            _t.trace("DocVizInfo_Words_RefreshCommandStates");

            // Enabling also puts the word into the item text: a word "Invoice" gives "Copy word
            // 'Invoice' to the clipboard". When no word is available only the status changes, so
            // the item keeps the text from the last time it was enabled.
            if (e.Data.WordAvailable)
            {
                WorkItem.Commands[csTestCmdCopyWordName].Status = CommandStatus.Enabled;
                _contextMenuItems[csTestCmdCopyWordName].Text = "Copy word '" + e.Data.WordText + "' to the clipboard";
            }
            else
            {
                WorkItem.Commands[csTestCmdCopyWordName].Status = CommandStatus.Disabled;
            }


            // Same rule for the XToken item: the text is updated only when the command is enabled.
            if (e.Data.XTokenAvailable)
            {
                WorkItem.Commands[csTestCmdCopyXTokenName].Status = CommandStatus.Enabled;
                _contextMenuItems[csTestCmdCopyXTokenName].Text = "Copy XToken '" + e.Data.XTokenText + "' to the clipboard";
            }
            else
            {
                WorkItem.Commands[csTestCmdCopyXTokenName].Status = CommandStatus.Disabled;
            }
        }

        #endregion DocRemarksOps



#region IDisposable

        /// <summary>
        /// Records whether Dispose has run; nothing else in this class reads it.
        /// </summary>
        private bool _disposed;

        protected override void Dispose(bool disposing)
        {
            // Only sets the flag; the menu items, commands and subscriptions are left to base
            // disposal.
            if (!_disposed)
            {
                _disposed = true;
            }
            base.Dispose(disposing);
        }

    #endregion IDisposable


        /****************************************
         * Commands
         *   used to register this module's commands
         *
         * resulting module commands hard coded in
         *   cmd://DocImage/DocVizContextOps/CopyWord
         *   cmd://DocImage/DocVizContextOps/CopyXToken
         *
         ****************************************/

        #region Command names
        const string csTestCmdCopyWordName = "cmd://DocImage/DocVizContextOps/CopyWord";
        /// <summary>
        /// The two names serve both as WorkItem command names and as keys of _contextMenuItems, so
        /// they must match in every use.
        /// </summary>
        const string csTestCmdCopyXTokenName = "cmd://DocImage/DocVizContextOps/CopyXToken";

        #endregion
    }

}  // Zendelor.XClassify.Configurator.Infrastructure.CommonViews
